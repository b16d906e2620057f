/*
 * Shared numeric limits, invalid-value markers and string codes. Each MIN_/MAX_ pair copies the
 * .NET limits of the type it is declared with, except the short-float pair, which bounds what
 * Converter.ToShortFloat accepts. The two-character codes restart at "00" in every group, so a
 * code only has meaning together with its group. APPCONFIG_DB_KEY is the app-settings key
 * DBConnections.CreateInstance reads to find the database root.
 */
using System;

namespace JALBERIO.Common
{
    public class Constants
    {
        public static readonly sbyte MIN_SN1 = sbyte.MinValue;
        public static readonly sbyte MAX_SN1 = sbyte.MaxValue;
        public static readonly short MIN_SN2 = short.MinValue;
        public static readonly short MAX_SN2 = short.MaxValue;
        public static readonly int MIN_SN4 = int.MinValue;
        public static readonly int MAX_SN4 = int.MaxValue;
        public static readonly byte MIN_BF1 = byte.MinValue;
        public static readonly byte MAX_BF1 = byte.MaxValue;
        public static readonly UInt16 MIN_BF2 = UInt16.MinValue;
        public static readonly UInt16 MAX_BF2 = UInt16.MaxValue;
        public static readonly UInt32 MIN_BF4 = UInt32.MinValue;
        public static readonly UInt32 MAX_BF4 = UInt32.MaxValue;
        public static readonly float MIN_FLOAT = float.MinValue;
        public static readonly float MAX_FLOAT = float.MaxValue;
        /// <summary>
        /// Converter.ToShortFloat throws OutOfRangeException below -32752.0 or above 32751.99;
        /// inside this range the largest magnitude still fits the four-bit exponent (stored
        /// exponent 15).
        /// </summary>
        public static readonly float MIN_SHORT_FLOAT = (float)-32752.0;
        public static readonly float MAX_SHORT_FLOAT = (float)32751.99;
        public static readonly byte MIN_UN1 = byte.MinValue;
        public static readonly byte MAX_UN1 = byte.MaxValue;
        public static readonly UInt16 MIN_UN2 = UInt16.MinValue;
        public static readonly UInt16 MAX_UN2 = UInt16.MaxValue;
        public static readonly UInt32 MIN_UN4 = UInt32.MinValue;
        public static readonly UInt32 MAX_UN4 = UInt32.MaxValue;
        /// <summary>
        /// 0x7F800000 is the IEEE 754 single-precision bit pattern for positive infinity, read as
        /// an Int32.
        /// </summary>
        public const Int32 INVALID_FLOAT = 0x7F800000;
        public const Int32 INVALID_SHORT_FLOAT = 0x7FF0; // 32752 no NaN, INF representation
        // xml database tag attributes
        public const String APPCONFIG_DB_KEY = "XMLDB";
        public const String ENVIRONMENT_FRAMEWORK_VARIABLE = "JALBERIO_FRAMEWORK";

        /// <summary>
        /// SMS parameter codes; the same strings recur with other meanings in the printer, mail,
        /// RS232 and modem groups below.
        /// </summary>
        public const String SMS_NUMBER_OF_RETRIES = "00";
        public const String SMS_RETRY_INTERVAL = "01";
        public const String SMS_LOCATION = "02";
        public const String SMS_SERVICE_CENTER = "03";

        /// <summary>
        /// Printer codes run from "00" to "06", so a printer parameter can share a code with an SMS
        /// parameter.
        /// </summary>
        public const String PRINT_NUM_COLUM = "00";
        public const String PRINT_BAUD_RATE = "01";
        public const String PRINT_FLOW_CONTROL = "02";
        public const String PRINT_STOP_BITS = "03";
        public const String PRINT_DATA_BITS = "04";
        public const String PRINT_PARITY = "05";
        public const String PRINT_PORT_NUM = "06";

        public const String MAIL_CONNECTION_TYPE = "00";
        public const String MAIL_NUMBER_OF_RETRIES = "01";
        public const String MAIL_RETRY_INTERVAL = "02";
        public const String MAIL_LOCATION = "03";
        public const String MAIL_DELIVERY_ADDRESS = "04";
        public const String MAIL_ISP_ACCES = "05";
        // RS232
        public const String RS232_BAUD_RATE = "00";
        /// <summary>
        /// RS232 codes; the modem group below reuses "00" to "04" for different settings.
        /// </summary>
        public const String RS232_FLOW_CONTROL = "01";
        public const String RS232_STOP_BITS = "02";
        public const String RS232_DATA_BITS = "03";
        public const String RS232_PARITY = "04";
        // MODEM	
        public const String MODEM_TYPE = "00";
        public const String MODEM_DIAL = "01";
        public const String MODEM_BAUD_RATE = "02";
        public const String MODEM_RING_NUMBERS = "03";
        public const String MODEM_NUMBERS_OF_RETRIES = "04";
        public const String MODEM_AUTO_BAUD = "05";
        public const String MODEM_INIT_STRING = "06";
        public const String MODEM_CARD_PIN = "07";

    }
}
