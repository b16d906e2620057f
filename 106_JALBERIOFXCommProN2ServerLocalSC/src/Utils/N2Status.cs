using JALBERIO.FXCommProN2.Server;

namespace JALBERIO.FXCommProN2.Utils
{
    /// <summary>
    /// Status codes of the N2 frame parsers (N2Utils), in the error-code layout of N2Exception.
    /// NM_ECHOED_ERROR is ORed with the nack code the device sends back.
    /// </summary>
    public class N2Status
    {
        public const int NM_NO_ERROR = N2Exception.NO_ERROR;
        public const int NM_ECHOED_ERROR = N2Exception.ERROR_FLAG | N2Exception.SUB_TYPE_N2_PROTOCOL;
        public const int NM_UNEXPECTED_N2_MSG_LENGTH = N2Exception.WRONG_REPLY_MSG_LENGTH;
        public const int NM_BYTE_IN_LENGTH_FIELD = N2Exception.NOT_VALID_HEX_ASCII_CHAR;
        public const int NM_INVALID_N2_END_OF_E = N2Exception.NOT_EOF_LINE_FOUND;
        public const int NM_INVALID_N2_START_OF_E = N2Exception.INVALID_START_OF_REPLY;
        public const int NM_CHECKSUM_ERROR = N2Exception.INVALID_CHK;

        private N2Status() { }
    }
}
