/*
 * Read-only view of one object to compile. The Properties getter still returns the live list, so
 * callers can fill or sort it in place.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerObj
    {// Propietats públiques ======================================================================================================
        byte CDB_Version
        {
            get;
        }
        ushort ObjectType
        {
            get;
        }
        uint ObjectInstanceNumber
        {
            get;
        }
        string ObjectName
        {
            get;
        }
        List<IBACnetCompilerProp> Properties
        {
            get;
        }
    }
}
