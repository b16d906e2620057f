/*
 * Adds a property identifier to an object type and instance reference.
 */
namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerPropObjIDListObjRef : IBACnetCompilerPropObjID
    {
        ushort PropertyID { get; }
    }
}
