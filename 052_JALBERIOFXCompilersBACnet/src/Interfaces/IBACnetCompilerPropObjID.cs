/*
 * PropertyValue is the object type, and the instance number comes separately.
 */
namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerPropObjID : IBACnetCompilerProp
    {
        ushort PropertyValue { get; }
        uint ObjectInstanceNumber { get; }
    }
}
