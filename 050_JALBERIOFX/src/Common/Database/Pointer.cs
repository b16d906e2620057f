/*
 * Stores one table pointer: its type, a 2- or 4-byte value and the length of the table it points
 * to. Other code uses the length to place the next pointer. A value of 0 counts as void, and
 * GetBytes serializes the value at its set width, swapped on request.
 */
using System;
using System.Text;
using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Common.Database
{
    /// <summary>
    /// Mutable struct, so code holding a copy (for example from a dictionary) must store it back
    /// for changes to take effect.
    /// </summary>
    public struct Pointer
    {
        public ePointer PointerType;
        private UInt32 m_PointerValue;
        public UInt32 RelatedTableLength;
        private int m_NumBytes;
        
        public enum ePointerLenght
        {
            Word=2,
            Dword=4
        }

        public bool IsVoid
        {
            get
            {
                // There is no separate flag: a pointer set to offset 0 is also treated as void.
                return (m_PointerValue == 0);
            }
        }

        public Pointer(ePointer pType, ePointerLenght numBytes)
        {
            m_NumBytes = (int)numBytes;
            PointerType = pType;
            m_PointerValue = 0;
            RelatedTableLength = 0;
        }

        public void SetCurrentValue(UInt32 value)
        {
            m_PointerValue = value;
        }

        public UInt32 GetCurrentValue() 
        {
            return m_PointerValue;
        }

        public byte[] GetBytes(bool swap)
        {
            byte[] bytes;
            if (m_NumBytes == 2)
            {
                // Convert.ToUInt16 throws OverflowException for values above 65535, so a 2-byte
                // pointer cannot hold an offset past that.
                UInt16 p = Convert.ToUInt16(m_PointerValue);
                bytes = BitConverter.GetBytes(p);
            }
            else
            {
                UInt32 p = Convert.ToUInt32(m_PointerValue);
                bytes = BitConverter.GetBytes(p);
            }
            if (swap)
            {
                // Reverses the byte order that BitConverter produced.
                bytes = BaseConverter.SwapBytes(bytes);
            }
            return bytes;
        }

        public override string ToString()
        {
            // Four uppercase hex digits, so 44 shows as "002C". Larger values show more digits.
            string radix = "X4";
            return PointerType + ": " + m_PointerValue.ToString(radix);
        }
    }
}
