/*
 * Stateless static conversion helpers built around the IType and IValue model. Service and
 * resource enums map to two-character IDs and back, and state and value text is parsed into IValue
 * through IType.CreateValue. Values are range-checked against numeric limits or enum states, and
 * values move to and from raw bytes through the ITypeEx stream serializer. A 16-bit short float is
 * also encoded and decoded. The only shared state is the BitW table, which the static constructor
 * fills once before any member runs.
 */
using System;
using System.IO;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Exceptions;

namespace JALBERIO.Common.Items
{


    public class Converter
    {
        #region Constant
        /// <summary>
        /// Each ID maps to exactly one enum value and back, so
        /// GetServiceType(GetServiceID(eServiceType.Sms)) returns Sms, and F0 and F1 round-trip
        /// through the resource pair in the same way.
        /// </summary>
        private const String FAX_SERVICE_ID = "F2";
        private const String MAIL_SERVICE_ID = "F3";
        private const String SMS_SERVICE_ID = "F4";
        private const String WEB_SERVICE_ID = "F5";
        private const String PRINTER_SERVICE_ID = "F6";
        private const String MODEM_HW_RESOURCE_ID = "F0";
        private const String RS232_HW_RESOURCE_ID = "F1";
        #endregion

        #region Constructors
        // Tabella per il bit-shifting per evitare di dichiarare ogni volta le singole costanti
        public static readonly int[] BitW;
        /// <summary>
        /// Fills BitW[i] = 1 &lt;&lt; i for i from 0 to 31, e.g. BitW[4] = 16; BitW[31] lands in
        /// the sign bit and equals int.MinValue.
        /// </summary>
        static Converter()
        {
            BitW = new int[32];
            BitW[(int)(0)] = 0x01;
            for (int i = 1; i < BitW.Length; ++i)
            {
                BitW[(int)(i)] = BitW[(int)(i - 1)] << 1;
            }
        }
        #endregion

        #region Resource Id Converter

        /// <summary>
        /// Only Modem and RS232 have IDs; every other resource type, listed or not, returns null.
        /// </summary>
        public static String GetResourceID(eResourceType ResourceType)
        {
            String sRsoId = null;
            switch (ResourceType)
            {
                case eResourceType.Modem: sRsoId = MODEM_HW_RESOURCE_ID; break;
                case eResourceType.RS232: sRsoId = RS232_HW_RESOURCE_ID; break;
                case eResourceType.Printer: break;
                case eResourceType.Fax: break;
                case eResourceType.Bluetooth: break;
                case eResourceType.ZigBee: break;
                case eResourceType.WiFi: break;
                default:
                    break;
            }
            return sRsoId;
        }

        /// <summary>
        /// Any other string, including null (a string switch on null falls to default), yields
        /// eResourceType.Unknown.
        /// </summary>
        public static eResourceType GetResourceType(String ResourceID)
        {
            eResourceType Type = eResourceType.Unknown;
            switch (ResourceID)
            {
                case MODEM_HW_RESOURCE_ID: Type = eResourceType.Modem; break;
                case RS232_HW_RESOURCE_ID: Type = eResourceType.RS232; break;
                default: break;
            }
            return Type;
        }
        #endregion

        #region Service ID Converter
        /// <summary>
        /// Only Sms, Email, Fax, Printer and Web have IDs; any other service type returns null.
        /// </summary>
        public static String GetServiceID(eServiceType ServiceType)
        {
            String ServiceID = null;
            switch (ServiceType)
            {
                case eServiceType.Sms: ServiceID = SMS_SERVICE_ID; break;
                case eServiceType.Email: ServiceID = MAIL_SERVICE_ID; break;
                case eServiceType.Fax: ServiceID = FAX_SERVICE_ID; break;
                case eServiceType.Printer: ServiceID = PRINTER_SERVICE_ID; break;
                case eServiceType.Web: ServiceID = WEB_SERVICE_ID; break;
                default:
                    break;
            }
            return ServiceID;
        }

        public static eServiceType GetServiceType(String ServiceID)
        {
            eServiceType type = eServiceType.Unknown;
            switch (ServiceID)
            {
                case SMS_SERVICE_ID: type = eServiceType.Sms; break;
                case MAIL_SERVICE_ID: type = eServiceType.Email; break;
                case FAX_SERVICE_ID: type = eServiceType.Fax; break;
                case PRINTER_SERVICE_ID: type = eServiceType.Printer; break;
                case WEB_SERVICE_ID: type = eServiceType.Web; break;
                default:
                    break;
            }
            return type;
        }
        #endregion

        /// <summary>
        /// Strips all parentheses and splits on commas, so "(Off, 0)" passes "Off" as text and
        /// parses " 0" to 0; int.Parse allows the surrounding spaces and extra fields are ignored.
        /// Any failure, such as null input, a missing comma or a non-numeric second field, returns
        /// null instead of throwing.
        /// </summary>
        public static INameValueCouple<int, String> ParseState(string value)
        {
            try
            {
                value = value.Replace("(", "");
                value = value.Replace(")", "");
                string[] cplVal = value.Split(',');

                return new NameValueCouple<int, String>(cplVal[0], int.Parse(cplVal[1]));
            }
            catch
            {
                return null;
            }
        }

        public static IValue GetValue(IType varType, String val)
        {
            IValue varVal;
            if (varType is IEnumType)
            {
                String sVal = val;
                // For enum types the number is the text between the first character and the first
                // comma (or, if there is none, the first period); "(3,On)" gives index 2 and
                // Substring(1, 1) = "3".
                int index = val.IndexOf(",");
                if (index == -1)
                    index = val.IndexOf(".");
                // With no separator, or one in position 0, the whole string must parse as an
                // integer, e.g. "3".
                if (index > 0)
                    sVal = val.Substring(1, index - 1);
                varVal = varType.CreateValue(Int32.Parse(sVal));
            }
            else if (varType is IStructType)
            {
                // Struct types and all others hand the raw text to CreateValue unchanged.
                varVal = varType.CreateValue(val);
            }
            else
            {
                varVal = varType.CreateValue(val);
            }

            return varVal;
        }

        /// <summary>
        /// Numeric types are out of range when the value falls below Min or above Max, using a
        /// tolerance of 0.0001 in the comparisons. Enum types are out of range when no state has
        /// the value's state number. Any other type returns false. val must be the matching value
        /// kind, or the cast throws InvalidCastException.
        /// </summary>
        public static bool OutOfRange(IType type, IValue val)
        {
            bool bRet = false;
            double epsilon = 0.0001;
            if (type is INumericType)
            {
                INumericType oType = (INumericType)type;
                INumericValue nValue = (INumericValue)val;
                double dVal = nValue.ToNumeric();

                if (BaseConverter.DoubleLess(dVal, oType.Min.ToNumeric(), epsilon) || BaseConverter.DoubleGreater(dVal, oType.Max.ToNumeric(), epsilon))
                    bRet = true;
            }
            else if (type is IEnumType)
            {
                IEnumType oIType = (IEnumType)type;
                IEnumValue oEnVal = (IEnumValue)val;

                bRet = oIType.States.Find(delegate(IState st) { return st.Value == oEnVal.ToState().Value; }) == null;
            }

            return bRet;
        }

        public static bool OutOfRange(IType type, Double val)
        {
            bool bRet = false;
            double epsilon = 0.0001;
            if (type is INumericType)
            {
                INumericType oType = (INumericType)type;
                Double dVal = val;

                if (BaseConverter.DoubleLess(dVal, oType.Min.ToNumeric(), epsilon) || BaseConverter.DoubleGreater(dVal, oType.Max.ToNumeric(), epsilon))
                    bRet = true;
            }
            else if (type is IEnumType)
            {
                IEnumType oIType = (IEnumType)type;
                // The cast truncates toward zero, so 2.9 is checked as state 2 and -0.5 as state
                // 0.
                int iVal = (int)val;

                bRet = oIType.States.Find(delegate(IState st) { return st.Value == iVal; }) == null;
            }

            return bRet;
        }

        /// <summary>
        /// Returns null when the type defines no invalid value, so callers must check before use.
        /// </summary>
        public static IValue GetInvalid(IType varType)
        {
            IValue varVal = null;
            if (varType.HasInvalid)
                varVal = varType.Invalid;
            return varVal;
        }

        public static void RawToValue(IItem item, byte[] arr, bool reverse)
        {
            item.Value = RawToValue(item.Type, arr, reverse);
        }

        /// <summary>
        /// The type must implement ITypeEx, or the cast throws InvalidCastException; reverse is
        /// passed to Deserialize unchanged, and ValueToRaw uses the same flag so the two stay
        /// symmetric.
        /// </summary>
        public static IValue RawToValue(IType type, byte[] arr, bool reverse)
        {
            ITypeEx ietype = (ITypeEx)type;

            MemoryStream mStream = new MemoryStream(arr);

            IValue val = ietype.Deserialize(mStream, eSerializedFormat.Default, reverse);

            return val;
        }

        public static byte[] ValueToRaw(IItem item, bool reverse)
        {
            return ValueToRaw(item.Type, item.Value, reverse);
        }

        public static byte[] ValueToRaw(IType type, IValue val, bool reverse)
        {
            ITypeEx ietype = (ITypeEx)type;
            MemoryStream mStream = new MemoryStream();
            ietype.Serialize(mStream, val, eSerializedFormat.Default, reverse);
            // ToArray returns only the bytes written, as a new array, whatever the stream's
            // capacity.
            byte[] bret = mStream.ToArray();
            return bret;
        }

        /// <summary>
        /// Packs a float into 16 bits: bits 15-12 exponent, bit 11 sign, bits 10-0 mantissa with
        /// the leading integer bit stored in bit 10. Values outside the Constants short-float
        /// limits throw OutOfRangeException before any encoding.
        /// </summary>
        public static byte[] ToShortFloat(Single x)
        {
            if (x > Constants.MAX_SHORT_FLOAT || x < Constants.MIN_SHORT_FLOAT)
            {
                if (x != Constants.MAX_SHORT_FLOAT)
                    throw new OutOfRangeException("Value out of range for Short Float");
            }

            Single roof, divider = 0.0f;

            short exp;
            short sign = (short)((x < 0) ? 1 : 0);

            x = (Single)(Math.Abs(x));

            if (x >= 1.0)
            {
                exp = 0;
                for (; exp <= 15; ++exp)
                {
                    roof = (Single)Math.Pow(2.0, exp);
                    // Stops at the largest power of two not above x, so divider lands in [1, 2);
                    // for x = 3.0 the loop stops at exp 1, roof 2, divider 1.5.
                    if (roof > (x / 2.0) && roof <= x)
                    {
                        divider = x / roof;
                        break;
                    }
                }
                // The stored exponent is one more than the power found, so 3.0 stores 2 and
                // 32751.99 (power 14) stores 15, the four-bit maximum.
                ++exp;

            }
            else
            {
                // Below 1.0 the exponent is 0 and the doubled value goes straight into the
                // mantissa, e.g. 0.25 gives divider 0.5, which later sets only bit 9.
                exp = 0;
                divider = x * 2;
            }

            ushort res = 0;
            res = (ushort)(exp << 12 | sign << 11);

            // Eleven passes, from bit 10 down to bit 0: a bit is set whenever divider reaches 1,
            // that 1 is removed, and the rest is doubled. For 3.0, bits 10 and 9 are set, so with
            // exponent 2 the result is 0x2600.
            for (int i = 5; i <= 15; ++i)
            {
                if (divider >= 1.0)
                {
                    res |= (ushort)(1 << (15 - i));
                    divider--;
                }
                divider *= 2;
            }

            // BitConverter writes the ushort in the machine's byte order, and FromShortFloat reads
            // it back the same way.
            return BitConverter.GetBytes(res);
        }

        public static Single FromShortFloat(byte[] b)
        {
            Single x = 0.0f;
            Single divider = (Single)Math.Pow(2.0, -11);

            ushort res = BitConverter.ToUInt16(b, 0);

            ushort mask = 0xF000;
            ushort exp = (ushort)((res & mask) >> 12);

            mask = 0x0800;
            ushort sign = (ushort)((res & mask) >> 11);

            mask = 0x07FF;
            ushort mant = (ushort)(res & mask);

            mask = 0x400;

            double mantissa = 0;
            // Weights mantissa bit 10 as 1, bit 9 as 1/2, and so on down to bit 0 as 2^-10; 0x600
            // gives 1.5.
            for (int i = 0; i <= 10; ++i)
            {
                int m = (mant & mask) >> (10 - i);
                mask >>= 1;
                mantissa += m * Math.Pow(2, -i);
            }

            // The sign is applied to 2^(exp-1) times the mantissa, and then 2^-11 is added; 0x2600
            // gives 2 * 1.5 + 2^-11, about 3.0005.
            x = (Single)(Math.Pow(-1, sign) * Math.Pow(2, exp - 1) * mantissa + divider);

            return x;
        }
    }
}
