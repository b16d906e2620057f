using System;
using System.Collections;
using System.Globalization;
using System.Text;

namespace JALBERIO.Utilities.Converters
{
    /// <summary>
    /// Conversions between bytes, hex text, bits and numbers used by the database compilers, and
    /// tolerant parsing of numbers and flags read from XML. The string methods are also extension
    /// methods.
    /// </summary>
    public static class BaseConverter
    {
        /// <summary>
        /// Returns a new array in reverse order; BitConverter's little-endian bytes come out high
        /// byte first.
        /// </summary>
        public static byte[] SwapBytes(byte[] raw)
        {
            byte[] swapped = new byte[raw.Length];
            for (int i = 0; i < raw.Length; i++)
            {
                swapped[i] = raw[raw.Length - 1 - i];
            }
            return swapped;
        }

        /// <summary>
        /// Reads two hex digits per byte, "0A1F" gives 0A 1F; a trailing odd digit is dropped.
        /// </summary>
        public static byte[] HexToByte(this string hex)
        {
            byte[] bytes = new byte[hex.Length / 2];
            for (int i = 0; i < bytes.Length; i++)
            {
                bytes[i] = Convert.ToByte(hex.Substring(i * 2, 2), 16);
            }
            return bytes;
        }

        /// <summary>
        /// Two upper-case hex digits per byte; null gives an empty string.
        /// </summary>
        public static string ByteToHex(byte[] raw)
        {
            if (raw == null)
                return "";
            return ByteToHex(raw, raw.Length);
        }

        /// <summary>
        /// Hex text of a byte sequence.
        /// </summary>
        public static string ByteToHex(System.Collections.Generic.IEnumerable<byte> raw)
        {
            if (raw == null)
                return "";
            return ByteToHex(new System.Collections.Generic.List<byte>(raw).ToArray());
        }

        /// <summary>
        /// Hex text of the first length bytes.
        /// </summary>
        public static string ByteToHex(byte[] raw, int length)
        {
            StringBuilder buffer = new StringBuilder(length * 2);
            for (int i = 0; i < length; i++)
            {
                buffer.Append(raw[i].ToString("X2"));
            }
            return buffer.ToString();
        }

        /// <summary>
        /// Decodes text stored as hex ASCII codes, "4142" gives "AB".
        /// </summary>
        public static string GetStringFromHexAscii(this string hex)
        {
            byte[] codes = HexToByte(hex);
            char[] chars = new char[codes.Length];
            for (int i = 0; i < codes.Length; i++)
            {
                chars[i] = (char)codes[i];
            }
            return new string(chars);
        }

        /// <summary>
        /// One byte per character followed by a 0 terminator, so "AB" gives 41 42 00. A character
        /// above 255 throws OverflowException.
        /// </summary>
        public static byte[] StringToByte(this string str)
        {
            byte[] bytes = new byte[str.Length + 1];
            for (int i = 0; i < str.Length; i++)
            {
                bytes[i] = Convert.ToByte(str[i]);
            }
            return bytes;
        }

        /// <summary>
        /// Puts the decimal separator of the current culture in place of '.' or ',', so that
        /// double.Parse reads numbers written in either form.
        /// </summary>
        public static string FixDecimal(this string val)
        {
            string separator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            return val.Replace(",", separator).Replace(".", separator);
        }

        /// <summary>
        /// "true"/"false" in any case, or a number: zero is false, any other number true.
        /// </summary>
        public static bool StringToBool(this string val)
        {
            bool result;
            if (bool.TryParse(val, out result))
                return result;
            return NumericStringToBool(val);
        }

        /// <summary>
        /// Zero is false, any other number true; text that is no number throws FormatException.
        /// </summary>
        public static bool NumericStringToBool(string val)
        {
            return int.Parse(val.Trim(), CultureInfo.InvariantCulture) != 0;
        }

        public static string BoolToNumericString(bool val)
        {
            return val ? "1" : "0";
        }

        /// <summary>
        /// Bit 0 is the least significant; only the first 8 bits count.
        /// </summary>
        public static byte BitsToByte(this BitArray bits)
        {
            byte result = 0;
            for (int i = 0; i < bits.Count && i < 8; i++)
            {
                if (bits[i])
                    result |= (byte)(1 << i);
            }
            return result;
        }

        /// <summary>
        /// Bit 0 is the least significant; only the first 32 bits count.
        /// </summary>
        public static uint BitsToNumber(bool[] bits)
        {
            uint result = 0;
            for (int i = 0; i < bits.Length && i < 32; i++)
            {
                if (bits[i])
                    result |= 1u << i;
            }
            return result;
        }

        /// <summary>
        /// The lowest count bits of the number, bit 0 first.
        /// </summary>
        public static bool[] NumberToBits(uint number, int count)
        {
            bool[] bits = new bool[count];
            for (int i = 0; i < count && i < 32; i++)
            {
                bits[i] = ((number >> i) & 1) != 0;
            }
            return bits;
        }

        /// <summary>
        /// Reads big-endian, the last byte least significant, so 01 2C gives 300.
        /// </summary>
        public static long BytesToInt64(byte[] raw)
        {
            long result = 0;
            for (int i = 0; i < raw.Length; i++)
            {
                result = (result << 8) | raw[i];
            }
            return result;
        }

        /// <summary>
        /// The digits of value in the given base (2 to 36), upper case, "-" in front of a negative
        /// value: 255 in base 16 gives "FF".
        /// </summary>
        public static string DecimalToBase(long value, int toBase)
        {
            const string digits = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ";
            if (toBase < 2 || toBase > digits.Length)
                throw new ArgumentOutOfRangeException("toBase");
            if (value == 0)
                return "0";

            bool negative = value < 0;
            ulong rest = negative ? (ulong)(-(value + 1)) + 1 : (ulong)value;
            StringBuilder sb = new StringBuilder();
            while (rest > 0)
            {
                sb.Insert(0, digits[(int)(rest % (ulong)toBase)]);
                rest /= (ulong)toBase;
            }
            if (negative)
                sb.Insert(0, '-');
            return sb.ToString();
        }

        /// <summary>
        /// Cuts value to maxDecimals decimals (towards zero) and keeps it within what a field of
        /// dataSize characters shows: dataSize - maxDecimals - 1 integer digits when there are
        /// decimals, dataSize otherwise. 1234.567 with 1 decimal and size 5 gives 999.9.
        /// </summary>
        public static double Truncate(double value, int maxDecimals, int dataSize)
        {
            double factor = Math.Pow(10, maxDecimals);
            double result = Math.Truncate(value * factor) / factor;

            int integerDigits = maxDecimals > 0 ? dataSize - maxDecimals - 1 : dataSize;
            if (integerDigits < 0)
                integerDigits = 0;
            double limit = Math.Pow(10, integerDigits) - 1 / factor;
            if (result > limit)
                result = limit;
            else if (result < -limit)
                result = -limit;
            return result;
        }

        /// <summary>
        /// Differences up to e count as equal, so for numbers exactly one of DoubleEquals,
        /// DoubleGreater and DoubleLess is true.
        /// </summary>
        public static bool DoubleEquals(double x, double y, double e)
        {
            return Math.Abs(x - y) <= e;
        }

        public static bool DoubleGreater(double x, double y, double e)
        {
            return x > y + e;
        }

        public static bool DoubleLess(double x, double y, double e)
        {
            return x < y - e;
        }
    }
}
