/*
 * Helpers that turn property values into uppercase hex text and order compiler lists.
 * ConstValueToHexString picks a conversion by DataType. It writes integers and floats big-endian,
 * and strings as UTF-16 code units with the high byte first. For const properties it then checks
 * that the hex covers exactly Length bytes. The two sort helpers order lists in place, comparing
 * only ObjectType or CDB_Position. IsPatternContained searches one hex string for another at
 * byte-aligned offsets and returns the byte offset of the first hit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class Utils
    {
        /// <summary>
        /// Converteix un valor de IBACnetCompilerPropWithTypedValue a un HEX String per passar-lo al Value de CDB
        /// </summary>
        /// <param name="BACnetVAProperty"></param>
        /// <returns></returns>
        public static StringBuilder ConstValueToHexString(IBACnetCompilerPropWithTypedValue BACnetVAProperty)
        {
            // String types encode this text as it is. Numeric types parse it with Convert, which
            // throws FormatException on non-numeric text and OverflowException when the value is
            // out of range, for example "256" as UInt8.
            string StringValue = BACnetVAProperty.PropertyValue;
            StringBuilder HexValue = null;

            switch (BACnetVAProperty.DataType)
            {
                case eDataType.UInt8:
                    // Two hex digits per byte: "10" becomes "0A".
                    HexValue = new StringBuilder(Convert.ToByte(StringValue).ToString("X2"));
                    break;

                case eDataType.UInt16:
                    // X4 pads to four digits, so "10" gives "000A", which matches a Length of 2.
                    HexValue = new StringBuilder(Convert.ToUInt16(StringValue).ToString("X4"));
                    break;

                case eDataType.UInt32:
                    // X8 pads to eight digits, so "10" gives "0000000A".
                    HexValue = new StringBuilder(Convert.ToUInt32(StringValue).ToString("X8"));
                    break;

                case eDataType.UInt64:
                    // Parsed as a signed Int64, so text above 9223372036854775807 throws
                    // OverflowException. A negative input formats as its two's-complement, for
                    // example "-1" gives "FFFFFFFFFFFFFFFF".
                    HexValue = new StringBuilder(Convert.ToInt64(StringValue).ToString("X16"));
                    break;

                case eDataType.Float:
                    // Convert.ToSingle(string) uses the current culture's number format, so the
                    // accepted decimal separator depends on the machine's culture settings.
                    float fval = Convert.ToSingle(StringValue);
                    HexValue = Utils.FloatToHexString(fval);
                    break;

                case eDataType.String:
                    HexValue = new StringBuilder();
                    // StringToUnicodeHexString replaces HexValue through ref with its own new
                    // builder, so the empty builder made just above is discarded. Each character
                    // adds four hex digits, for example "A" gives "0041".
                    StringToUnicodeHexString(StringValue.ToString(), ref HexValue);
                    break;
            }

            // HexValue is null only when DataType matches no case. In that case the check is
            // skipped and null is returned. Only const properties are checked: the hex digit count
            // divided by two must equal Length. For example, UInt16 "5" gives "0005", which is 2
            // bytes, so Length must be 2.
            if (BACnetVAProperty is IBACnetCompilerPropConst)
            {
                if (HexValue != null && (HexValue.Length / 2) != BACnetVAProperty.Length)
                {
                    // AddInfo lists the type, length, input text and produced hex, one per line,
                    // for the error report.
                    throw new BACnetCompilerException(eBACnetCompilerError.LengthUnmatchWithValue,
                        "DataType = " + BACnetVAProperty.DataType.ToString() + "\n" +
                        "Length = " + BACnetVAProperty.Length + "\n" +
                        "Value = " + BACnetVAProperty.PropertyValue + "\n" +
                        "Generated HEX Value = " + HexValue.ToString());
                }
            }


            return HexValue;
        }

        public static int StringToUnicodeHexString(string SourceString, ref StringBuilder UnicodeString)
        {
            // The builder passed in is replaced, not appended to, so the caller's variable ends up
            // holding only this string's hex.
            UnicodeString = new StringBuilder();
            byte[] b;
            int Result = 0;
            // Works per UTF-16 code unit, so a surrogate pair gives two units and eight hex
            // digits.
            for (int i = 0; i < SourceString.Length; i++)
            {
                // BitConverter.GetBytes(char) returns two bytes in machine order. On little-endian
                // hosts b[1] is the high byte, so appending b[1] first gives big-endian output:
                // 'A' becomes "0041".
                b = BitConverter.GetBytes(SourceString[i]);
                UnicodeString.Append(b[1].ToString("X2"));
                UnicodeString.Append(b[0].ToString("X2"));
                // Result counts the bytes written, two per character. An empty string returns 0
                // and leaves an empty builder.
                Result += 2;
            }

            return Result;
        }

        public static StringBuilder FloatToHexString(float fVal)
        {
            StringBuilder Result = null;
            // Every NaN maps to the fixed constant below rather than to its own bit pattern, so
            // all NaN inputs encode the same way.
            if (float.IsNaN(fVal))
            {
                Result = new StringBuilder("7F810000");
            }
            else
            {
                // GetBytes returns the bytes in machine order, and the loop reads them backwards.
                // On little-endian hosts this gives big-endian hex, so 1.0f becomes "3F800000".
                byte[] b = BitConverter.GetBytes(fVal);
                Result = new StringBuilder();
                for (int i = 0; i < b.Length; i++)
                {
                    byte x = b[b.Length - 1 - i];
                    Result.Append(x.ToString("X2"));
                }
            }

            return Result;
        }

        public static void SortByObjectType(List<IBACnetCompilerObj> list)
        {
            // List.Sort is not stable, so objects with equal ObjectType may change their relative
            // order.
            list.Sort(new BACnetObjectTypeComparer());
        }

        public static void SortByCDB_Position(List<IBACnetCompilerProp> list)
        {
            // Properties that share a CDB_Position may end up in any relative order.
            list.Sort(new BACnetPorpCDBOrdereComparer());
        }

        internal class BACnetObjectTypeComparer : IComparer<IBACnetCompilerObj>
        {
            /// <summary>
            /// Returns 1, -1 or 0 from ObjectType alone. A null element throws when its ObjectType
            /// is read.
            /// </summary>
            public int Compare(IBACnetCompilerObj x, IBACnetCompilerObj y)
            {
                int Result = 0;

                if (x.ObjectType != y.ObjectType)
                {
                    if (x.ObjectType > y.ObjectType)
                    {
                        Result = 1;
                    }
                    else
                    {
                        Result = -1;
                    }
                }

                return Result;

            }
        }

        internal class BACnetPorpCDBOrdereComparer : IComparer<IBACnetCompilerProp>
        {
            /// <summary>
            /// Same scheme as the comparer above, keyed on CDB_Position. For example, positions 5
            /// and 3 give 1, so the property at 3 sorts first.
            /// </summary>
            public int Compare(IBACnetCompilerProp x, IBACnetCompilerProp y)
            {
                int Result = 0;

                if (x.CDB_Position != y.CDB_Position)
                {
                    if (x.CDB_Position > y.CDB_Position)
                    {
                        Result = 1;
                    }
                    else
                    {
                        Result = -1;
                    }
                }

                return Result;

            }
        }

        /// <summary>
        /// Returns (true, byte offset) for the first match starting at an even character index, and
        /// (false, 0) otherwise. A null Src or Pattern, or an empty Pattern, also gives (false, 0).
        /// </summary>
        public static KeyValuePair<bool, ushort> IsPatternContained(ref StringBuilder Src, ref StringBuilder Pattern)
        {
            if (Src != null && Pattern != null && Pattern.Length > 0)
            {
                bool Result = false;

                // Only even character positions start a match, so each match begins on a byte.
                for (int sl = 0; sl < Src.Length; sl += 2)
                {
                    // The first character matches, so the inner loop checks the rest and stops at
                    // the first mismatch.
                    if (Src[sl] == Pattern[0])
                    {
                        Result = true;
                        for (int pl = 1; pl < Pattern.Length && Result != false; pl++)
                        {
                            // A pattern that would run past the end of Src counts as no match at
                            // this start.
                            if ((sl + pl) < Src.Length)
                            {
                                if (Src[sl + pl] != Pattern[pl])
                                {
                                    Result = false;
                                }
                            }
                            else
                            {
                                Result = false;
                            }
                        }

                        if (Result == true)
                        {
                            // The character index divided by two gives the byte offset. For
                            // example, "DD" in "AABBCCDD" matches at index 6 and returns 3.
                            return new KeyValuePair<bool, ushort>(true, (ushort)(sl / 2));
                        }
                    }
                }
            }
            // Reached when nothing matches or the arguments are invalid. Callers must check the
            // bool, because offset 0 is also a valid match position.
            return new KeyValuePair<bool, ushort>(false, 0);
        }
    }
}
