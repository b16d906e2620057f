/*
 * Property holding a string value tagged with an eDataType, at a fixed length of 2. Through
 * IBACnetCompilerPropWithTypedValue it can go to Utils.ConstValueToHexString, which skips the
 * length check for it because it is not a const property.
 */
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerPropVA : BACnetCompilerProp, IBACnetCompilerPropVA
    {
        private const int LENGTH_BACnetCompilerPropVA = 2;

        private eDataType _DataType;

        public BACnetCompilerPropVA(ushort CDB_OrderingPosition, string VA_Value, eDataType DataType) :
            base(CDB_OrderingPosition, LENGTH_BACnetCompilerPropVA, VA_Value)
        {
            _DataType = DataType;
        }

        public eDataType DataType
        {
            get
            {
                return _DataType;
            }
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
