/*
 * Narrows PropertyValue to the single flags byte built from bits.
 */
namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerPropHwObjFlags : IBACnetCompilerProp
    {
        byte PropertyValue { get; }
    }
}
