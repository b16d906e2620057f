/*
 * A LON network variable item with direction and configuration flags, self-documentation text and
 * attached configuration properties.
 */
namespace JALBERIO.Network.LON
{
    public interface ILonNV : INetworkItem
    {
        bool Direction
        {
            get;
        }

        bool IsConfiguration
        {
            get;
        }

        string SelfDoc
        {
            get;
        }

        ILonCPs CPs
        {
            get;
        }
    }
}
