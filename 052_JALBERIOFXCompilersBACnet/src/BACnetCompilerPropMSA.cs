/*
 * Property whose value is a list of byte-keyed string pairs, stored as the base value with a fixed
 * length of 2. The typed PropertyValue casts it back, so callers get the same list instance that
 * was passed in, and changes made through it show on the property.
 */
using System.Collections.Generic;
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerPropMSA : BACnetCompilerProp, IBACnetCompilerPropMSA
    {
        /// <summary>
        /// Sempre fa 2 Bytes de value only
        /// </summary>
        private const int LENGTH_BACnetCompilerPropMSA = 2;

        public BACnetCompilerPropMSA(ushort CDB_OrderingPosition, List<KeyValuePair<byte, string>> MSA_Value) :
                base(CDB_OrderingPosition, LENGTH_BACnetCompilerPropMSA, MSA_Value)
        {
        }

        public new List<KeyValuePair<byte, string>> PropertyValue
        {
            get
            {
                return (List<KeyValuePair<byte, string>>)base.PropertyValue;
            }
        }
    }
}
