/*
 * Exposes one read-only Iom string to whatever type implements it.
 */
namespace JALBERIO.Common.Devices.Iom
{
    public interface IFormIom
	{
		string Iom { get; }
	}
}
