/*
 * Save takes a network profile and a LON profile and returns a string.
 */
namespace JALBERIO.Common.Network.LON
{
    public interface IXifBuilder
    {
        string Save(INetworkProfile oNetworkProfile, ILONProfile oLONProfile);

    }
}
