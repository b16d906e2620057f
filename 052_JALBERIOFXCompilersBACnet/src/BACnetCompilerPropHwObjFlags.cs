using System;
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    /// <summary>
    /// One flags byte. Only bit 0 carries a setting, out of service enabled, and the other bits are
    /// always 0.
    /// </summary>
    public class BACnetCompilerPropHwObjFlags : BACnetCompilerProp, IBACnetCompilerPropHwObjFlags
    {
        /// <summary>
        /// Sempre fa 1 Byte total
        /// </summary>
        private const int LENGTH_BACnetCompilerPropHwObjFlags = 1;


        /// <summary>
        /// Es el constructor normalment usat si el valor que tindrà es un CONST
        /// </summary>
        /// <param name="CDB_Position"></param>
        /// <param name="OutOfServiceEnabled"></param>
        public BACnetCompilerPropHwObjFlags(ushort CDB_Position, bool OutOfServiceEnabled) :
            base(CDB_Position, LENGTH_BACnetCompilerPropHwObjFlags, _BitsToByte(false, false, false, false, false, false, false, OutOfServiceEnabled))
        {

        }

        // els valors del 7 a 1 no tenen cap valor, no u feien servir i s'han posat a 0
        private static byte _BitsToByte(bool bit7, bool bit6, bool bit5, bool bit4, bool bit3, bool bit2, bool bit1, bool bit0)
        {
            // Bit 0 is the least significant bit. For example, only bit0 and bit7 set give 0x81.
            byte Result = 0;
            Result |= (byte)(bit7 ? (1 << 7) : 0);
            Result |= (byte)(bit6 ? (1 << 6) : 0);
            Result |= (byte)(bit5 ? (1 << 5) : 0);
            Result |= (byte)(bit4 ? (1 << 4) : 0);
            Result |= (byte)(bit3 ? (1 << 3) : 0);
            Result |= (byte)(bit2 ? (1 << 2) : 0);
            Result |= (byte)(bit1 ? (1 << 1) : 0);
            Result |= (byte)(bit0 ? (1 << 0) : 0);
            return Result;
        }

        public new byte PropertyValue
        {
            get
            {
                return (byte)base.PropertyValue;
            }
        }
    }
}
