using System;

namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    /// <summary>
    /// The hex reference is 4 characters for a 2-byte reference. Factor scales the offset for each
    /// data type.
    /// </summary>
    public interface IBACnetCompilerPropRef : IBACnetCompilerProp
    {//Propietats =============================================================================================================
        /// <summary>
        /// Aqeusta propietat retorna el destí de la referència a un altre Punt de l'Aplicació tipus HEX String
        /// </summary>
        string PropertyValue
        {
            get;
        }

        /// <summary>
        /// El valor d'aquesta variable es emprada en l'offset de la direcció del registre de memòria per obtenir el punt indicat en la referència
        /// </summary>
        byte Factor
        {
            get;
        }
    }
}
