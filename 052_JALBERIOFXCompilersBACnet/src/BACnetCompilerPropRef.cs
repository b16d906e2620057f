using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    /// <summary>
    /// Reference to another point as a hex string. Two hex characters make one byte, so a valid
    /// value is exactly 4 characters.
    /// </summary>
    public class BACnetCompilerPropRef : BACnetCompilerProp, IBACnetCompilerPropRef
    {
        /// <summary>
        /// Sempre fa 2 Bytes de value only
        /// </summary>
        private const int LENGTH_BACnetCompilerPropRef = 2;

        private byte _Factor; // Factor de mutliplicació ja que per a cada instancia de tipus REF el valor que retornara canviarà el factor en funció de la memòria que ocupa el tipus de dada que pot emmagatzemar que sigui diferent d'UINT8
        

        public BACnetCompilerPropRef(ushort CDB_OrderingPosition, string Reference, byte Factor) :
            this(CDB_OrderingPosition, LENGTH_BACnetCompilerPropRef, Reference, Factor)
        {       
            // Checked after the protected constructor has stored the value. For example, "1A2B"
            // gives 4/2 = 2 and passes, while "1A2" gives 1 and throws ErrorCreatingRef.
            if ((((string)base.PropertyValue).Length / 2) != LENGTH_BACnetCompilerPropRef)
            {
                throw new BACnetCompilerInfoException(eBACnetCompilerInfoError.ErrorCreatingRef);
            }
        }

        /// <summary>
        /// Lets subclasses set their own slot length and run their own length check. It skips the
        /// 2-byte check above.
        /// </summary>
        protected BACnetCompilerPropRef(ushort CDB_OrderingPosition, ushort PropertyLen, string Reference, byte Factor):
            base( CDB_OrderingPosition, PropertyLen, Reference)
        {
            _Factor = Factor;
        }

        public new string PropertyValue
        {
            get
            {
                return (string)base.PropertyValue;
            }
        }

        public byte Factor
        {
            get
            {
                return _Factor;
            }
        }



    }
}
