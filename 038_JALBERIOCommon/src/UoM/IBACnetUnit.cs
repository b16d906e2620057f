/*
 * A unit that adds a BACnet numeric ID and a default flag.
 */
namespace JALBERIO.Common.UoM
{
    public interface IBACnetUnit : IBaseUnit 
    {
        int BACnetId { get; }
        bool IsDefault { get; }
    }
}
