/*
 * Exposes one read-only Gateway string to whatever type implements it.
 */
namespace JALBERIO.Common.Devices.Gateway
{
    public interface IFormGateway
	{
		string Gateway { get; }
	}
}
