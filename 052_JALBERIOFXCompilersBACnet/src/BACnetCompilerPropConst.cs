using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    /// <summary>
    /// Constant property whose text value is turned into hex by Utils.ConstValueToHexString
    /// according to DataType.
    /// </summary>
    public class BACnetCompilerPropConst : BACnetCompilerProp, IBACnetCompilerPropConst
    {
        private eDataType _DataType;

        /// <summary>
        /// Cridar per a la creació d'una propietat amb valor CONST dins la CDB BACnet.
        /// Generalment aquesta sera la propietat que retornara el que hi ha dins un VA (Variable Area)
        /// </summary>
        /// <param name="CDB_OrderingPosition"></param>
        /// <param name="ConstValueLength"></param>
        /// <param name="ConstValue"></param>
        /// <param name="DataType"></param>
        public BACnetCompilerPropConst(ushort CDB_OrderingPosition, ushort ConstValueLength, string ConstValue, eDataType DataType) :
            base(CDB_OrderingPosition, ConstValueLength, ConstValue)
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
