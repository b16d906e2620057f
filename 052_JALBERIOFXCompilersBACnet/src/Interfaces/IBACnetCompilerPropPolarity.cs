/*
 * PropertyValue is another property: either a reference or a one-byte const.
 */
namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerPropPolarity : IBACnetCompilerProp
    {
        IBACnetCompilerProp PropertyValue
        {
            get;
        }
    }
}
