/*
 * Factory-attributed interface whose single method creates an IBACnetConfig.
 */
using JALBERIO.Utilities.Attributes;

namespace JALBERIO.Common.Network.BACnet
{
    [FactoryAttribute]
    public interface IBACnetFactory
    {
        IBACnetConfig CreateBACnetConfig();

    }
}
