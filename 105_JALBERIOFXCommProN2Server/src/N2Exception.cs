using System;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Server
{
	/// <summary>
	/// The exception this module can throw.
	/// </summary>
	public class N2Exception : System.Exception
    {
        /// <summary>
        /// Success value for int status returns, as INetworkInterface.Close documents.
        /// </summary>
        public const int NO_ERROR = 0;        
        // 31 bit flag
        public const int ERROR_FLAG = unchecked((int)0x80000000);
        // 31 bit mask
        public const int ERROR_MASK = unchecked((int)ERROR_FLAG);
        // subtype bits 29-30
        public const int SUB_TYPE_MASK = 0x60000000;
        // bit 29 set
        public const int SUB_TYPE_N2_PROTOCOL = 0x20000000;
        // bit 30 set
        public const int SUB_TYPE_LINK = 0x40000000;
        // both bits 29 and 30 cleared
        public const int SUB_TYPE_GENERIC = 0;
        
        // 8 bits LSB represent the nack code
        public const int N2_ERROR_CODE_MASK = 0x000000ff;
        /// <summary>
        /// N2 nack codes. They fit in the low byte covered by N2_ERROR_CODE_MASK.
        /// </summary>
        public const int N2_WAITING_FOR_IDENTIFY = 0;
        public const int N2_UNDEFINED_COMMNAND = 1;
        public const int N2_INVALID_CHECKSUM = 2;
        public const int N2_INPUT_BUFFER_OVERRUN = 3;
        public const int N2_WRONG_MESSAGE_SIZE = 5;
        public const int N2_INVALID_DATA = 16;
        public const int N2_INVALID_COMMAND = 17;
        public const int N2_COMMAND_NOT_ACCEPTED = 18;

		public const int Err_notready = 3;
		public const int LINK_RX_TIMEOUT = 0x00000008;
        
	    /// <summary>
	    /// unchecked is needed because these values exceed int.MaxValue. Example: 0xC0000001 has
	    /// ERROR_FLAG and SUB_TYPE_LINK set, so ErrorCode &amp; SUB_TYPE_MASK is 0x40000000, a link
	    /// error with low byte 0x01. 0x80000064 masks to 0, the generic subtype.
	    /// </summary>
	    public const int LINK_CANNOT_OPEN_PORT        = unchecked((int)0xc0000001);
	    public const int INTERFACE_ALREADY_OPEN       = unchecked((int)0x80000064);
		public const int WRONG_REPLY_MSG_LENGTH       = unchecked((int)0x80000065);
		public const int REPLY_NAK                    = unchecked((int)0x80000066);
		public const int NOT_VALID_HEX_ASCII_CHAR     = unchecked((int)0x80000067);
		public const int NOT_EOF_LINE_FOUND           = unchecked((int)0x80000068);
		public const int INVALID_START_OF_REPLY       = unchecked((int)0x80000069);
		public const int INVALID_CHK                  = unchecked((int)0x8000006A);
        public const int DEVICE_NOT_READY             = unchecked((int)0x8000006B);
        public const int INTERFACE_NOT_OPEN           = unchecked((int)0x8000006C);		
	    /// <summary>
	    /// The dial-up codes also carry bit 30, so they classify as link errors.
	    /// </summary>
	    public const int DIAL_UP_NO_CARRIER           = unchecked((int)0xC0000064);
		public const int DIAL_UP_BUSY                 = unchecked((int)0xC0000065);
		public const int DIAL_UP_ERROR                = unchecked((int)0xC0000066);
	    public const int DIAL_UP_NO_DIAL_TONE         = unchecked((int)0xC0000067);
		
		/// <summary>
		/// Only the bool constructors set the nack flag. The int-only constructors leave it false.
		/// </summary>
		private int _errorCode;
		private bool _bIS_NackCode;

		/// <summary>
		/// Create exception with native error code and message.
		/// </summary>
		/// <param name="IS_NackCode">Whether the error code is a nack code.</param>
		/// <param name="errorCode">The native error code.</param>
		/// <param name="message">The native error message.</param>
		public N2Exception(bool IS_NackCode, int errorCode,string message) : base(message) 
		{
			_errorCode = errorCode;
			_bIS_NackCode = IS_NackCode;
		}
		
		/// <summary>
		/// Create exception with native error code.
		/// </summary>
		/// <param name="IS_NackCode">Whether the error code is a nack code.</param>
		/// <param name="errorCode">The native error code.</param>
        public N2Exception(bool IS_NackCode, int errorCode)
			: this(IS_NackCode, errorCode, "")
		{
		}

        public N2Exception(bool IS_NackCode)
			: this(false, 0, "")
		{
		}
		/// <summary>
		/// Create exception with native error code and message.
		/// </summary>
		/// <param name="errorCode">The native error code.</param>
		/// <param name="message">The native error message.</param>
		public N2Exception(int errorCode,string message) : base(message) 
		{
			_errorCode = errorCode;			
		}
		
		/// <summary>
		/// Create exception with native error code.
		/// </summary>
		/// <param name="errorCode">The native error code.</param>
		public N2Exception(int errorCode)
			: this(errorCode,"")
		{
		}

		/// <summary>
		/// Gets the native error code.
		/// </summary>
		public int ErrorCode
		{
			get
			{
				return _errorCode;
			}
		}

		public bool IS_NackCode
		{
			get
			{
				return _bIS_NackCode;
			}
		}
	}
}
