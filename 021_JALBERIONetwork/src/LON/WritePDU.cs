/*
 * Builds a memory write packet. It has a five-byte header of mode, address high byte, address low
 * byte, payload length and a fixed 1, followed by the payload. The buffer is sized once from
 * maxLength. The length property can later shrink the payload, and pduBytes returns the header
 * plus the current length.
 */
using System;

namespace JALBERIO.Network.LON
{
    public class WritePDU
    {
        byte[] pduData;
        byte _length;

        public WritePDU(ushort address, byte maxLength)
        {
            pduData = new byte[5 + maxLength];
            pduData[0] = (byte)0;
            // Example: address 4660 stores 18 then 52, since 4660 = 18 * 256 + 52.
            pduData[1] = (byte)(address / 256);
            pduData[2] = (byte)(address % 256);
            pduData[3] = maxLength;
            pduData[4] = (byte)1;
            _length = maxLength;
        }


        /// <summary>
        /// Payload index 0 maps to buffer position 5, so any index of maxLength or more throws
        /// IndexOutOfRangeException.
        /// </summary>
        public byte this[byte index]
        {
            set
            {
                pduData[index + 5] = value;
            }

            get
            {
                return pduData[index + 5];
            }
        }
        public byte[] pduBytes
        {
            get 
            {
                // At full length the internal array itself is returned rather than a copy, so
                // later indexer writes show up in it.
                if (_length + 5 == pduData.Length)
                    return pduData;

                byte[] newPDU = new byte[_length + 5];
                // With maxLength 251 or more, _length + 5 exceeds 255, so the counter is an int.
                for ( int i = 0 ; i < _length + 5 ; i++ )
                    newPDU[i] = pduData[i];
                return newPDU;
            }
        }

        public byte mode 
        {
            get { return pduData[0]; } 
            set 
            {
                if ( value < 0 || value > 3)
                    throw new ArgumentException("the mode attribute can only be one of 0=absolute, 1=read_only_relative, 2=config_relative, 3=statistics_relative");
                pduData[0] = value;
            }
        }

        public byte length 
        {
            get 
            { 
                return _length; 
            } 
            set
            {
                // The length may not grow past the constructor's maxLength, and header byte 3 is
                // kept in step with the stored length.
                if (value <= pduData.Length - 5)
                {
                    _length = value;
                    pduData[3] = value;
                }
                else
                    throw new Exception("The new payload length cannot be bigger than the original size");
            }
        }

        public ushort address
        {
            get
            {
                return (ushort)(pduData[1] * 256 + pduData[2]);
            }
            set
            {
                pduData[1] = (byte)(value / 256);
                pduData[2] = (byte)(value % 256);
            }
        }
    }
}
