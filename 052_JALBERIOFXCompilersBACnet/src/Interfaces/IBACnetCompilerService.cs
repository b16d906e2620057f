/*
 * A service exposes only its property list. The list is returned live, so callers can sort or fill
 * it in place.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerService
    {// Propietats =============================================================================================================
        List<IBACnetCompilerProp> Properties
        {
            get;
        }
    }
}
