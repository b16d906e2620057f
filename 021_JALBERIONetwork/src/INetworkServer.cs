/*
 * Exposes a single INetworkInterface instance to callers through a read-only property.
 */
namespace JALBERIO.Network
{
    public interface INetworkServer
    {
        INetworkInterface AvailableNetworkInterfaces
        {
            get;
        }
    }
}
