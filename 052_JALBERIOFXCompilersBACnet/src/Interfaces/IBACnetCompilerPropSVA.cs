using System;

namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    /// <summary>
    /// StringLength is the reserved space for the text, apart from the 2-byte slot.
    /// </summary>
    public interface IBACnetCompilerPropSVA : IBACnetCompilerProp
    {//Propietats =============================================================================================================
        /// <summary>
        /// Si es un Service retorna el String!!!, sinó retorna String.Empty
        /// </summary>
        string PropertyValue
        {
            get;
        }

        /// <summary>
        /// Max 32
        /// </summary>
        ushort StringLength
        {
            get;
        }
    }
}
