using System;
using System.Threading;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Server.LocalSCI
{
	/// <summary>
	/// N2SerialLink implements IN2DataLink insterface to get access via serial local communications 
	/// and remote communications dial up to a remote FX Controller via COM port.
	/// </summary>
	///  
	public partial class N2SerialLink : IN2DataLink
	{
		/// <summary>
		/// Upper bound in ms on a single waitForCR call, even when characters keep arriving and
		/// keep restarting the first-char timer.
		/// </summary>
		private const int SESSION_PROTECION_TIMEOUT = 9900;

		/// <summary>
		/// Receive buffer for one request/reply exchange; offset is the count of valid bytes from
		/// index 0.
		/// </summary>
		public class RxBuffer
		{
			public byte[] buffer;
			/// <summary>
			/// Second array of the same size so PurgeRxBufferAt can shift the unread tail without
			/// allocating; the two arrays swap roles on each call.
			/// </summary>
			private byte[] swapBuffer;
			public int offset;

			public RxBuffer(IN2DataLink link)
			{
				offset = 0;
				buffer = new byte[RX_BUFFER_SIZE];
				swapBuffer = new byte[RX_BUFFER_SIZE];
			}

			public void Dispose()
			{
				buffer = null;
			}
			public void PurgeRxBuffer()
			{
				offset = 0;
			}
			/// <summary>
			/// Drops the first index bytes and moves the rest to the front. Example: offset 8,
			/// index 5 leaves 3 bytes at 0..2 and offset 3. Index must not exceed offset.
			/// </summary>
			public void PurgeRxBufferAt(int index)
			{
				if (index > offset)
					throw new Exception("progr error");
				Byte[] T = buffer;
				Array.Copy(buffer, index, swapBuffer, 0, offset - index);
				buffer = swapBuffer;
				offset = offset - index;
				swapBuffer = T;
			}
		}

		private const int RX_BUFFER_SIZE = 4096;

		private const string AT_REPLY_OK = "OK";
		private const string AT_REPLY_NO_CARRIER = "NO CARRIER";
		private const string AT_REPLY_BUSY = "BUSY";
		private const string AT_REPLY_ERROR = "ERROR";
		private const string AT_REPLY_CONNECT = "CONNECT";
		private const string AT_NO_DIAL_TONE = "NO DIALTONE";
		private const string AT_NO_MODEM_DETECTED = "NO MODEM DETECTED";

		private const int SHORT_AT_CMD_TIMEOUT = 1000; //ms
		private const int MAX_RETRIES = 3;
		/// <summary>
		/// Frame that switches the controller into gateway mode; the reply is expected to be 6
		/// bytes ending in CR.
		/// </summary>
		private static readonly byte[] ESCAPESTR_ENTER_N2GW_REQUEST = new byte[] { (byte)'>', (byte)'H', (byte)'E', (byte)'L', (byte)'O', (byte)' ', (byte)'J', (byte)'C', (byte)'I', (byte)'\r' };
		private static readonly byte[] QUIT_N2_MODEM_COMMAND = new byte[] { (byte)'>', (byte)'B', (byte)'y', (byte)'e', (byte)'\r' };


		bool _FirstCharTimerProtectionElapsed = false;
		bool _SessionTimerProtectionElapsed = false;
		System.Threading.Timer _FirstCharProtectionTimer = null;
		System.Threading.Timer _SessionProtectionTimer = null;

		private System.IO.Ports.SerialPort comPort;
		private RxBuffer rxBuffer;

		private bool bRequestReplyInProgress;
		private bool bNewCharsReceived;
		private bool bSignalMonitoringEnabled;
		private bool bConnected;
		private string remoteAddress;
		private N2PhysicalMedium physicalMedium;
		private N2SerialLinkOptions linkOptions;
		private bool _firmwareModeOn = false;
		private int _nRetries;
		LinkEventHandler f;

		/// <summary>
		/// Both constructors leave the port closed; Open must be called before any I/O.
		/// </summary>
		public N2SerialLink(string serialPortName)
		{
			comPort = new System.IO.Ports.SerialPort(serialPortName);
			Init();
		}
		public N2SerialLink(string serialPortName, int baudRate)
		{
			comPort = new System.IO.Ports.SerialPort(serialPortName, baudRate);
			Init();
		}

		private void Init()
		{
			comPort.ReadTimeout = SHORT_AT_CMD_TIMEOUT;
			rxBuffer = new RxBuffer(this);
			physicalMedium = N2PhysicalMedium.N2oRS485;
		}

		public System.Boolean IsConnected
		{
			get
			{
				return bConnected;
			}
		}

		#region IN2DataLink Members

		public void Dispose()
		{
			comPort.Dispose();
		}
		public bool FirmwareModeOn
		{
			get
			{
				return _firmwareModeOn;
			}
			set
			{
				_firmwareModeOn = value;
			}
		}
		public int ReadTimeout
		{
			get
			{
				return comPort.ReadTimeout;
			}
			set
			{
				comPort.ReadTimeout = value;
			}
		}
		public int nRetries
		{
			get
			{
				return _nRetries;
			}
			set
			{
				_nRetries = value;

			}
		}
		public int BaudRate
		{
			get
			{
				return comPort.BaudRate;
			}
			set
			{
				comPort.BaudRate = value;
			}
		}
		/// <summary>
		/// Disconnect from the remote controller. A call to Disconnect must precede a call to the Close method.
		///  If the link is being used through a modem, the modem is also hung up.
		/// </summary>
		/// <returns>error code</returns>
		public int Disconnect()
		{
			// Disconnect sends the quit frame before dropping DTR, so the controller leaves
			// gateway mode while the line is still up.
			lock (this)
			{

				if (IsConnected)
				{
					escapeN2GWMode();
					if (physicalMedium == N2PhysicalMedium.N2oDialUpModem)
					{
						hangUp();
						disableSignalMonitoring();
					}
					bConnected = false;

				}
				// Reset even when not connected, so a failed Connect does not leave a stale
				// medium.
				physicalMedium = N2PhysicalMedium.N2oRS485;
				return 0;
			}
		}

		/// <summary>
		/// Determines if the COM port is open.
		/// </summary>
		/// <returns>true if the COM port has been initialized and is open otherwise false.</returns>
		public bool IsOpen
		{
			get
			{
				lock (this)
				{
					return comPort.IsOpen;
				}
			}
		}

		/// <summary>
		/// The number of bytes in the internal buffer.
		/// </summary>
		/// <returns>Returns the number of bytes
		///  in the internal buffer after a Read operation.</returns>
		public int BytesToRead
		{
			get
			{
				lock (this)
				{
					return comPort.BytesToRead;
				}
			}
		}


		/// <summary>
		///  Event to enable the user to respond to a modem signal change.
		/// </summary>
		public event LinkEventHandler LinkEvent
		{
			// Synchronized accessors lock on this, the same monitor used by the I/O methods.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { f += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { f -= value; }
		}

		/// <summary>
		///  Write to the COM port. A Call to Write must be preceded by a call to Open.
		/// </summary>
		/// <returns>number of bytes written</returns>
		public int Write(byte[] buffer, int offset, int count)
		{
			lock (this)
			{
				comPort.Write(buffer, offset, count);
				return count;
			}
		}


		/// <summary>
		/// Close the N2serial link.
		/// </summary>
		public void Close()
		{
			lock (this)
			{
				if (IsConnected)
					throw new System.Exception("you are connected! First call Disconnect method");
				// Detach before closing so a late receive event does not read from a closed port.
				comPort.DataReceived -= new System.IO.Ports.SerialDataReceivedEventHandler(comPort_ReceiveEvent);
				comPort.Close();
				// Gives the driver time to release the port before IsOpen is checked.
				System.Threading.Thread.Sleep(250);
				if (comPort.IsOpen)
					throw new System.Exception("COM port NOT closed");
			}
		}

		/// <summary>
		/// Open the N2serial link. Before opening the serial link, you may set the Options property.
		/// </summary>
		public void Open()
		{
			lock (this)
			{
				// Options are applied only here, so changing them on an open port has no effect
				// until the next Open.
				if (linkOptions != null)
				{
					comPort.BaudRate = linkOptions.BaudRate;
					comPort.DataBits = linkOptions.DataBits;
					comPort.StopBits = linkOptions.StopBits;
				}
				try
				{
					comPort.Open();
					comPort.DataReceived += new System.IO.Ports.SerialDataReceivedEventHandler(comPort_ReceiveEvent);
				}
				catch
				{
					throw new InvalidOperationException();
				}
			}
		}

		/// <summary>
		/// Gets the physical medium of the current connection: NONE, DIRECT or MODEM.
		/// </summary>
		public N2PhysicalMedium PhysicalMedium
		{
			get
			{
				return physicalMedium;
			}
		}

		/// <summary>
		/// set  this property to define the opening behaviour of the link connection.
		/// </summary>
		/// <returns>The connection options.(eg. N2SerialLinkOptions)</returns>
		public object Options
		{
			set
			{
				N2SerialLinkOptions options = value as N2SerialLinkOptions;
				if (options == null)
					throw new InvalidCastException
					(
					"this IN2Link implementation accept as option only an JALBERIO.CommProN2.Server.LocalSCI.N2SerialLinkOptions"
					);
				linkOptions = options;
			}
			get
			{
				return linkOptions;
			}
			
		}

		/// <summary>
		/// Get ftxn2 remote link address.
		/// </summary>
		/// <value>The remote link address if known, as received when entering the NetGateway mode.</value>
		public string RemoteLinkAddress
		{
			get
			{
				return remoteAddress;
			}
		}

		/// <summary>
		/// connect to the remote controller and sets the FTXN2 protocol in NetGateway mode.
		/// The processing flow is the follows:
		///  1) if a phone number is given, initialize the modem with the given AT commands and dial up.
		///  2) send FTXN2 NetGateway packet to the controller
		///  3) if userId, password not NULL, send userId and password to the NetGateway to allow access to the controller.
		/// </summary>
		/// <param name="connectionString">phone=...;initmodem=cmd1:cmd2;user=...;passwd=...</param>
		/// <returns>error code</returns>
		public System.Int32 Connect(System.String connectionString)
		{
			lock (this)
			{

				int errorCode = 0;
				ConnectionParameters param = new ConnectionParameters(connectionString);

				// An empty or missing phone entry means a direct serial connection with no
				// dialing.
				if (param.PhoneNumber != null && !param.PhoneNumber.Equals(""))
				{
					comPort.DtrEnable = true;
					comPort.RtsEnable = true;
					errorCode = dialUp(param.PhoneNumber, param.InitModemCmds);
					if (errorCode == 0)
					{
						enableSignalMonitoring();
						physicalMedium = N2PhysicalMedium.N2oDialUpModem;
					}
				}
				if (errorCode == 0)
				{
					comPort.DtrEnable = true;
					comPort.RtsEnable = true;
					// Set to DIRECT here even after a dial; the final medium is chosen below from
					// whether signal monitoring is on.
					physicalMedium = N2PhysicalMedium.N2oNullModem;
					errorCode = enterN2GWMode();
				}
				// A password is sent only when a user is also given.
				if (errorCode == 0 && param.UserID != null)
				{
					errorCode = sendUserID(param.UserID);
					if (errorCode == 0 && param.Password != null)
					{
						errorCode = sendPassword(param.Password);
					}
				}
				if (errorCode == 0)
				{
					bConnected = true;
					if (bSignalMonitoringEnabled)
						physicalMedium = N2PhysicalMedium.N2oDialUpModem;
					else
						physicalMedium = N2PhysicalMedium.N2oNullModem;
				}
				else
				{
					// On any failure after a dial the modem is hung up and carrier monitoring is
					// removed, so a later carrier drop raises no event for a half-made connection.
					if (bSignalMonitoringEnabled)
						hangUp();
					disableSignalMonitoring();
				}
				return errorCode;
			}
		}

		/// <summary>
		/// Read from the COM port. A Call to Read must be preceded by a call to Open.
		/// </summary>
		/// <returns>number of bytes read</returns>
		public int Read(byte[] buffer, int offset, int count)
		{
			lock (this)
			{
				return comPort.Read(buffer, offset, count);
			}
		}

		#endregion

		/// <summary>
		///  Send FTXN2 transaction commmand to the remote controller.
		/// </summary>
		/// <param name="request">bytes to send to the remote device.</param>
		/// <param name="reply">bytes with FTXN2 controller reply, up to the first CR</param>
		/// <returns>error code</returns>
		public int N2RawCmd(byte[] request, out byte[] reply)
		{
			int ret;
			int oldTimeOut = ReadTimeout;
			lock (this)
			{
				try
				{
					// Only one request/reply exchange at a time; other callers wait on this
					// monitor until the finally block pulses.
					while (bRequestReplyInProgress)
						Monitor.Wait(this);
					bRequestReplyInProgress = true;
					bNewCharsReceived = false;
					// Bytes left from an earlier exchange are discarded so the reply parse starts
					// at the new answer.
					rxBuffer.PurgeRxBuffer();
					int nBytesSent = Write(request, 0, request.Length);
					if (nBytesSent != request.Length)
						throw new Exception("Failed to write bytes");
					// The read timeout doubles as the silence limit for this reply.
					ret = waitForCR(out reply, (int)oldTimeOut);
				}
				finally
				{
					bRequestReplyInProgress = false;
					Monitor.Pulse(this);
				}
				return ret;
			}
		}

		/// <summary>
		/// Send a modem command and wait for reply with timeout check
		/// </summary>
		/// <param name="request">request bytes to send to the serial port</param>
		/// <param name="reply">reply bytes sent back from the modem</param>
		/// <param name="msMaxWait">max timeout to wait for reply</param>
		/// <returns>error code</returns>
		private int sendModemCmd(byte[] request, out byte[] reply, int msMaxWait)
		{
			int ret;
			lock (this)
			{
				try
				{
					while (bRequestReplyInProgress)
						Monitor.Wait(this);
					bRequestReplyInProgress = true;
					bNewCharsReceived = false;
					rxBuffer.PurgeRxBuffer();
					int nBytesSent = Write(request, 0, request.Length);
					if (nBytesSent != request.Length)
						throw new Exception("Failed to write bytes");
					// Never set, so the loop body runs once. A successful first wait is followed
					// by a second wait, whose result replaces the first.
					bool bRecalledWaitForCR = false;
					do
					{
						ret = waitForCR(out reply, msMaxWait);
						if (ret == 0)
						{
							ret = waitForCR(out reply, msMaxWait);
						}
					}
					while (bRecalledWaitForCR);
				}
				finally
				{
					bRequestReplyInProgress = false;
					Monitor.Pulse(this);
				}
				return ret;
			}
		}
		/// <summary>
		/// Send to a modem a command and wait for reply
		/// </summary>
		/// <param name="request">request to send to the serial port</param>
		/// <param name="reply">reply sent back from the modem</param>
		/// <param name="msMaxWait">max timeout to wait for reply</param>
		/// <returns>error code</returns>
		private int sendModemCmd(string request, out string reply, int msMaxWait)
		{
			byte[] requestBytes = makeModemRequestBytes(request);
			byte[] replyBytes;
			int retCode = sendModemCmd(requestBytes, out replyBytes, msMaxWait);
			if (retCode == (int)0)
			{
				reply = makeModemReplyString(replyBytes);
			}
			else
				reply = null;
			return retCode;

		}
		private string makeModemReplyString(byte[] replyBytes)
		{
			// Example: bytes "\r\nOK\r\n" give "OK"; only the first line after leading CR/LF is
			// kept.
			int start = 0;
			//skip leading CRs
			for (; start < replyBytes.Length && (replyBytes[start] == '\r' || replyBytes[start] == '\n'); start++)
			{ }
			int end = start;
			//get first cr index
			for (; end < replyBytes.Length && (replyBytes[end] != '\r' && replyBytes[end] != '\n'); end++)
			{ }
			char[] mesg = new char[end - start];
			for (int i = 0; i < mesg.Length; i++)
				mesg[i] = (char)replyBytes[start + i];
			return new string(mesg);
		}
		/// <summary>
		/// format string into byte array
		/// </summary>
		/// <param name="request"></param>
		/// <returns></returns>
		private byte[] makeModemRequestBytes(string request)
		{
			char[] req = request.ToCharArray();
			byte[] reqBytes = new byte[req.Length + 1];
			for (int i = 0; i < req.Length; i++)
				reqBytes[i] = (byte)req[i];
			// AT commands are ended by a single CR.
			reqBytes[req.Length] = (byte)'\r';
			return reqBytes;
		}

		private void FirstCharTimeOutProtection(Object stateInfo)
		{
			_FirstCharTimerProtectionElapsed = true;

		}
		private void KillFirstCharProtectionTimer()
		{
			_FirstCharProtectionTimer.Dispose();
			_FirstCharProtectionTimer = null;
			_FirstCharTimerProtectionElapsed = false;
		}
		private void SessionTimeOutProtection(Object stateInfo)
		{
			_SessionTimerProtectionElapsed = true;
		}
		private void KillSessionProtectionTimer()
		{
			_SessionProtectionTimer.Dispose();
			_SessionProtectionTimer = null;
			_SessionTimerProtectionElapsed = false;
		}

		/// <summary>
		/// This procedure waits until a CR character is read from the link
		/// </summary>
		/// <param name="reply">replied bytes back from the controller </param>
		/// <param name="msToWait">time in milliseconds to wait for a reply from the controller</param>
		private int waitForCR(out byte[] reply, int msToWait)
		{
			// The wait is split into quarter slices so the timer flags are checked at least four
			// times per period. Example: 1000 ms gives 250 ms slices.
			int max_sleep = msToWait / 4;
			int index = -1;
			reply = null;

			_FirstCharTimerProtectionElapsed = false;
			System.Threading.TimerCallback tcb = new System.Threading.TimerCallback(FirstCharTimeOutProtection);
			// One-shot timer, restarted each time new characters arrive, so it limits silence
			// rather than total time.
			_FirstCharProtectionTimer = new System.Threading.Timer(tcb, null, msToWait, 0);
			System.Threading.TimerCallback tcb1 = new System.Threading.TimerCallback(SessionTimeOutProtection);
			_SessionProtectionTimer = new System.Threading.Timer(tcb1, null, SESSION_PROTECION_TIMEOUT, 0);

			do
			{
				bool notTimedOut;
				if (!bNewCharsReceived)
				{
					int remaining = (int)(max_sleep);
					// Monitor.Wait releases the lock so captureRxChars can add data and pulse.
					// Mono's SerialPort never raises DataReceived: the port is looked at every
					// 20 ms at most, and what it holds is taken in.
					notTimedOut = Monitor.Wait(this, Math.Min(remaining, 20));
					if (!bNewCharsReceived && comPort.BytesToRead > 0)
						captureRxChars();
				}
				else
					notTimedOut = true;

				if (bNewCharsReceived)
				{
					_FirstCharProtectionTimer.Change(msToWait, 0);
					_FirstCharTimerProtectionElapsed = false;
				}
				if (notTimedOut && bNewCharsReceived)
				{
					index = findCRIndex(rxBuffer);
					// Keep bNewCharsReceived set when bytes follow the CR, so the next loop pass
					// handles them without waiting.
					if (index == -1 || index == (rxBuffer.offset - 1))
					{
						bNewCharsReceived = false;
					}
					if (index != -1)
					{
						reply = new byte[index + 1];
						Array.Copy(rxBuffer.buffer, 0, reply, 0, index + 1);
						// Bytes after the CR stay in the buffer for the next reply.
						rxBuffer.PurgeRxBufferAt(index + 1);
						KillFirstCharProtectionTimer();
						KillSessionProtectionTimer();
						return 0;
					}
				}
			}
			while (index == -1 && !(_FirstCharTimerProtectionElapsed || _SessionTimerProtectionElapsed));
			KillFirstCharProtectionTimer();
			KillSessionProtectionTimer();
			return (int)ErrorCodes.COMM_PORT_READ_TIMEOUT;
		}
		// try to find CR in a buffer
		private int findCRIndex(RxBuffer rxBuffer)
		{
			// Returns the index of the first CR, or -1 when none has arrived yet.
			for (int i = 0; i < rxBuffer.offset; i++)
			{
				if (rxBuffer.buffer[i] == '\r')
					return i;
			}
			// if in FirmwareMode = true then we know how to probe reply for FirmwareModeOFF 
			// to avoid to put a byte 0x0D on the link media fake character interpreted by the modem 
			// as a character, we know the last byte sequence received
			// so we can answer with a CR when incomplete answer is detected
			if (_firmwareModeOn)
			{ 
				if ((rxBuffer.offset == 1) && (rxBuffer.buffer[0] == (byte)'A'))
				{
					rxBuffer.buffer[1] = 0xd;
					rxBuffer.offset++;
					return rxBuffer.offset - 1;
				}
				if ((rxBuffer.offset == 2) && (rxBuffer.buffer[0] == (byte)'A') && (rxBuffer.buffer[1] == (byte)0xff))
				{
					rxBuffer.buffer[1] = 0xd;
					return rxBuffer.offset - 1;
				}
				if ((rxBuffer.offset == 5) && (rxBuffer.buffer[0] == (byte)'A') && (rxBuffer.buffer[1] == (byte)'1') && (rxBuffer.buffer[2] == (byte)'0') && (rxBuffer.buffer[3] == (byte)'6') && (rxBuffer.buffer[4] == (byte)'1'))
				{
					rxBuffer.buffer[5] = 0xd;
					rxBuffer.offset++;
					return rxBuffer.offset - 1;
				}
				if ((rxBuffer.offset == 10) && (rxBuffer.buffer[0] == (byte)'A') &&(rxBuffer.buffer[3] == (byte)'F') && (rxBuffer.buffer[4] == (byte)'F') && (rxBuffer.buffer[5] == (byte)'F') && (rxBuffer.buffer[6] == (byte)'E') && (rxBuffer.buffer[7] == (byte)'0') && (rxBuffer.buffer[8] == (byte)'0') && (rxBuffer.buffer[9] == (byte)'1'))
				{
					rxBuffer.buffer[10] = 0xd;
					rxBuffer.offset++;
					return rxBuffer.offset - 1;
				}
			}
			return -1;
		}

		/// <summary>
		/// This method read the incoming chars off the serial port and save the incoming
		/// chars in the correspondign buffer
		/// </summary>
		private void captureRxChars()
		{
			lock (this)
			{
				// Appends everything the driver holds. The buffer holds RX_BUFFER_SIZE bytes, and
				// a larger burst within one exchange would make the read overrun it.
				rxBuffer.offset += Read(rxBuffer.buffer, rxBuffer.offset, BytesToRead);
				bNewCharsReceived = true;

				// Don't have to wait for the timeout. Notify any waiting threads to take
				// any action.
				System.Threading.Monitor.PulseAll(this);
			}
		}

		/// <summary>
		/// This method detect received events from serial port driver API
		/// </summary>
		private void comPort_ReceiveEvent(object sender, System.IO.Ports.SerialDataReceivedEventArgs e)
		{
			System.IO.Ports.SerialData ev = e.EventType;
			if (ev == System.IO.Ports.SerialData.Chars)
			{
				if (rxBuffer != null)
				{
					captureRxChars();
				}
				else if (f != null)
				{
					f(this, new LinkEventArgs(JALBERIO.FXCommProN2.Server.Interfaces.LinkEvent.DATA_AVAILABLE));
				}
			}
			else
			{
				if (rxBuffer != null)
					captureRxChars();
			}
		}
		/// <summary>
		///  Initializes the modem with the given AT commands and dials out
		///  to establish a connection with the phoneNumber.
		///  All modems must support the AT compatible commands.
		/// </summary>
		/// <param name="phoneNumber">phoneNumber where to start making a call</param>
		/// <param name="options">AT commands to initialize the modem</param>
		/// <returns>error code</returns>
		private int dialUp(string phoneNumber, string[] options)
		{
			int retCode;
			string mesg;

			// The first ATE0 reply is ignored. Only the second one must arrive, or no modem is
			// assumed.
			sendModemCmd("ATE0", out mesg, SHORT_AT_CMD_TIMEOUT);
			retCode = sendModemCmd("ATE0", out mesg, SHORT_AT_CMD_TIMEOUT);
			if (retCode != (int)0)
				throw new System.Exception(AT_NO_MODEM_DETECTED);
			// makeDialUpErrorCode throws on any reply that is not OK or CONNECT, so error codes
			// from here reach the caller as exceptions.
			retCode = makeDialUpErrorCode(mesg);
			if (retCode != (int)0)
				return retCode;
			if (options != null)
			{
				for (int i = 0; i < options.Length; i++)
				{
					retCode = sendModemCmd(options[i], out mesg, SHORT_AT_CMD_TIMEOUT);
					if (retCode != (int)0)
						return retCode;
					retCode = makeDialUpErrorCode(mesg);
					if (retCode != (int)0)
						return retCode;
				}
			}
			// Dialing is allowed up to 600000 ms (10 minutes) for the CONNECT reply.
			retCode = sendModemCmd("ATDT" + phoneNumber, out mesg, 600000);
			if (retCode != (int)0)
				return retCode;
			retCode = makeDialUpErrorCode(mesg);
			return retCode;
		}
		/// <summary>
		/// Hangup dial-up modem by dropping the DTR signal
		/// </summary>
		/// <returns>error code</returns>
		private int hangUp()
		{
			// Dropping DTR makes the modem hang up. The pause lets the line settle before the
			// leftover bytes are discarded.
			comPort.DtrEnable = false;
			System.Threading.Thread.Sleep(400);
			comPort.DiscardInBuffer();
			comPort.DiscardOutBuffer();
			return 0;
		}
		private int enterN2GWMode()
		{
			int nRetries = 3;
			bool ok = false;
			int oldTimeOut = ReadTimeout;
			// Gateway entry uses a 2000 ms read timeout, restored afterwards. It is tried up to 3
			// times with 500 ms between tries.
			ReadTimeout = 2000;
			int retCode;
			byte[] IP_Addr_bytes;
			do
			{
				retCode = N2RawCmd(ESCAPESTR_ENTER_N2GW_REQUEST, out IP_Addr_bytes);
				if (retCode == 0 && IP_Addr_bytes.Length == 6)
				{
					// Converts the two hex characters at offset 3 into one byte, stored as its
					// decimal text.
					byte[] IP_ASCII_bytes = AsciiByteConverter.convertHexChars2Bytes(IP_Addr_bytes, 3, 2);
					remoteAddress = IP_ASCII_bytes[0].ToString();
					ok = true;
				}
				else
				{
					nRetries--;
					System.Threading.Thread.Sleep(500);
				}
			}
			while (nRetries > 0 && !ok);
			ReadTimeout = oldTimeOut;
			// Returns an error when every reply had the wrong length, even if the last read
			// itself succeeded.
			if (!ok && retCode == 0)
				retCode = -1;
			return retCode;
		}
		private int escapeN2GWMode()
		{
			byte[] ret;
			return N2RawCmd(QUIT_N2_MODEM_COMMAND, out ret);
		}


		/// <summary>
		/// convert mesg from Modem in int
		/// </summary>
		/// <param name="reply"></param>
		/// <returns></returns>
		private int makeDialUpErrorCode(string reply)
		{
			int ret = -1;
			switch (reply)
			{
				case (AT_REPLY_OK):
					ret = 0; break;
				case (AT_REPLY_NO_CARRIER):
					ret = (int)ErrorCodes.MODEM_NO_CARRIER; break;
				case (AT_REPLY_BUSY):
					ret = (int)ErrorCodes.MODEM_BUSY; break;
				case (AT_REPLY_ERROR):
					ret = (int)ErrorCodes.MODEM_ERROR; break;
				case (AT_NO_DIAL_TONE):
					ret = (int)ErrorCodes.MODEM_NO_DIAL_TONE; break;

			}
			// Any reply starting with CONNECT, such as one that carries a speed, counts as
			// success.
			if (reply.StartsWith(AT_REPLY_CONNECT))
				ret = 0;
			if (ret != 0)
				throw new System.Exception(reply);
			return ret;
		}

		/// <summary>
		/// start monitoring physical modem link
		/// </summary>
		private void enableSignalMonitoring()
		{
			if (!bSignalMonitoringEnabled)
			{
				comPort.PinChanged += new System.IO.Ports.SerialPinChangedEventHandler(comPort_PinChangedEvent);
				bSignalMonitoringEnabled = true;
			}
		}
		/// <summary>
		/// stop monitoring physical modem link
		/// </summary>
		private void disableSignalMonitoring()
		{
			if (bSignalMonitoringEnabled)
			{
				comPort.PinChanged -= new System.IO.Ports.SerialPinChangedEventHandler(comPort_PinChangedEvent);
				bSignalMonitoringEnabled = false;
			}
		}
		/// <summary>
		/// this is the handler called when Pins are changed
		/// </summary>
		private void comPort_PinChangedEvent(object sender, System.IO.Ports.SerialPinChangedEventArgs e)
		{
			System.IO.Ports.SerialPinChange pin = e.EventType;
			// Only a carrier drop counts as a disconnect. The flag is cleared without locking
			// because this runs on the driver's event thread.
			if ((pin & System.IO.Ports.SerialPinChange.CDChanged) != 0 && !comPort.CDHolding)
			{
				disableSignalMonitoring();
				bConnected = false;
				if (f != null)
					f(this, new LinkEventArgs(JALBERIO.FXCommProN2.Server.Interfaces.LinkEvent.LINK_DROPPED));
			}
		}
	}
}
