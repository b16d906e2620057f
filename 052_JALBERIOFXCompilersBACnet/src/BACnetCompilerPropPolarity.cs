using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    /// <summary>
    /// Wraps either a reference or a 1-byte constant in a 3-byte slot: 1 byte of pointer and 2 of
    /// value.
    /// </summary>
    public class BACnetCompilerPropPolarity : BACnetCompilerProp, IBACnetCompilerPropPolarity
    {
        /// <summary>
        /// Sempre fa 3 Bytes total: 1 per el pointer i 2 pel valor
        /// </summary>
        private const int LENGTH_BACnetCompilerPropPolarity = 3;


        /// <summary>
        /// Es el constructor normalment usat si el valor que tindrà es un punter RP0, RPm0, RP10, RPm10
        /// </summary>
        /// <param name="Property"></param>
        public BACnetCompilerPropPolarity(BACnetCompilerPropRef Property) :
            base(Property.CDB_Position, LENGTH_BACnetCompilerPropPolarity, Property)
        {
        }

        /// <summary>
        /// The wrapped constant is UInt8 with length 1, so PolarityValue must convert to one byte
        /// when encoded.
        /// </summary>
        public BACnetCompilerPropPolarity(ushort CDB_Position, string PolarityValue) :
            base(CDB_Position, LENGTH_BACnetCompilerPropPolarity, new BACnetCompilerPropConst(CDB_Position, 1, PolarityValue, eDataType.UInt8))
        {

        }

        public new IBACnetCompilerProp PropertyValue
        {
            get
            {
                return (IBACnetCompilerProp)base.PropertyValue;
            }
        }
    }
}
