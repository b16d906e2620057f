/*
 * Read-only view of the compile input: area version, services and objects. BACnetCompilerInfo
 * implements it and adds setters for the two lists.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerInfo
    {// Propietats públiques ==========================================================================================================
        byte AreaVersion
        {
            get;
        }
        List<IBACnetCompilerService> Services
        {
            get;
        }
        List<IBACnetCompilerObj> BACnetObjects
        {
            get;
        }
    }
}
