/*
 * Builds a byte image in a fixed 65536-byte buffer that begins with the characters "1.0". Text and
 * single bytes are appended in the order they are added. dataBytes returns a trimmed copy that
 * ends in a zero byte.
 */
using System;

namespace JALBERIO.Network.LON
{
    public class SCPT2File
    {
        private const int MAX_SCPT2_SIZE = 65536;
        private byte[] _scpt2Bytes;
        private int _length;

        public SCPT2File()
        {
            _scpt2Bytes = new byte[MAX_SCPT2_SIZE];
            _length = 0;
            addString("1.0");
        }

        public void addString(string str)
        {
            for (int i = 0; i < str.Length; i++)
            {
                // Each char is cast to one byte, which keeps only its low 8 bits.
                _scpt2Bytes[_length++] = (byte)str[i];
                verifySize();
            }
        }

        public void addByte(byte newByte)
        {
            _scpt2Bytes[_length++] = newByte;
            verifySize();
        }

        private void verifySize()
        {
            // The byte is stored before this check runs, so the exception fires as the buffer's
            // last slot is filled.
            if (_length == MAX_SCPT2_SIZE)
                throw new Exception("Exceeding max size for SCPT2 file");
        }

        public byte[] dataBytes
        {
            get
            {
                byte[] tempBytes;

                // Index _length - 1 is always valid because the constructor writes three bytes.
                // The terminator is written into the buffer itself, so a second read adds no
                // further zero.
                if (_scpt2Bytes[_length - 1] != (byte)0)
                    _scpt2Bytes[_length++] = (byte)0;

                tempBytes = new byte[_length];
                Array.Copy(_scpt2Bytes, 0, tempBytes, 0, _length);
                return tempBytes;
            }
        }
    }
}
