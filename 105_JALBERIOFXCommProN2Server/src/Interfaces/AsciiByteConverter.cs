/*
 * Converts between binary values and their hexadecimal text form, two uppercase characters per
 * byte. Parsing goes through convertHexDigitToValue, which accepts either letter case, and reads
 * digits in pairs with the high nibble first. Formatting splits each byte into two nibbles and
 * looks each one up in code2Ascii through nibble2Ascii. The ushort, byte-array and string
 * formatters all build on byte2HexAscii, and every member is static.
 */
using System;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    public class AsciiByteConverter
    {
        /// <summary>
        /// The index is the nibble value 0..15, so code2Ascii[12] is "C"; the output is always
        /// uppercase.
        /// </summary>
        private static readonly String[] code2Ascii=
        {                    
            "0", "1", "2", "3", 
            "4", "5", "6", "7",  
            "8", "9", "A", "B", 
            "C", "D", "E", "F"  
        };
        
        /// <summary>
        /// Default constructor - not allowed.
        /// </summary>
        private AsciiByteConverter() { }

        /// <summary>
        /// Accepts upper- and lowercase letters. Any other character throws ArgumentException, and
        /// the pair-parsing methods let it pass through.
        /// </summary>
        public static byte convertHexDigitToValue(char hexDigit)
        {
            switch (hexDigit)
            {
                case '0': return 0x0;
                case '1': return 0x1;
                case '2': return 0x2;
                case '3': return 0x3;
                case '4': return 0x4;
                case '5': return 0x5;
                case '6': return 0x6;
                case '7': return 0x7;
                case '8': return 0x8;
                case '9': return 0x9;
                case 'A':
                case 'a': return 0xa;
                case 'B':
                case 'b': return 0xb;
                case 'C':
                case 'c': return 0xc;
                case 'D':
                case 'd': return 0xd;
                case 'E':
                case 'e': return 0xe;
                case 'F':
                case 'f': return 0xf;
                default: throw new System.ArgumentException("allowed hex digit are 0-9 'A'-'F' and 'a'-'f'");
            }
        }

        public static byte[] convertAsciiHex2Bytes(string asciiString)
        {
            // An odd count would leave one digit without a partner, so it is refused before any
            // conversion; an empty string yields an empty array.
            if ((asciiString.Length & 1) != 0)                
            {                
                throw new System.ArgumentException();            
            }
            byte[] b = new byte[asciiString.Length >> 1];
            // Each pair puts the high nibble first, so "1F" gives 1*16+15 = 31.
            for (int i = 0; i < b.Length; i++)
                b[i] = (byte)(convertHexDigitToValue(asciiString[2 * i]) * 16
                            + convertHexDigitToValue(asciiString[2 * i + 1]));
            return b;
        }

        /// <summary>
        /// Reads nBytes characters starting at offset, taking each byte as one ASCII digit. That
        /// range must lie inside hexCharDigits.
        /// </summary>
        public static byte[] convertHexChars2Bytes(byte[] hexCharDigits, int offset, int nBytes)
        {
            if ((nBytes & 1) != 0)
            {
                throw new System.ArgumentException();
            }
            byte[] b = new byte[nBytes >> 1];
            for (int i = 0; i < b.Length; i++)
                b[i] = (byte)(convertHexDigitToValue((char)hexCharDigits[offset + 2 * i]) * 16
                            + convertHexDigitToValue((char)hexCharDigits[offset + 2 * i + 1]));
            return b;
        }

        public static byte[] convertHexChars2Bytes(byte[] hexCharDigits)
        {
            return convertHexChars2Bytes(hexCharDigits, 0, hexCharDigits.Length);
        }

        public static string ushort2HexAscii(ushort shortVal)
        {
            // The high byte comes first, so 0x12AB gives "12" then "AB", always four characters.
            byte higherOrderByte = (byte)(shortVal >> 8);
            byte lowerOrderByte = (byte)(shortVal & 0xff);
            return byte2HexAscii(higherOrderByte) +byte2HexAscii(lowerOrderByte);
                       
        }

        public static string convertAsciiStringTo2HexAscii(string asciiTextString)
        {
            string hexTextString = "";
            for (int i = 0; i < asciiTextString.Length; i++)
            {
                // Each character is cast to a byte, so "A" becomes 0x41 and then "41"; the result
                // is twice as long as the input.
                byte bAsciiChar = (byte)asciiTextString[i];
                hexTextString += byte2HexAscii(bAsciiChar);
            }
            return hexTextString;
        }


        public static string byte2HexAscii(byte byteVal)
        {
            // 0x3C splits into nibbles 3 and 0xC, giving "3C".
            byte higherOrderNibble = (byte)(byteVal >> 4);
            byte lowerOrderNibble = (byte)(byteVal & 0x0f);
            return nibble2Ascii(higherOrderNibble) + nibble2Ascii(lowerOrderNibble);
        }

        public static string bytes2HexAscii(byte[] bytes)
        {
            string hexTextString = "";
            for (int i = 0; i < bytes.Length; i++)
            {                               
                hexTextString += byte2HexAscii(bytes[i]);                
            }
            return hexTextString;
        }

        public static string nibble2Ascii(byte nibble)
        {
            // A value above 15 falls outside code2Ascii and throws IndexOutOfRangeException.
            return code2Ascii[nibble];
        }
    }
}
