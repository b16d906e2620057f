using System;
using System.Collections.Generic;

namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    /// <summary>
    /// The key is a byte and the value is decimal text. In the existing example, key 149 has the
    /// value "65535".
    /// </summary>
    public interface IBACnetCompilerPropMSA : IBACnetCompilerProp
    {//Propietats =============================================================================================================
        /// <summary>
        /// Valor Només del valor, Descripció de Clau Valor:
        /// Agafar el valor Max Prioritat "Max Priority Array Items" -> Any 0,128 única prioritat Max Prioritat -> PropertyValue.add(149, "65535")
        /// </summary>
        List<KeyValuePair<byte, string>> PropertyValue
        {
            get;
        }
    }
}
