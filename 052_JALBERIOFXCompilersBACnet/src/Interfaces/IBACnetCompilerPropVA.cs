/*
 * Marker interface. Utils skips the const hex-length check for these properties.
 */
namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerPropVA : IBACnetCompilerPropWithTypedValue
    {
    }
}
