/*
 * Property holding a string value with a fixed length of 3. The constructor does not check the
 * string, and the typed PropertyValue casts the stored object back to string.
 */
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerPropSA : BACnetCompilerProp, IBACnetCompilerPropSA
    {
        /// <summary>
        /// Sempre fa 3 Bytes de value only
        /// </summary>
        private const int LENGTH_BACnetCompilerPropSA = 3;

        public BACnetCompilerPropSA(ushort CDB_OrderingPosition, string sValue) :
            base(CDB_OrderingPosition, LENGTH_BACnetCompilerPropSA, sValue)
        {
        }

        public new string PropertyValue
        {
            get
            {
                return (string)base.PropertyValue;
            }
        }
    }
}
