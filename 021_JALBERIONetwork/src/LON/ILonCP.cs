/*
 * A LON configuration property item that exposes its own collection of network variables.
 */
namespace JALBERIO.Network.LON
{
    public interface ILonCP : INetworkItem
    {
        ILonNVs NVs
        {
            get;
        }
    }
}
