/*
 * Property holding a string value with a fixed length of 2, plus a separate StringLength supplied
 * by the caller. Neither value is checked against the string in this class.
 */
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerPropSVA : BACnetCompilerProp, IBACnetCompilerPropSVA
    {
        /// <summary>
        /// Sempre fa 2 Bytes de value only
        /// </summary>
        private const int LENGTH_BACnetCompilerPropSVA = 2;

        /// <summary>
        /// Kept apart from Length: Length stays 2 whatever StringLength the caller passes.
        /// </summary>
        private ushort _StringLength;

        public BACnetCompilerPropSVA(ushort CDB_OrderingPosition, string sValue, ushort StringLength) :
            base(CDB_OrderingPosition, LENGTH_BACnetCompilerPropSVA, sValue)
        {
            _StringLength = StringLength;
        }

        public new string PropertyValue
        {
            get
            {
                return (string)base.PropertyValue;
            }
        }

        public ushort StringLength
        {
            get
            {
                return _StringLength;
            }
        }
    }
}
