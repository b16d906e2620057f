/*
 * Exposes the BACnet profile that an application carries.
 */
namespace JALBERIO.Common.Network.BACnet
{
    public interface IBACnetApplication
    {
        IBACnetProfile BACnetProfile { get; }
    }
}
