/*
 * Holds numeric limits and byte lengths for point types. These cover the signed, bitfield and
 * unsigned ranges of one, two and four bytes, the float and short float limits, and two int
 * invalid-value markers.
 */
using System;

namespace JALBERIO.Common.Types
{
    public class Constants
    {
        /// <summary>
        /// Static readonly fields are read at run time, but const fields are copied into calling
        /// assemblies when those compile, so changing a const requires rebuilding them.
        /// </summary>
        public static readonly sbyte MIN_SN1 = -128;
        public static readonly sbyte MAX_SN1 = 127;
        public static readonly Int16 MIN_SN2 = -32768;
        public static readonly Int16 MAX_SN2 = 32767;
        public static readonly Int32 MIN_SN4 = -2147483648;
        public static readonly Int32 MAX_SN4 = 2147483647;

        public const int INVALID_FLOAT = 0x7F810000;
        public const int INVALID_SHORT_FLOAT = 0x00007FF0;

        /// <summary>
        /// Byte lengths of the N2 point types.
        /// </summary>
        public const int N2IO_UInt8 = 1;
        /// <summary>
        /// Together with N2IO_UInt8, these lengths match the sizes of byte, ushort and float: 1, 2
        /// and 4 bytes.
        /// </summary>
        public const int N2IO_UInt16 = 2;
        public const int N2IO_FLOAT = 4;

        /// <summary>
        /// The BF and UN ranges hold the same numbers, the full ranges of byte, ushort and uint.
        /// </summary>
        public static readonly Byte MIN_BF1 = 0;
        public static readonly Byte MAX_BF1 = 0x00ff;
        public static readonly ushort MIN_BF2 = 0;
        public static readonly ushort MAX_BF2 = 0x0000ffff;
        public static readonly uint MIN_BF4 = 0;
        public static readonly uint MAX_BF4 = 0xffffffff;

        /// <summary>
        /// These equal float.MinValue and float.MaxValue.
        /// </summary>
        public static readonly float MIN_FLOAT = -3.4028235e+38f;
        public static readonly float MAX_FLOAT = 3.4028235e+38f;
        /// <summary>
        /// The short float range is lopsided, running from -32752 up to 32751.99, which a float
        /// stores as 32751.990234375.
        /// </summary>
        public static readonly float MIN_SHORT_FLOAT = -32752;
        public static readonly float MAX_SHORT_FLOAT = 32751.99f;

        public static readonly Byte MIN_UN1 = 0;
        public static readonly Byte MAX_UN1 = 0xFF;
        public static readonly ushort MIN_UN2 = 0;
        public static readonly ushort MAX_UN2 = 0xFFFF;
        public static readonly uint MIN_UN4 = 0;
        public static readonly uint MAX_UN4 = 0xFFFFFFFF;
    }
}
