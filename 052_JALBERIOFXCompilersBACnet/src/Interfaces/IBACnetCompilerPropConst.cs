/*
 * Marker interface. Utils.ConstValueToHexString checks hex length only for these properties.
 */
namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerPropConst : IBACnetCompilerPropWithTypedValue
    {
    }
}
