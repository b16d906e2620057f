/*
 * Routes N2 protocol requests from callers to serial-port links, with an integer handle selecting
 * the link. The constructor captures the port names and sizes comLinks to match. OpenInterface
 * builds the links, opens one, and records its handle-to-index pair in handle2II. Most request
 * methods resolve the handle through handle2LinkIndex and raise the read timeout to a floor. They
 * then build the request with N2Utils, send it through sendAndWaitReply with retries and 250 ms
 * pauses, and parse the reply with N2Utils. In file-output mode, sendAndWaitReply appends each
 * request to a text file and returns a fixed reply, and several methods skip parsing. A handle
 * must be opened before use, because an unknown handle throws.
 */
using System;
using System.IO;
using System.Text;
using System.Collections;
using System.Threading;
using System.Runtime.CompilerServices;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Server.LocalSCI
{
/// <summary>
/// Each public method maps a handle to one slot of comLinks. Most methods return an int code: 0 for
/// success, otherwise the link's or parser's code.
/// </summary>
public class N2NetworkDriver: IN2NetworkDriver, IDisposable
{
	const int RX_BUFFER_SIZE = 4096;							// local communications path, driver > FXServer, internal buffer size.
	const int MIN_MESSAGE_TIMEOUT = 300;						// minimum timeout value for message exchange, in milliseconds.
	const int MIN_IDSELF_RX_TIMEOUT = 20;						// minimum time that the driver MUST wait for an IdentifyDevice reply.
	const int DEFAULT_RETRIES_VALUE = 3;						// conventional 3 retries (1 + 2 retries).
	const int TIME_TO_WAIT_BEFORE_RETRY = 250;					// time in milliseconds, before a retry.

	//connection to the com ports
	private bool _firmwareModeOn = false;//FirmwareMode is normal false, true only when download firmware
	/// <summary>
	/// Set only by the file-output constructor. It switches sendAndWaitReply from the serial link
	/// to appending to _destFile.
	/// </summary>
	private bool _writeOnFile = false;
	/// <summary>
	/// Kept in the order GetPortNames returned it, unsorted. Index i here names the port that
	/// comLinks[i] is built for.
	/// </summary>
	private string[] portNames;
	/// <summary>
	/// One slot per port name; each slot stays null until the first OpenInterface call fills it.
	/// </summary>
	private IN2DataLink[] comLinks;
	/// <summary>
	/// Maps a boxed int handle to a boxed int index into comLinks. Every read and write of it
	/// happens under lock(this).
	/// </summary>
	private Hashtable handle2II;
	private string _destFile = string.Empty;
	private FileStream FS;
	private StreamWriter SW;
	#region Constructor and Destructor

	/// <summary>
	/// Links are not created here, so OpenInterface must run before any handle-based call.
	/// </summary>
	public N2NetworkDriver()
	{
		portNames = System.IO.Ports.SerialPort.GetPortNames();
		comLinks = new IN2DataLink[portNames.Length];
		handle2II = new Hashtable();
	}
	/// <summary>
	/// Same setup as the default constructor, but requests are written as text lines appended to
	/// FileOutput.
	/// </summary>
	public N2NetworkDriver(string FileOutput)
	{
		portNames = System.IO.Ports.SerialPort.GetPortNames();
		comLinks = new IN2DataLink[portNames.Length];
		handle2II = new Hashtable();
		_writeOnFile = true;
		_destFile = FileOutput;
	}

	public void Dispose()
	{
		Dispose(true);
	}

	/// <summary>
	/// Disposes every link that has been created and closes the file streams if set. With
	/// bDisposing false, nothing is released.
	/// </summary>
	protected virtual void Dispose(bool bDisposing)
	{
		if (bDisposing)
		{
			for (int i = 0; i < comLinks.Length; i++)
			{
				if (comLinks[i] != null)
					((IDisposable)comLinks[i]).Dispose();
                if (SW != null)
                    SW.Close();
                if (FS != null)
                    FS.Close();
			}
		}
	}

	#endregion Constructor and Destructor	
	
	#region Interface methods

	/// <summary>
	/// Queries the OS on every read and returns a new array sorted with the default string
	/// comparer. For example, "COM10" sorts before "COM3".
	/// </summary>
	public string[] Interfaces
	{
		get
		{
			string [] interfaces = System.IO.Ports.SerialPort.GetPortNames();
			Array.Sort<string>(interfaces);
			return interfaces;
		}
	}

	/// <summary>
	/// Returns 0 and a handle from the shared static counter on success. Any exception during Open,
	/// including an out-of-range index, yields the fixed error code and handle -1. In that case no
	/// handle is registered.
	/// </summary>
	public int OpenInterface(int index, int baudRate, out int interfaceHandle)
	{
		int rc = 0;		
		// Every call rebuilds all links that are not open at the given baud rate with default
		// timeout and retries, but opens only the one at index. Closed links created by an
		// earlier call are disposed and replaced; open links are kept.
		for (int i = 0; i < comLinks.Length; i++)
		{
			// The cast assumes every slot holds an N2SerialLink, which holds because only that
			// type is stored below.
			if (comLinks[i] != null && ((N2SerialLink)comLinks[i]).IsOpen)
				continue;
			if (comLinks[i] != null)
				((IDisposable)comLinks[i]).Dispose();
			comLinks[i] = new N2SerialLink(portNames[i], baudRate);
			comLinks[i].ReadTimeout = MIN_MESSAGE_TIMEOUT;
			comLinks[i].nRetries = DEFAULT_RETRIES_VALUE;
		}
		try 
		{
			comLinks[index].Open();
			// The handle is created and registered only after Open succeeds, so a failed open
			// leaves handle2II unchanged.
			interfaceHandle = createHandle();
			addHandle(interfaceHandle, index);
		}
		catch
 		{
			rc = -1073741823;		//unable to open port
			interfaceHandle = -1;
		}
		return rc;
	}

	/// <summary>
	/// Used to find the Physical Port open.
	/// </summary>
	public N2PhysicalMedium PhysicalMedium
	{
		// Scans all slots in array order and keeps the medium of the last open link. It returns 0
		// when no link is open; casting a null slot yields null, which the check skips.
		get
		{
			N2PhysicalMedium ret = 0;
			foreach (IN2DataLink link in comLinks)
			{
                N2SerialLink p = (N2SerialLink)link;
				if (p != null && p.IsOpen)
				{
					ret = p.PhysicalMedium;
				}
			}
			return ret;
		}
	}

	/// <summary>
	/// The driver-wide flag is set before the handle is checked. An unknown handle therefore throws
	/// after the flag has already changed.
	/// </summary>
	public void BeginFirmwareMode(int interfaceHandle)
	{
		_firmwareModeOn = true;
		int interfaceIndex = handle2LinkIndex(interfaceHandle);
		IN2DataLink n2link = comLinks[interfaceIndex];
		n2link.FirmwareModeOn = _firmwareModeOn;
	}

	public void EndFirmwareMode(int interfaceHandle)
	{
		_firmwareModeOn = false;
		int interfaceIndex = handle2LinkIndex(interfaceHandle);
		IN2DataLink n2link = comLinks[interfaceIndex];
		n2link.FirmwareModeOn = _firmwareModeOn;
	}


	public int RuntimeBaudRate(int interfaceHandle)
	{
		int interfaceIndex = handle2LinkIndex(interfaceHandle);
		return comLinks[interfaceIndex].BaudRate;
	}

	/// <summary>
	/// Does nothing when the rate is unchanged. Otherwise it closes, sets the new rate, and
	/// reopens. Only IOException is turned into false; an invalid handle still throws.
	/// </summary>
	public bool ChangeRuntimeBaudRate(int interfaceHandle, int newBaudRate)
	{
		bool OK = true;

		try
		{
			int interfaceIndex = handle2LinkIndex(interfaceHandle);

			if(newBaudRate != comLinks[interfaceIndex].BaudRate)
			{
				comLinks[interfaceIndex].Close();

				comLinks[interfaceIndex].BaudRate = newBaudRate;

				comLinks[interfaceIndex].Open();
			}
		}
		catch(System.IO.IOException)
		{
			OK = false;
		}

		return OK;
	}


	/// <summary>
	/// The link is closed but stays in its slot. The next OpenInterface sees it closed, disposes
	/// it, and builds a new one. The handle is removed, so later use of it throws.
	/// </summary>
	public int CloseInterface(int interfaceHandle)
	{
		int interfaceIndex = handle2LinkIndex(interfaceHandle);
		comLinks[interfaceIndex].Close();
		removeHandle(interfaceHandle);
		return 0;
	}

	public int Connect(int interfaceHandle, string connectionString)
	{
		int interfaceIndex = handle2LinkIndex(interfaceHandle);
		return comLinks[interfaceIndex].Connect(connectionString);
	}


	public int Disconnect(int interfaceHandle)
	{
		int interfaceIndex = handle2LinkIndex(interfaceHandle);
		return comLinks[interfaceIndex].Disconnect();				
	}

	public int GetInterfaceAddress(int interfaceHandle, out string n2Address)
	{
		int interfaceIndex = handle2LinkIndex(interfaceHandle);
		n2Address = comLinks[interfaceIndex].RemoteLinkAddress;
		return 0;
	}

	/// <summary>
	/// Uses its argument directly as an index into comLinks, without a handle lookup.
	/// </summary>
	public int GetInterfaceOptions(int interfaceIndex, out NetworkInterfaceOption options)
	{		
		options = 0;
		if (comLinks[interfaceIndex].IsConnected)
		{
			options = options | NetworkInterfaceOption.IS_CONNECTED;
		}
		return 0;
	}

	/// <summary>
	/// Sets the link timeout to TimeOut first, leaving retries unchanged via the int.MaxValue
	/// marker. It then raises the timeout to at least 20 ms, so TimeOut 5 becomes 20. The request
	/// is sent once, with no loop here. In file mode it returns 0 with model still 0.
	/// </summary>
	public int IdentifyDevice(int interfaceHandle, byte n2Address, out int model, int TimeOut)
	{
		SetNetworkParameters(interfaceHandle, TimeOut, int.MaxValue);
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_IDSELF_RX_TIMEOUT );	// minimum time to wait for a reply.

		byte [] reply;

		byte [] aMessage = N2Utils.MakeIdentifyDeviceRequest(n2Address);
		model = 0; // invalid model

		int rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);	
		if (rc != 0)
		{
			return rc;
		}
		if (this._writeOnFile)
		{
			return 0;
		}
		return (N2Utils.ParseIdentifyDeviceReply(reply, out model));
	}

	/// <summary>
	/// Sends once with no timeout floor and no retry loop. Any send failure is returned as is, with
	/// bHasPoint false.
	/// </summary>
	public int HasPoint(int interfaceHandle, byte n2Address, byte n2Region, byte n2Point, out bool bHasPoint)
	{
		bHasPoint = false;	// safe default

		byte [] aMessage = N2Utils.MakeHasPointRequest(n2Address, n2Region, n2Point);
		byte [] reply;

		int rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);	
		if (rc != 0)
		{
			return rc;
		}
		return N2Utils.ParseHasPointReply(reply, out bHasPoint);	
	}

	/// <summary>
	/// Uses the fixed DEFAULT_RETRIES_VALUE rather than the link's nRetries.
	/// </summary>
	public int StatusUpdateRequest(int interfaceHandle, byte n2Address, out byte [] statusBytes)
	{
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );

		statusBytes = null;		// safe initialization.

		byte [] reply;
		byte [] aMessage = N2Utils.MakeStatusUpdateRequest(n2Address);

		// With the loop test --retryCount != 0, a start value of 3 gives exactly 3 sends. A 250 ms
		// pause follows each failed send, including the last one.
		int retryCount = DEFAULT_RETRIES_VALUE;
		int rc = -1;
		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply); // answer might be a response to a previous request!!
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount != 0);


		if (rc != 0)
		{
			return rc;
		}

		return N2Utils.ParseStatusUpdateReply(reply, out statusBytes);	
	}

	public int UploadRecord(int interfaceHandle, byte n2Address, int recordID, out byte [] record, out bool bLastRecord)
	{
		// Uses the same record ID for the first attempt and for the retries.
		return UploadRecord(interfaceHandle, n2Address, recordID, recordID, out record, out bLastRecord);
	}

	/// <summary>
	/// The first send asks for recordID. Only after it fails are retries sent for RetryrecordID,
	/// each repeating the same message.
	/// </summary>
	public int UploadRecord(int interfaceHandle, byte n2Address, int recordID, int RetryrecordID, out byte [] record, out bool bLastRecord)
	{
		bLastRecord = false;	// safe default
		record = null;	// safe default

		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );

		byte [] reply;
		// The do-while below runs nRetries+1 times. With nRetries 3 that is 4 retries, so 5 sends
		// at most counting the first.
		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;
		byte [] aMessage = N2Utils.MakeUploadRecordRequest(n2Address, recordID);
		rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
		if(rc != 0)
		{
			Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			aMessage = N2Utils.MakeUploadRecordRequest(n2Address, RetryrecordID);
			do
			{
				rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
				if(rc != 0)
				{
					Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
				}
			
				if(rc == 0)
				{
					break;
				}
			} while(--retryCount >= 0);
		}

		if (rc != 0)
		{
			return rc;
		}
		// In file mode there is no real reply to parse, so the record stays null and is reported
		// as the last one.
		if (this._writeOnFile)
		{
			bLastRecord = true;
			return 0;
		}
		return N2Utils.ParseUploadRecordReply(reply, out record, out bLastRecord);
	}

	/// <summary>
	/// Builds the standard download-record message, then shares the send, retry and parse path with
	/// the other download variants.
	/// </summary>
	public int DownloadRecord(int interfaceHandle, byte n2Address, int recordID, byte [] record, int offset, int nBytes, bool bLast)
	{		
		byte [] aMessage = N2Utils.MakeDownloadRecordRequest(n2Address, recordID, record, offset, nBytes, bLast);
		return _downloadRecord(interfaceHandle, n2Address, aMessage, offset, nBytes, bLast);
	}

	/// <summary>
	/// Same as the overload above, but the caller supplies the command byte to the extended
	/// builder.
	/// </summary>
	public int DownloadRecord(int interfaceHandle, byte n2Address, byte N2CMD, int recordID, byte [] record, int offset, int nBytes, bool bLast)
	{		
		byte [] aMessage = N2Utils.MakeDownloadRecordRequestEx(n2Address, N2CMD, recordID, record, offset, nBytes, bLast);

		return _downloadRecord(interfaceHandle, n2Address, aMessage, offset, nBytes, bLast);
	}

	public int DownloadRequest(int interfaceHandle, byte n2Address, out bool bReady)
	{
		// Subcommand 0 selects the begin-download reply parser below.
		return DownloadRequest(interfaceHandle,  n2Address, 0, out bReady);
	}

	/// <summary>
	/// Makes at most nRetries+1 attempts. It returns as soon as the parsed reply reports ready;
	/// otherwise it pauses 250 ms and tries again, and returns the last rc once attempts run out.
	/// </summary>
	public int DownloadRequest(int interfaceHandle, byte n2Address, byte subCommand, out bool bReady)
	{
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );

		byte [] reply;
		byte [] aMessage = N2Utils.MakeBeginDownloadRequest(n2Address, subCommand);
		bReady = false;	// safe default.
		bReady = true;
		int rc = Int32.MinValue;

		int retryCount = GetNumberOfRetries(interfaceHandle);
		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if(rc == 0)
			{
				// Subcommand 1 expects an ACK/NAK-style reply, so ready simply means the parse
				// returned 0.
				if (subCommand == 1)
				{
					rc = N2Utils.ParseDownloadRecordReply(reply); // set rc = 0 if no NAK, rc = N3CMD_NAK if NAK
					bReady = (rc == 0);
				}
				else
				{
					rc = N2Utils.ParseBeginDownloadReply(reply, out bReady); // set rc = 0 if no NAK, rc = N3CMD_NAK if NAK
				}

				if(bReady)
				{
					return rc;
				}
			}

			if( (rc != 0) || (!bReady) )
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
		} while(--retryCount >= 0);

		return rc;
	}

	/// <summary>
	/// Like DownloadRequest with subcommand 1, but the reply is always parsed as a begin-download
	/// reply. In file mode, a successful send counts as ready.
	/// </summary>
	public int DownloadFWRequest(int interfaceHandle, byte n2Address, out bool bReady)
	{
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );

		byte [] reply;
		const byte n2BeginDownloadFileType = 1;
		byte [] aMessage = N2Utils.MakeBeginDownloadRequest(n2Address, n2BeginDownloadFileType);
		bReady = false;	// safe default.
		bReady = true;
		int rc = Int32.MinValue;

		int retryCount = GetNumberOfRetries(interfaceHandle);
		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if(rc == 0)
			{
				if (this._writeOnFile)
				{
					rc = 0;
					bReady = true;
				}
				else
				{
					rc = N2Utils.ParseBeginDownloadReply(reply, out bReady);
				}
				if(bReady)
				{
					return rc;
				}
			}

			if( (rc != 0) || (!bReady) )
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
		} while(--retryCount >= 0);

		return rc;
	}
	
	/// <summary>
	/// Builds a message with a three-byte record ID and the caller's lengthType, then uses the
	/// shared download path.
	/// </summary>
	public int DownloadCustomRecord(int interfaceHandle, byte n2Address, byte [] recordID, byte [] record, int offset, int nBytes, bool bLast, int lengthType)
	{		
		byte [] aMessage = N2Utils.MakeDownloadCustomRecordRequest_3ByteRecordID(n2Address, 148, recordID, record, offset, nBytes, bLast, lengthType);
		return _downloadRecord(interfaceHandle, n2Address, aMessage, offset, nBytes, bLast);
	}

	/// <summary>
	/// Resends the same prebuilt buffer until a send returns 0, for at most nRetries+1 sends. Only
	/// the final successful reply is parsed. A NAK from the parser is returned without being
	/// retried.
	/// </summary>
	private int _downloadRecord(int interfaceHandle, byte n2Address, byte [] requestBuffer, int offset, int nBytes, bool bLast)
	{
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );
		
		byte [] reply;
		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;

		do
		{
			rc = sendAndWaitReply(interfaceHandle, requestBuffer, out reply);
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount >= 0);

		if (rc == 0)
		{
			rc = N2Utils.ParseDownloadRecordReply(reply); // set rc = 0 if no NAK
		}

		return rc;
	}

	/// <summary>
	/// Sends the caller's bytes unchanged, without timeout floor, retries or parsing.
	/// </summary>
	public int RawCmd(int interfaceHandle, byte [] request, out byte [] reply)
	{
		return sendAndWaitReply(interfaceHandle, request, out reply);
	}

	/// <summary>
	/// Each char is cast to byte, keeping only the low 8 bits: 'A' (0x41) stays 0x41, and U+20AC
	/// becomes 0xAC. Reply bytes are widened back to chars 0 to 255, and a null reply gives a null
	/// string.
	/// </summary>
	public int RawCmd(int interfaceHandle, String request, out String reply)
	{
		char[] txRequest = request.ToCharArray();
		byte[] request_b = new byte[txRequest.Length];

		for (int i = 0; i < request_b.Length; i++)
			request_b[i] = (byte) txRequest[i];

		byte[] reply_b;

		int ret = RawCmd(interfaceHandle, request_b, out reply_b);

		if (reply_b != null)
		{
			char[] txReply = new char[reply_b.Length];
			for (int i=0; i < txReply.Length; i++)
				txReply[i] = (char) reply_b[i];
			reply = new String(txReply);
		}
		else
			reply = null;

		return ret;
	}

	/// <summary>
	/// Same retry pattern as _downloadRecord, followed by parsing the end-download reply.
	/// </summary>
	public int DownloadComplete(int interfaceHandle, byte n2Address)
	{
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );

		byte [] reply;

		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;

		byte [] aMessage = N2Utils.MakeEndDownloadRequest(n2Address);

		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount >= 0);

		if (rc != 0)
		{
			return rc;
		}

		return N2Utils.ParseEndDownloadReply(reply);
	}

	/// <summary>
	/// Sends a time-synchronisation request with the standard retry loop and returns the parsed
	/// reply code.
	/// </summary>
	public int SendTimeSynch(int interfaceHandle, byte n2Address)
	{		
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );
		
		byte [] reply;

		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;

		byte [] aMessage = N2Utils.MakeTimeSynchRequest(n2Address);

		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount >= 0);

		if (rc != 0)
		{
			return rc;
		}

		return N2Utils.ParseTimeSynchReply(reply);
	}

	/// <summary>
	/// rawValue goes into the request builder unchanged. Retries repeat the same message, and only
	/// a send failure triggers a retry.
	/// </summary>
	public int WritePointAttribute(int interfaceHandle, byte n2Address, byte regionIndex, byte pointIndex, byte attributeIndex, byte[] rawValue)
	{
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );

		byte [] reply;

		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;

		byte [] aMessage = N2Utils.MakeWritePointRequest(n2Address, regionIndex, pointIndex, attributeIndex, rawValue);

		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount >= 0);

		if (rc != 0)
		{
			return rc;
		}

		return N2Utils.ParseWritePointReply(reply);
	}

	/// <summary>
	/// Requests attribute 2, which the inline comment marks as value plus status. Parsing happens
	/// inside the loop, so a parse error also causes a retry.
	/// </summary>
	public int ReadPointValueAndStatus(int interfaceHandle, byte n2Address, byte regionIndex, byte pointIndex, out byte status, out byte[] rawValue)
	{
		byte [] reply;
		byte [] returnBytes = null;

		rawValue = null;
		status = 0;

		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );

		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;

		byte [] aMessage = N2Utils.MakeReadPointRequest(n2Address, regionIndex, pointIndex, 2);	//value and status

		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if (rc == 0)
			{
				rc = N2Utils.ParseReadPointReply(reply, out returnBytes);
			}
			
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount >= 0);

		if (rc == 0)
		{
            // For regions 2 and 4, the value is bit 6 (mask 64) of the status byte. Status 0x41
            // gives value 1; status 0x01 gives 0.
            if(regionIndex == 2 || regionIndex == 4)
            {// handle encoder pseudopoints
                status = returnBytes[0];
                int  value = ((returnBytes[0] & 64) > 0) ? 1 : 0;
                rawValue = new byte[]{(byte)value};
            }
            else
            {
                status = returnBytes[0];
                // For other regions, the first byte is the status and the rest is the value. A
                // reply of [s, a, b] gives rawValue [a, b]. An empty reply would make the length
                // -1 and throw.
                rawValue = new byte[returnBytes.Length-1];
                Array.Copy(returnBytes, 1, rawValue, 0, rawValue.Length);
            }
		}

		return rc;
	}

	/// <summary>
	/// Sends and parses with retries as ReadPointValueAndStatus does. It then trims the returned
	/// bytes according to region and attribute.
	/// </summary>
	public int ReadPointAttribute(int interfaceHandle, byte n2Address, byte regionIndex, byte pointIndex, byte attributeIndex, out byte[] rawValue)
	{
		byte [] reply;
		byte [] returnBytes = null;

		rawValue = null;

		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );

		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;

		byte [] aMessage = N2Utils.MakeReadPointRequest(n2Address, regionIndex, pointIndex, attributeIndex);

		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if (rc == 0)
			{
				rc = N2Utils.ParseReadPointReply(reply, out returnBytes);
			}
			
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount >= 0);

		if (rc == 0)
		{
			// handle background point special cases
			if(regionIndex == 1 || regionIndex == 3)
			{
				// don't return status
				if(attributeIndex == 2)
				{
					rawValue = new byte[1];
					rawValue[0] = returnBytes[0];
				}
				else if(attributeIndex == 3)
				{
					rawValue = new byte[returnBytes.Length - 1];
					System.Array.Copy(returnBytes, 1, rawValue, 0, rawValue.Length);
				}
				else
				{
					rawValue = returnBytes;
				}
			}
			else if(regionIndex == 2 || regionIndex == 4)
			{
				// Regions 2 and 4: for attributes 2 and 3, the leading status byte is removed. For
				// [s, v1, v2] the result is [v1, v2].
				if(attributeIndex == 2 || attributeIndex == 3)
				{
					// don't return status
					rawValue = new byte[returnBytes.Length - 1];
					System.Array.Copy(returnBytes, 1, rawValue, 0, rawValue.Length);
				}
			}
			else if(regionIndex >= 5) // binary and pulse
			{
				if(attributeIndex == 1)
				{
					rawValue = new byte[1];
					rawValue[0] = returnBytes[0];
				}
				else if(attributeIndex == 2)
				{
					// don't return status
					rawValue = new byte[returnBytes.Length - 1];
					System.Array.Copy(returnBytes, 1, rawValue, 0, rawValue.Length);
				}
				else
				{
					rawValue = returnBytes;
				}
			}
			else
			{
				// Region 0 returns the parsed bytes untouched.
				rawValue = returnBytes;
			}
		}

		return rc;
	}
	
	/// <summary>
	/// int.MaxValue means "leave unchanged". For example, (h, 500, int.MaxValue) changes only the
	/// timeout. It always returns 0, but an unknown handle throws.
	/// </summary>
	public int SetNetworkParameters(int interfaceHandle, int TimeOut, int nRetries)
	{
		int portIndex = handle2LinkIndex(interfaceHandle);
		if(TimeOut != int.MaxValue)
		{
			comLinks[portIndex].ReadTimeout = TimeOut;
		}
		if(nRetries != int.MaxValue)
		{
			comLinks[portIndex].nRetries = nRetries;			
		}
		return 0;
	}

	public void GetNetworkParameters(int interfaceHandle, out int Timeout, out int nRetries)
	{
		int portIndex = handle2LinkIndex(interfaceHandle);
		Timeout=comLinks[portIndex].ReadTimeout;
		nRetries = comLinks[portIndex].nRetries;
	}

	/// <summary>
	/// Sends an override request with the standard retry loop and returns the parsed override reply
	/// code.
	/// </summary>
	public int Override(int interfaceHandle, byte n2Address, byte regionIndex, byte pointIndex, byte[] rawValue)
	{		
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );
		
		byte [] reply;

		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;

		byte [] aMessage = N2Utils.MakeOverrideRequest(n2Address, regionIndex, pointIndex, rawValue);

		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount >= 0);

		if (rc != 0)
		{
			return rc;
		}

		return N2Utils.ParseOverrideReply(reply);
	}

	/// <summary>
	/// Same loop as Override, with the release message and its own parser.
	/// </summary>
	public int OverrideRelease(int interfaceHandle, byte n2Address, byte regionIndex, byte pointIndex)
	{
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );

		byte [] reply;

		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;

		byte [] aMessage = N2Utils.MakeOverrideReleaseRequest(n2Address, regionIndex, pointIndex);

		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount >= 0);

		if (rc != 0)
		{
			return rc;
		}

		return N2Utils.ParseOverrideReleaseReply(reply);
	}

	/// <summary>
	/// A send failure returns at once without retrying; only a not-ready reply is retried. If the
	/// device never becomes ready, the loop ends and 0 is returned.
	/// </summary>
	public int UploadRequest(int interfaceHandle, byte n2Address, out bool bReady)
	{
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );
		
		byte [] reply;

		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;
        byte n2UploadType = 0;
		byte [] aMessage = N2Utils.MakeUploadRequestRequest(n2Address, n2UploadType);
		bReady = false;	// safe default.
		bReady = true;

		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if (rc != 0)
			{
				return rc;
			}

			if (this._writeOnFile)
			{
				bReady = true;
			}
			else
			{
				rc = N2Utils.ParseUploadRequestReply(reply, out bReady);
			}
			
			if(bReady)
			{
				return rc;
			}
			
			if( (rc != 0) || (!bReady) )
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
		} while(--retryCount >= 0);

		return 0;
	}

	/// <summary>
	/// Sends the upload-complete request with the standard retry loop and returns the parsed reply
	/// code.
	/// </summary>
	public int UploadComplete(int interfaceHandle, byte n2Address)
	{
		CheckNetworkTimeoutConsistency(interfaceHandle, MIN_MESSAGE_TIMEOUT );
		
		byte [] reply;

		int retryCount = GetNumberOfRetries(interfaceHandle);
		int rc;

		byte [] aMessage = N2Utils.MakeUploadCompleteRequest(n2Address);

		do
		{
			rc = sendAndWaitReply(interfaceHandle, aMessage, out reply);
			if(rc != 0)
			{
				Thread.Sleep(TIME_TO_WAIT_BEFORE_RETRY);
			}
			
			if(rc == 0)
			{
				break;
			}
		} while(--retryCount >= 0);

		if (rc != 0)
		{
			return rc;
		}

		return N2Utils.ParseUploadCompleteReply(reply);
	}
	#endregion

	#region Private helpers
	/// <summary>
	/// An unknown or closed handle gives null from the Hashtable, which is turned into a general
	/// Exception. Otherwise the stored boxed index is unboxed.
	/// </summary>
	private int handle2LinkIndex(int handle)
	{
		object o;
		int ret;
		lock(this)
		{
			o = handle2II[handle];	// use the cached interface
			if(o == null)
			{
				throw new Exception("Invalid handle!");
			}
			ret = (int) o;
		}
		return ret;
	}

	/// <summary>
	/// Matches a link by Equals against each slot in order. If no slot matches, it throws
	/// ApplicationException.
	/// </summary>
	private int link2LinkIndex(IN2DataLink link)
	{
		for (int i = 0; i < comLinks.Length; i++)
		{
			if (link.Equals(comLinks[i]))
			{
				return i;
			}
		}
		throw new ApplicationException("Invalid ILink received");
	}

	/// <summary>
	/// Hashtable.Add throws if the key already exists. Handles from createHandle are distinct as
	/// long as the counter does not wrap.
	/// </summary>
	private void addHandle(int handle, int interfaceIndex)
	{
		lock(this)
		{
			handle2II.Add(handle, interfaceIndex);
		}
	}

	private void removeHandle(int interfaceHandle)
	{
		lock(this)
		{
			handle2II.Remove(interfaceHandle);
		}
	}

	/// <summary>
	/// Only raises the timeout, never lowers it. A timeout of 100 with limit 300 becomes 300; a
	/// timeout of 500 stays. The raise is stored on the link, so it lasts for later calls.
	/// </summary>
	private void CheckNetworkTimeoutConsistency(int interfaceHandle, int LowLimit)
	{
		int portIndex = this.handle2LinkIndex(interfaceHandle);
		IN2DataLink link = comLinks[portIndex];
		if(link.ReadTimeout < LowLimit)
		{
			SetNetworkParameters(interfaceHandle, LowLimit, int.MaxValue);
		}
	}

	/// <summary>
	/// Reads the link's current nRetries. The retry loops then make nRetries+1 attempts.
	/// </summary>
	private int GetNumberOfRetries(int interfaceHandle)
	{
		int portIndex = this.handle2LinkIndex(interfaceHandle);
		IN2DataLink link = comLinks[portIndex];	
		return link.nRetries;
	}

	int sendAndWaitReply(int interfaceHandle, byte [] request, out byte [] reply)
	{
		// In file mode the handle is not resolved here. Callers that first check the timeout still
		// need a registered handle.
		if (this._writeOnFile)
		{
			//file the file
			var sbStringHead = new StringBuilder(string.Empty);
			var sbString = new StringBuilder(string.Empty);
            sbString.Append(Encoding.Default.GetString(request));
            // The "hh" format is a 12-hour clock with no AM/PM marker.
            sbStringHead.Append(DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss")  + ": ");
            for (int i = 0; i <= request.GetUpperBound(0); i++)
            {
				// Each byte becomes two uppercase hex digits and a space: 0x0A gives "a", then
				// "0a", then "0A". Bytes {0x3E, 0x41} give "3E 41 ".
				sbStringHead.Append(request[i].ToString("x").PadLeft(2,'0').ToUpper() + ' ');
            }
			sbStringHead.Append(" =  " + sbString.ToString());
			sbStringHead.Append("\r\n");
			// The file is opened in append mode on each call, created if missing, and closed
			// straight after the write.
			StreamWriter writer = new StreamWriter(this._destFile, true);
			writer.Write(sbStringHead.ToString());
			writer.Flush();
			writer.Close();
			writer.Dispose();
			// A fixed two-byte reply, 'A' then carriage return, is returned with code 0 in place
			// of a device answer.
			reply = new Byte[2] { (byte)'A', (byte)'\r'};
			return 0;
		}
		else
		{
			int interfaceIndex = this.handle2LinkIndex(interfaceHandle);
			IN2DataLink link = comLinks[interfaceIndex];
			return link.N2RawCmd(request, out reply);
		}
	}
	#endregion

	#region private static member and functions
	/// <summary>
	/// Shared by every driver instance in the process and starting at 0, so the first handle issued
	/// is 0.
	/// </summary>
	private static int nextHandle;

	/// <summary>
	/// On a static method, Synchronized locks on the type, so concurrent callers from any instance
	/// get distinct values.
	/// </summary>
	[MethodImpl(MethodImplOptions.Synchronized)]
	private static int createHandle()
	{
		return nextHandle++;
	}
	#endregion
}
} // namespace JALBERIO.FXCommProN2.Server.LocalSCI
