/*
 * Wraps one network device, identified by a lower-cased neuron ID, for firmware download, file
 * transfer, memory access and node management. Calls that need the device bind to it lazily: first
 * among the project's devices, then among the discovered ones, and finally by adding it to the
 * discovered list. The underlying device, file-transfer and direct-messaging objects are cached
 * and dropped by invalidateCachedData. Long operations start through the asynch methods, which
 * mark a lock-guarded shared record as in progress, and they finish when an end handler completes
 * that record and notifies listeners. The blocking variants run those asynch methods inside locker
 * objects with a time limit.
 */
using System;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using Wrap = WelviLia;
using JALBERIO.Common;

using JALBERIO.FXCommProN2.Server.Interfaces;
namespace JALBERIO.Network.LON.LoomWrapper
{
	/******************************************** LoomNetworkDevice *********************************/
	/// <summary>
	/// This class is made up for the single device use case (downloading firmware for a single device)
	/// </summary>
	public partial class LoomNetworkDevice : LoomClient,ILonNetworkDevice,ILongOperation
	{
		/// <summary>
		/// Set once directMessaging has been pointed at neuronID; invalidateCachedData clears it,
		/// so the next access binds again.
		/// </summary>
		bool _bDirectMessaginIsBoundToDevice=false;
		/// <summary>
		/// Long-operation state kept in its own object so that clones made by clone() share it.
		/// Every change to it happens under lock on this instance.
		/// </summary>
		private class SharedDeviceInfo
		{
			public string          neuronID;
			/// <summary>
			/// True between _longOperationRequest and the failure or completion call; while it is
			/// set, a second request throws.
			/// </summary>
			public bool            bLongOpeationInProgress=false;
			public LongOperationResult
											longOperationResult=LongOperationResult.NOT_STARTED;
			/// <summary>
			/// Data handed over by a completed operation, such as the buffer from a random read; it
			/// is reset to null on each new request and on failure.
			/// </summary>
			public object          asynchOperationDataReturned=null;

		}
		/// <summary>
		/// Byte wrapper for direct-message codes with implicit conversions both ways, so the
		/// constants can be passed where an int code is expected and compared with reply codes.
		/// </summary>
		private struct MessageCode
		{
			public static implicit operator byte(MessageCode code)
			{
				return code.msgCode;
			}
			public static implicit operator MessageCode(byte code)
			{
				return new MessageCode(code);
			}
			public MessageCode(byte code)
			{
				msgCode=code;
			}
			/*	MSG_CODE				   consts*/
			public const  byte   READ_MEMORY_REQUEST =109		;
			public const  byte   READ_MEMORY_REPLY   =45			;
			public const  byte   WRITE_MEMORY_REQUEST=110		;
			public const  byte   WRITE_MEMORY_REPLY  =46		;
			public const  byte   SET_NODE_MODE_REQUEST=108		;
			public const  byte   SET_NODE_MODE_REPLY  =44		;
			public const  byte   QUERY_STATUS_REQUEST=81		;
			public const  byte   QUERY_STATUS_REPLY  =49		;
			public const  byte   RECALCULATE_CHK_REQUEST=111	;
			public const  byte   RECALCULATE_CHK_REPLY  =47		;
			public const  byte   WINK_CHK_REQUEST=112			;
			public const  byte   WINK_CHK_REPLY  =48			;
			public const  byte   UPDATE_NET_VAR_CONFIG_REQUEST =107	;
			public const  byte   UPDATE_NET_VAR_CONFIG_REPLY  =43		;

			private byte msgCode;	
		}

		/// <summary>
		/// Write and read retry counts are attempts per memory chunk; the FTP count bounds the
		/// retry loops around file-transfer calls.
		/// </summary>
		private const int MAX_WRITE_RETRIES=3;
		private const int MAX_READ_RETRIES=3;
		private const int MAX_FTP_RETRIES=5;
		/// <summary>
		/// Time limit handed to the firmware-download locker, in milliseconds.
		/// </summary>
		private const int MAX_NXE_DOWNLOAD_TIME_MS=216000000;
		/// <summary>
		/// Upper bounds on the network-variable index accepted by updateNetVariableConfig: the
		/// first applies to every node, the second to nodes whose isHost is false.
		/// </summary>
		private const short MAX_NV_FOR_HOST_BASED_NODE=4096;
		private const short MAX_NV_FOR_HOSTED_NODE=62;
		private const ushort PROGRAM_ID_ABSOLUTE_ADDRESS=0xF00D;
		/// <summary>
		/// Memory is moved in chunks of this many bytes per message; the last chunk carries the
		/// remainder.
		/// </summary>
		private const byte BYTES_READ_EACH_TIME=11;
		private const byte BYTES_WRITTEN_EACH_TIME=11;

		private Wrap.BelraVexFTP _ftp;
		private LongOperationExecutionResult _resultListeners;
		private Wrap.BelraVexDevice _device;
		private bool _bExplored;
		private bool _bDiscovered;
		private long _nErrorMessages;
		private long _nTotalMessages;
		private bool _bFireEventsDuringBlockingOperation;
		private ISynchLongOperation _blockingOperationInProgress;
		private SharedDeviceInfo _sharedInfo;
		private bool _bAllEventsEnabled;
		private bool _bAbort;
		/// <summary>
		/// -1 means the file count is not cached; filesCount fills it and invalidateCachedData
		/// resets it.
		/// </summary>
		private int _filesCount=-1;
		
		/// <summary>
		/// When true, neuronID may be set again after it already has a value; the cached device
		/// objects are dropped first.
		/// </summary>
		public bool AllowJumpingOnDifferentDevice=false;
		protected override Wrap.BelraVexDirectMessaging directMessaging
		{
			get
			{
				
			
				// The base object is returned on every call, but SetAsNeuronId runs only once per
				// cache lifetime, which avoids rebinding on each message.
				Wrap.BelraVexDirectMessaging dm=base.directMessaging;
				if(_bDirectMessaginIsBoundToDevice==false)
				{
					dm.SetAsNeuronId(neuronID);
					_bDirectMessaginIsBoundToDevice=true;
				}
				return dm;
				
			}
		}


		/// <summary>
		/// retrun the name of the device if it is not discovered
		/// </summary>
		/// <param name="device"></param>
		/// <returns></returns>
		private static string getDeviceName(Wrap.BelraVexDevice device)
		{
			// Returns null for discovered devices and for the literal location compared below;
			// otherwise each pair of hex digits becomes one character, so a twelve-digit location
			// yields six characters.
			string str="";
			if(device.discovered==false&&device.locationHexa.Equals("000000000000")==false)
			{
				for(int i=0;i<device.locationHexa.Length;i+=2)
				{
					byte b=byte.Parse(device.locationHexa.Substring(i,2),System.Globalization.NumberStyles.AllowHexSpecifier);
					str+= System.Convert.ToString(System.Convert.ToChar(b));
				}
				return str;
			}
			else
				return null;
		}
		/// <summary>
		/// The wrapper collection is indexed from 1 to count inclusive. The first variable whose
		/// typeIndex matches is returned, or null when none does.
		/// </summary>
		private Wrap.BelraVexNetworkVariable getVariableByTypeIndex(Wrap.BelraVexNetworkVariables variables,int typeIndex)
		{
			Wrap.BelraVexNetworkVariable variable;
			for(int i=1;i<=variables.count;++i)
			{
				variable=variables[i];
				if(variable!=null&&variable.typeIndex==typeIndex)
					return variable;
			}
			return null;
		}
		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		private long 	_computeTimeout(int nBytes)
		{
			// Allows a fixed 10000 ms plus FTP_RECEIVE_TIMEOUT per byte; for example, 50 bytes
			// gives 10000 + 1000*50 = 60000 ms. The blocking methods cast the result to int.
			return 10000 + FTP_RECEIVE_TIMEOUT *nBytes;
		}
		/// <summary>
		/// positive number will be returned when success
		/// </summary>
		/// <returns></returns>
		private int findIndexFromFileID(int fileID)
		{ 
			// Scans files in index order and asks the device for each file's type, so the cost is
			// one file-info call per index until a match. It returns -1 when no file has this type
			// or when filesCount itself is -1.
			int count=filesCount;
			for(int i=0;i<count;++i)
			{
				int type,size;
				++_nTotalMessages;
				_getFileInfo(i,out type,out size);							
				if(type==fileID)
					return i;
			}
			return -1;

		}
		/// <summary>
		/// 
		/// </summary>
		/// <param name="index">file index</param>
		/// <param name="fileType">file type</param>
		/// <param name="fileSize">file size</param>
		private void _getFileInfo(int index,out int fileType,out int fileSize)
		{
			
			// A failure is retried while the decremented counter stays non-negative: five retries,
			// six attempts in all. The sixth failure rethrows.
			int retries=MAX_FTP_RETRIES;
			fileType=fileSize=0;
			string startAddrHexa=null;
			string nameHexa=null;
			bool retry=false;
			do
			{
				try
				{
					ftp.FileInfos(index,ref fileType,ref fileSize,ref startAddrHexa,ref nameHexa);
					retry=false;
				}
				catch(Exception exc)
				{
					retries--;
					if(retries>=0)
					{
						retry=true;
						// Dropping the cached objects nulls _ftp, so the ftp property fetches a
						// new file-transfer object on the retry.
						invalidateCachedData();//cleans _filesCount and setups _ftp=NULL
						_filesCount=-1;
						System.Diagnostics.Trace.WriteLine("Error on ftp object "+exc.Message);
						
					}
					else
						throw exc;
				}
			}while(retry);
		}

		#region blockers
		/// <summary>
		/// Each locker stores the call's arguments and, in asynchLongMethod, starts the matching
		/// asynch operation on the device. The base class waits for the outcome under the time
		/// limit set by the caller.
		/// </summary>
		private class FTPRandomReadBlocker:AsynchOperationLocker
		{
			int _fileID;
			int _offset;
			int _nBytes;
			LoomNetworkDevice _device;
			public FTPRandomReadBlocker(LoomNetworkDevice device,int fileID,int offset,int nBytes):base(device)
			{
				_fileID=fileID;
				_offset=offset;
				_device=device;
				_nBytes=nBytes;
			}
			protected override JALBERIO.Common.LongOperationResult asynchLongMethod()
			{
				return _device.asynchRandomFTPRead(_fileID,_offset,_nBytes);
			}
		}
		private class FTPRandomWriteBlocker:AsynchOperationLocker
		{
			int _fileID;
			int _offset;
			byte[] _buffer;
			LoomNetworkDevice _device;
			public FTPRandomWriteBlocker(LoomNetworkDevice device,
				int fileID,int offset,byte[] buffer):base(device)
			{
				_fileID=fileID;
				_offset=offset;_buffer=buffer;
				_device=device;
			}
			protected override JALBERIO.Common.LongOperationResult asynchLongMethod()
			{
				return _device.asynchRandomFTPWrite(_fileID,_offset,_buffer);
			}
		}
		private class FTPSequentialWriteBlocker:AsynchOperationLocker
		{
			int _fileID;
			byte[] _buffer;
			LoomNetworkDevice _device;
			public FTPSequentialWriteBlocker(LoomNetworkDevice device,
				int fileID,byte[] buffer):base(device)
			{
				_fileID=fileID;
				_buffer=buffer;
				_device=device;
			}
			protected override JALBERIO.Common.LongOperationResult asynchLongMethod()
			{
				return _device.asynchSequentialFTPWrite(_fileID,_buffer);
			}
		}
		private class NXEDowloadBlocker:AsynchOperationLocker
		{
			LoomNetworkDevice _device;
			string _nxeFilename;
			public NXEDowloadBlocker(LoomNetworkDevice device,string nxeFilename):base(device)
			{
				_nxeFilename=nxeFilename;
				_device=device;
			}
			protected override JALBERIO.Common.LongOperationResult asynchLongMethod()
			{
				return _device.asynchDownloadNXE(_nxeFilename);
			}
		}
		#endregion blockers
		/// <summary>
		/// Creates an instance of LoomNetworkDevice not yet bound to a neuronID
		/// </summary>
		public LoomNetworkDevice()
		{
			// Events are enabled at construction; Dispose(true) disables them again.
			_sharedInfo=new SharedDeviceInfo();
			_bFireEventsDuringBlockingOperation=true;
			_enableAlwaysOnEvents();
		}
		/// <summary>
		/// The ID is lower-cased because _isExplored and _isDiscovered compare it against
		/// lower-cased device IDs.
		/// </summary>
		public LoomNetworkDevice(string neuronID):this()
		{
			
			this._sharedInfo.neuronID=neuronID.ToLower();
		}

		public string neuronID
		{
			get{return _sharedInfo.neuronID;}
			set
			{
				// A first assignment is always allowed. A later one throws unless
				// AllowJumpingOnDifferentDevice is true, and in that case the cached objects of
				// the old device are released before the new ID is stored.
				if(_sharedInfo.neuronID!=null)
				{
					if(AllowJumpingOnDifferentDevice==false)
						throw new InvalidOperationException("The neuron ID property can set only one time and only if it has not been set in the constructor (when AllowJumpingOnDifferentDevice==false");
					invalidateCachedData();
				}
				_sharedInfo.neuronID=value==null?null:value.ToLower();	
			}
		}
		/// <summary>
		/// name of the device
		/// </summary>
		public string Name
		{
			// Both accessors throw ApplicationException through safeGetLoomDevice when the device
			// cannot be bound.
			get{return safeGetLoomDevice().Name;}
			set{safeGetLoomDevice().Name=value;}
		}

		/// <summary>
		/// 
		/// </summary>
		public string LogicalAddress
		{
			get
			{
				Wrap.BelraVexDevice dev=safeGetLoomDevice();
				// Formats as subnet.node, so subnet 1 and node 5 give "1.5".
				return string.Format("{0}.{1}",dev.subnetId.ToString(),dev.nodeId.ToString());
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public string PhysicalAddress
		{
			get{return neuronID;}
		}
		/// <summary>
		/// 
		/// </summary>
		public string ApplicationName
		{
			get
			{
				// Taken from the device as reported by the network; throws when the device cannot
				// be bound.
				return safeGetLoomDevice().programIdFromNetwork;
			}
		}
		
		#region operations
			
		public LongOperationResult asynchRandomFTPWrite(int fileID,int offset,byte[] buffer)
		{

			// Marks the shared operation as in progress before any device call, so a failure
			// before sending must reset it with _longOperationFailed.
			_longOperationRequest();
			int openResult=-1;
			int fileIndex=findIndexFromFileID(fileID);
			bool bSent=false;
			int retries=MAX_FTP_RETRIES;
			// The write is sent only when the file type maps to an index and the random open
			// succeeds. Each failed send drops the cached objects and retries up to five attempts
			// in all, and the fifth failure marks the operation failed and rethrows.
			if(fileIndex!=-1 && (openResult=randomFTPOpen(fileIndex,FileAccess.Write))==0)
			do
			{
				try
				{
					++_nTotalMessages;
					ftp.AsyncRandomWriteFromData(offset,buffer.Length,buffer);
					bSent=true;
				}
				catch(Exception exc)
				{
					invalidateCachedData();
					++_nErrorMessages;
					if(--retries==0)
					{
						_longOperationFailed();
						throw exc;
					}
				}
			}while(bSent==false);
			// A missing file or a failed open leaves openResult non-zero, so the operation is
			// marked failed without sending anything.
			if(openResult!=0)
				_longOperationFailed();

		
			// After a successful send this is still IN_PROGRESS; the final result arrives when
			// loomServer_EndAsynchronousWriteFile completes the shared record.
			return _sharedInfo.longOperationResult;
		}
		
		public LongOperationResult asynchSequentialFTPWrite(int fileID,byte[] buffer)
		{
			_longOperationRequest();
			
			int fileIndex=-1;fileIndex=findIndexFromFileID(fileID);
			bool bSent=false;
			// The buffer is boxed into an object because the wrapper takes the data by reference.
			object data=buffer;
			
			int retries=MAX_FTP_RETRIES;
			// Unlike the random variant, this needs no open call: the file index goes straight to
			// the sequential write. The retry rules are the same, five attempts.
			if(fileIndex!=-1)
				do
				{
					try
					{
						++_nTotalMessages;
						ftp.AsyncSequentialWriteFromData(fileIndex,ref data);
						bSent=true;
					}
					catch(Exception exc)
					{
						invalidateCachedData();
						++_nErrorMessages;
						if(--retries==0)
						{
							_longOperationFailed();
							throw exc;
						}
					}
				}while(bSent==false);
			else
				_longOperationFailed();

						
			
			// IN_PROGRESS after a successful send, FAILED when the file type was not found.
			return _sharedInfo.longOperationResult;
		}
		
		/// <summary>
		/// if success 0 is returned
		/// otherwise -1 is returned;
		/// </summary>
		/// <param name="fileIndex">Index (from 0 to FTPDevice..FilesCount) of the file</param>
		/// <param name="access">What kind of access to the file the user  needs</param>
		/// <returns></returns>
		public int randomFTPOpen(int fileIndex,FileAccess access)
		{
			
			int retcode=-1;
			// Any FileAccess value other than Read maps to read-and-write access on the device.
			Wrap.eBelraVexFileRandomAccess wAccess=Wrap.eBelraVexFileRandomAccess.kBelraVexFileRandomAccessReadOnly;
			
			switch(access)
			{
				case FileAccess.Read:
					wAccess=Wrap.eBelraVexFileRandomAccess.kBelraVexFileRandomAccessReadOnly;
					break;
				case FileAccess.Write:
					wAccess=Wrap.eBelraVexFileRandomAccess.kBelraVexFileRandomAccessReadAndWrite;
					break;
				case FileAccess.ReadWrite:
					wAccess=Wrap.eBelraVexFileRandomAccess.kBelraVexFileRandomAccessReadAndWrite;
					break;
			
			}
			try
			{
				++_nTotalMessages;
				// Errors are traced and counted rather than thrown, and the caller sees them as
				// -1.
				ftp.RandomOpen(fileIndex,wAccess);
				retcode=0;
			}
			catch(Exception exc)
			{
				++_nErrorMessages;
				System.Diagnostics.Trace.WriteLine("error opending file index "+fileIndex+" msg="+exc.Message);
			}
			return retcode;	
		}
		/// <summary>
		/// 
		/// </summary>
		/// <returns>0 on success; -1 otherwise</returns>
		public int randomFTPClose()
		{
			
			int retcode=-1;
			
			try
			{
				++_nTotalMessages;
				// The false argument is passed unchanged to the wrapper's RandomClose. The
				// blocking random read and write call this after their locker finishes.
				ftp.RandomClose(false);
			
				retcode=0;
			}
			catch(Exception exc)
			{
				++_nErrorMessages;
				System.Diagnostics.Trace.WriteLine("error closing file "+exc.Message);
			}
			
			return retcode;	
		}
		
		/// <summary>
		/// 
		/// </summary>
		/// <param name="fileIndex"></param>
		/// <param name="offset"></param>
		/// <param name="nBytes"></param>
		/// <returns></returns>
		public LongOperationResult asynchRandomFTPRead(int fileID,int offset,int nBytes)
		{
			
			// Same flow as asynchRandomFTPWrite with read access: find the index, open, then send
			// the read request with up to five attempts.
			_longOperationRequest();
			int openResult=-1;
			int fileIndex=findIndexFromFileID(fileID);
			bool bSent=false;
			int retries=MAX_FTP_RETRIES;
			if(fileIndex!=-1 && (openResult=randomFTPOpen(fileIndex,FileAccess.Read))==0)
				do
				{
				try
				{
					++_nTotalMessages;
					// The bytes read are not returned here; loomServer_EndAsynchronousReadFile
					// passes them as the completion data.
					ftp.AsyncRandomReadToData(offset,nBytes);
					bSent=true;
				}
				catch(Exception exc)
				{
					invalidateCachedData();
					++_nErrorMessages;
					if(--retries==0)
					{
						_longOperationFailed();
						throw exc;
					}
				}
			}while(bSent==false);
			if(openResult!=0)
				_longOperationFailed();
			
			return _sharedInfo.longOperationResult;
		}
		/// <summary>
		/// nxeFileNAme is the name of a valid file locally
		/// </summary>
		/// <param name="nxeFileName"></param>
		public LongOperationResult asynchDownloadNXE(string nxeFileName)
		{
			// The local value is returned rather than the shared result, so a successful start
			// reports IN_PROGRESS and either error branch reports FAILED.
			LongOperationResult ret=LongOperationResult.IN_PROGRESS;
			_longOperationRequest();
			try
			{
				// A fresh progress record is published at zero before anything else, so observers
				// start from an empty state.
				_progrDetails=createEmptyProgress();
				loomServer_Advancement(0,0,0,0,0,0);

				// A device that is not yet bound is added to the discovered devices, and
				// loomDevice then retries the binding.
				if(loomDevice==null)
					_bDiscovered=addToDiscovered(neuronID);
				Wrap.BelraVexDevice device=loomDevice;
				if(device!=null)
				{
					// The local file path is assigned to the device before the asynchronous
					// download starts; loomServer_EndAsyncDownload later maps the download result
					// to SUCCESS or FAILED.
					device.programFile=nxeFileName;
					++_nTotalMessages;
					device.AsyncDownloadProgram(false);
				}
				else
				{
					_progrDetails.actionDescr=STR_FIRMWARE_DEVICE_NOT_DISCOVERED;
					loomServer_Advancement(0,0,0,0,0,0);
					ret=LongOperationResult.FAILED;
					_longOperationFailed();
					
				}
			}
			catch(Exception exc)
			{
				System.Diagnostics.Trace.WriteLine("Download firmware problems "+exc.Message);
				++_nErrorMessages;
				_progrDetails.progress=0;					
				_progrDetails.actionDescr=STR_FIRMWARE_DOWNLOAD_ERROR;
				loomServer_Advancement(0,0,0,0,0,0);
				ret=LongOperationResult.FAILED;
				_longOperationFailed();
				

			}
			return ret;
		}

		#region  ---------------- Blocking operations ----------------

		/// <summary>
		/// 
		/// </summary>
		/// <param name="fileID"></param>
		/// <param name="offset"></param>
		/// <param name="buffer"></param>
		/// <returns></returns>
		public LongOperationResult blockingRandomFTPWrite(int fileID,int offset,byte[] buffer)
		{
                // The locker is stored in _blockingOperationInProgress before run so that abort()
                // on another call path can reach it. The random file is closed after the run
                // whatever the result.
                FTPRandomWriteBlocker locker = new FTPRandomWriteBlocker(this, fileID, offset, buffer);
                locker.MaxExecutionTime = (int)_computeTimeout(buffer.Length);
                _blockingOperationInProgress = locker;
                locker.FireDoEvents = this._bFireEventsDuringBlockingOperation;
                LongOperationResult ret = locker.run();
                randomFTPClose();
                _blockingOperationInProgress = null;
                return ret;
		}
		/// <summary>
		/// 
		/// </summary>
		/// <param name="fileID"></param>
		/// <param name="buffer"></param>
		/// <returns></returns>
		public LongOperationResult blockingSequentialFTPWrite(int fileID,byte[] buffer)
		{
                // A sequential write opens no random file, so no close follows the run.
                FTPSequentialWriteBlocker locker = new FTPSequentialWriteBlocker(this, fileID, buffer);
                locker.MaxExecutionTime = (int)_computeTimeout(buffer.Length);
                _blockingOperationInProgress = locker;
                locker.FireDoEvents = this._bFireEventsDuringBlockingOperation;
                LongOperationResult ret = locker.run();
                _blockingOperationInProgress = null;
                return ret;
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="fileID"></param>
		/// <param name="offset"></param>
		/// <param name="nBytes"></param>
		/// <param name="buffer"></param>
		/// <returns></returns>
		public LongOperationResult blockingRandomFTPRead(int fileID, int offset, int nBytes,out byte[] buffer)
		{
                FTPRandomReadBlocker locker = new FTPRandomReadBlocker(this, fileID, offset, nBytes);
                locker.MaxExecutionTime = (int)_computeTimeout(nBytes);
                _blockingOperationInProgress = locker;
                locker.FireDoEvents = this._bFireEventsDuringBlockingOperation;
                object retData;
                // The data returned by the run is cast to byte[] and is null when the run returned
                // no data.
                LongOperationResult ret = locker.run(out retData);
                randomFTPClose();
                buffer = (byte[])retData;
                _blockingOperationInProgress = null;
                return ret;
			
		}
		/// <summary>
		/// 
		/// </summary>
		/// <param name="nxeFilename"></param>
		/// <returns></returns>
		public LongOperationResult blockingDownloadNXE(string nxeFilename)
		{
                LongOperationResult ret;

                NXEDowloadBlocker locker = new NXEDowloadBlocker(this, nxeFilename);
                // Firmware download gets a fixed time limit instead of one scaled by size.
                locker.MaxExecutionTime = MAX_NXE_DOWNLOAD_TIME_MS;
                _blockingOperationInProgress = locker;
                locker.FireDoEvents = this._bFireEventsDuringBlockingOperation;
                ret = locker.run();
                _blockingOperationInProgress = null;
                return ret;
		}
		/// <summary>
		/// Copied into each locker's FireDoEvents before it runs; changing it does not affect a
		/// blocking call already in progress.
		/// </summary>
		public bool FireEventsDuringBlockingOperation
		{
			get{return _bFireEventsDuringBlockingOperation;}
			set{_bFireEventsDuringBlockingOperation=value;}
		}
		#endregion ---------------- End blocking operations ----------------
		
		
		/// <summary>
		/// Reads the shared record, so clones that share it report the same status.
		/// </summary>
		public LongOperationResult operationStatus{get{return _sharedInfo.longOperationResult;}}
		/// <summary>
		/// FTP_RECEIVE_TIMEOUT is the per-byte term used by _computeTimeout.
		/// </summary>
		private const int FTP_WAIT_TIMEOUT=1000;
		private const int FTP_RECEIVE_TIMEOUT=1000;
		/// <summary>
		/// Texts placed in the progress record's actionDescr by the download and profile-reload
		/// paths.
		/// </summary>
		private const string STR_DOWNLOADING_FIRMWARE="Downloading firmware...";
		private const string STR_FIRMWARE_DOWNLOAD_COMPLETED="Firmware Download completed";
		private const string STR_FIRMWARE_DOWNLOAD_ERROR="Firmware Download failed";
		private const string STR_FIRMWARE_DEVICE_NOT_DISCOVERED="Firmware download failed: not discoverable device";
		

		//PROVISIONAL FOR 4.7Spl
		private const string STR_EXPLORING_DEVICE_PROFILE="Exploring device profile...";
		private const string STR_EXPLORE_DEVICE_PROFILE_FAILED="Exploring profile failed.";
		private const string STR_EXPLORE_DEVICE_PROFILE_COMPLETED="Profile explored.";
		/// <summary>
		/// Put into a LonDeviceInfo field when reading that property throws or the device is not
		/// explored.
		/// </summary>
		private const string STR_NOT_AVAILABLE="Not available";
		private const string STR_NOT_AVAILABLE_FOR_A_DISCOVERED="Not available";
		//END PROVISIONAL FOR 4.7SPL


		public event LongOperationExecutionResult result
		{
			// Listeners are combined into one multicast delegate; _longOperationCompleted takes a
			// local copy before invoking it.
			add
			{
				_resultListeners=(LongOperationExecutionResult)Delegate.Combine(_resultListeners,value);
			}
			remove
			{
				_resultListeners=(LongOperationExecutionResult)Delegate.Remove(_resultListeners,value);
			}
		
		}
		public LongOperationAbortResult abort()
		{
			// The abort flag is always set. The result is FAILED when no blocking operation is
			// running; otherwise it is whatever the running locker's abort returns.
			LongOperationAbortResult ret=LongOperationAbortResult.FAILED;
			_bAbort=true;
			ISynchLongOperation blockerAsyncOp=_blockingOperationInProgress;
			if(blockerAsyncOp!=null)
				ret=blockerAsyncOp.abort();
			return ret;
		}
		#endregion
		/// <summary>
		/// 
		/// </summary>
		public LonDeviceInfo GetNodeInfo()
		{
			// Throws when the device cannot be bound; after that each field is read in its own
			// try, so a failing property falls back to STR_NOT_AVAILABLE without losing the
			// others.
			Wrap.BelraVexDevice dev=safeGetLoomDevice();


			LonDeviceInfo info=new LonDeviceInfo();
			try{info.ProgramID=dev.programIdFromNetwork;}
			catch(Exception exc){info.ProgramID=STR_NOT_AVAILABLE;}

			string name;
			// getDeviceName returns null for discovered devices, so Name can be null here.
			try{name=getDeviceName(dev);info.Name=name;}
			catch(Exception exc){info.Name=STR_NOT_AVAILABLE;}
			try{info.Manufacturer=dev.manufacturer;}
			catch(Exception exc){info.Manufacturer=STR_NOT_AVAILABLE;}
			try{info.Category=dev.category;}
			catch(Exception exc){info.Category=STR_NOT_AVAILABLE;}
			// Description and model type are only read from devices found in the project, that is,
			// explored devices.
			try{if(isExplored)info.Description=dev.description;else info.Description=STR_NOT_AVAILABLE;}
			catch(Exception exc){info.Description=STR_NOT_AVAILABLE;}
			try{info.DeviceClass=dev.deviceClass;}
			catch(Exception exc){info.DeviceClass=STR_NOT_AVAILABLE;}
			try{info.DeviceSubClass=dev.deviceSubClass;}
            catch (Exception exc) { info.DeviceSubClass = STR_NOT_AVAILABLE; }
            try { if (isExplored) info.ModelType = dev.modelType.ToString(); else info.ModelType = STR_NOT_AVAILABLE; }
            catch (Exception exc) { info.ModelType = STR_NOT_AVAILABLE; }
			try{info.DeviceModel=dev.deviceModel;}
            catch (Exception exc) { info.DeviceModel = STR_NOT_AVAILABLE; }
			return info;
		}
		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public bool ping()
		{
			// Reads six bytes from the fixed address and succeeds when they match the bytes of the
			// hex neuronID one by one. A failed read, which returns null, counts as not reachable.
			byte[] ret=readMemory(0xF000,6);
			if(ret!=null&&ret.Length==6)
			{
				byte[] nid=AsciiByteConverter.convertAsciiHex2Bytes(this.neuronID);
				for(int i=0;i<nid.Length;++i)
					if(nid[i]!=ret[i])
						return false;
				return true;
			}
			else
				return false;
			
		}
		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public bool removeDevice()
		{
			return removeDevice(neuronID);
		}
		/// <summary>
		/// Call the method to wink the neuron
		/// </summary>
		/// <returns></returns>
		public bool wink()
		{
			// Returns false without sending anything when the device cannot be bound.
			Wrap.BelraVexDevice dev=loomDevice;
			if(dev!=null)
			{
				dev.Wink();
				return true;
			}
			else
				return false;
		}
		/// <summary>
		/// programID: an string in the format XXYYYYYYZZZZZZZZ. XX: network; YYYYYY: block ID (factory number); ZZZZZZZZ: application ID
		/// </summary>
		/// <param name="programID"></param>
		/// <returns></returns>
		public int setProgramID(string programID)
		{
			// The hex string is converted to bytes and padded with zeros to eight; for example,
			// twelve hex digits give six bytes plus two zeros. Longer input is written unchanged.
			byte[] buffer=AsciiByteConverter.convertAsciiHex2Bytes(programID);
			if(buffer.Length<8)
			{
				byte[] aux=new byte[8];
				Array.Copy(buffer,aux,buffer.Length);
				buffer=aux;
			}

			// The literal address equals PROGRAM_ID_ABSOLUTE_ADDRESS. Success requires every byte,
			// padding included, to be written.
			int written=writeMemory(0xF00D,buffer);
			if(written==buffer.Length)
				return 0;
			return -1;
		}

		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public int checksumRecalculate()
		{
			int rCode=0, rLength=0;
			object rData=null;
			// A one-byte acknowledged request; success needs both no driver error and the matching
			// reply code.
			byte[] req=new byte[]{1};
			Wrap.eBelraVexDrvErr eRet=SendMessageAndWait(false,
				Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceAcked,
				MessageCode.RECALCULATE_CHK_REQUEST, req,ref rCode, ref rLength, ref rData);
			if(eRet!=Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone||rCode!=MessageCode.RECALCULATE_CHK_REPLY)
				return -1;
			return 0;
		}
		/// <summary>
		/// 
		/// </summary>
		public override void  invalidateCachedData()
		{
            // COM references are released explicitly, not left to the garbage collector, and the
            // fields are nulled so that loomDevice and ftp fetch new objects on next use.
            if (_device != null)
            {
                if (System.Runtime.InteropServices.Marshal.IsComObject(_device)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_device);
                _device = null;
            }
            if (_ftp != null)
            {
                if (System.Runtime.InteropServices.Marshal.IsComObject(_ftp)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_ftp);
                _ftp = null;
            }
			_filesCount=-1;			
			// Forces directMessaging to call SetAsNeuronId again after the cache is rebuilt.
			_bDirectMessaginIsBoundToDevice=false;
            base.invalidateCachedData();
		}

		/// <summary>
		/// rebuild profile
		/// </summary>
		/// <returns>true for success. otherwise false</returns>
		public bool reloadProfile()
		{
			// Progress is published before and after the exploration, and the final description
			// tells success from failure. The cache is dropped first so the exploration starts
			// from a fresh binding.
			_progrDetails=createEmptyProgress();
			_progrDetails.actionDescr=STR_EXPLORING_DEVICE_PROFILE;
			loomServer_Advancement(0,0,0,0,0,0);

			invalidateCachedData();

			bool ret=exploreDevice(neuronID);

			if(ret)
				_progrDetails.actionDescr=STR_EXPLORE_DEVICE_PROFILE_COMPLETED;
			else
				_progrDetails.actionDescr=STR_EXPLORE_DEVICE_PROFILE_FAILED;

			_progrDetails.progress=0;

			loomServer_Advancement(0,0,0,0,0,0);
			return ret;
			
		}

		/// <summary>
		/// set new size for a file
		/// </summary>
		/// <param name="fileID">file ID(0,1). It is not the index</param>
		/// <returns></returns>
		public int setFileSize(int fileID,int newSize)
		{
			// The raw value of the network variable with type index 0x72 gives a base address.
			// Each file's entry is found from that base, and the new size is written there high
			// byte first.
			Wrap.BelraVexNetworkVariable nvDiscoveredFiles=getVariableByTypeIndex(loomDevice.networkVariables,0x72);
			int fileIndex=findIndexFromFileID(fileID);
			if(fileIndex!=-1&&nvDiscoveredFiles!=null)
			{
				object oRawData=nvDiscoveredFiles.rawNetworkValue;
				byte[] rawData=(byte[])oRawData;
				// For example, raw bytes 0x12 and 0x34 with fileIndex 1 give 0x1234 + 2 + 6*1 =
				// 0x123C. A newSize of 300 is written as bytes 1 and 44.
				ushort nAddress=((ushort)(rawData[0]*256+
					rawData[1]+2+
					6*fileIndex));
                byte[] newData = new byte[2];
                newData[0] = (byte)(newSize/256);
                newData[1] = (byte)(newSize % 256);
                int written = writeMemory(nAddress, newData, 0);
				// Cached file data would be stale after the write, so it is dropped whether or not
				// the write succeeded.
				invalidateCachedData();
				if(written!=newData.Length)
					return -1;
				return 0;
			}
			return -1;
		}


		#region NetVar config methods
		/// <summary>
		/// 
		/// </summary>
		/// <returns>0 on success; -1 otherwise</returns>		
		public int updateNetVariableConfig(ushort nvIndex,byte[] nvVarConfigInfo)
		{
			// The configuration must be exactly three bytes. Indexes of 4096 and above are always
			// rejected, and indexes of 62 and above are rejected on devices whose isHost is false.
			if(nvVarConfigInfo==null||nvVarConfigInfo.Length!=3)
				throw new ArgumentException();
			
			if(nvIndex>=MAX_NV_FOR_HOST_BASED_NODE)
				throw new ArgumentException("Max nv index for a LON node is "+(MAX_NV_FOR_HOST_BASED_NODE-1));
			
			// Nodes that are not host-based are limited to MAX_NV_FOR_HOSTED_NODE variables.
			if(nvIndex>=MAX_NV_FOR_HOSTED_NODE &&!loomDevice.isHost)
				throw new ArgumentException("Max nv index for a not MIP node is "+(MAX_NV_FOR_HOSTED_NODE-1));
			int rCode=0, rLength=0;
			object rData=null;
			byte[] req=null;
			byte startInx=0;
			// Index 255 and above use an escape form: a 255 byte, then the index high byte and low
			// byte, then the three configuration bytes. For example, index 300 gives 255, 1, 44,
			// c0, c1, c2, and index 5 gives 5, c0, c1, c2.
			if(nvIndex>=255)
			{
				req=new byte[6];
				req[0]=255;
				req[1]=(byte)(nvIndex/256);//high
				req[2]=(byte)(nvIndex%256);//low
				startInx=3;
			}
			else
			{
				req=new byte[4];
				req[0]=(byte)nvIndex;
				startInx=1;
			}
			for(int i=0;i<3;++i)
				req[startInx+i]=nvVarConfigInfo[i];
			Wrap.eBelraVexDrvErr eRet=SendMessageAndWait(false,
				Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceAcked,
				MessageCode.UPDATE_NET_VAR_CONFIG_REQUEST, req,ref rCode, ref rLength, ref rData);
			if(eRet!=Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone||rCode!=MessageCode.UPDATE_NET_VAR_CONFIG_REPLY)
				return -1;
			return 0;
		}
		#endregion
		
		#region profile methods
		
		public ILonNV getVariableByTypeIndex(int typeIndex)
		{
			ILonNV variable=null;
			// A variable with input direction is wrapped as LoomLonNVI; every other direction is
			// wrapped as LoomLonNVO. The result is null when no variable has the type index.
			Wrap.BelraVexNetworkVariable nv=getVariableByTypeIndex(loomDevice.networkVariables,typeIndex);
			if(nv!=null)
			{
				if(nv.direction==Wrap.eBelraVexNvDirection.kBelraVexNvIn_)
					return new LoomLonNVI(nv,measurementIndex);
				else 
					return new LoomLonNVO(nv,measurementIndex);
			}
			return variable;

		}
		#region profile methods

		/// <summary>
		/// 
		/// </summary>
		/// <param name="mode"></param>
		/// <returns>0 for success, -1 otherwise</returns>
		public int setOperatingMode(LonNodeMode mode)
		{
			// Only FLUSH_WAIT keeps the acknowledged service; every other mode switches to
			// unacknowledged. CONFIGURATION and NORMAL send a one-byte request, the rest send two
			// bytes starting with 0x03.
			Wrap.eBelraVexLontalkService service=Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceAcked;
			int rCode=0, rLength=0;
			object rData=null;
			byte[] req=new byte[2];
			switch(mode)
			{
				case LonNodeMode.CONFIGURATION:
					service=Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceUnacked;
					req=new byte[1];
					req[0]=0;
					break;
				case LonNodeMode.NORMAL:
					service=Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceUnacked;
					req=new byte[1];req[0]=1;
					break;
				case LonNodeMode.FLUSH:
					service=Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceUnacked;
					req[0]=0x03;req[1]=0x04;
					break;
				case LonNodeMode.FLUSH_WAIT:
					req[0]=0x03;req[1]=0x03;
					break;
				case LonNodeMode.UNCONFIGURED:
					service=Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceUnacked;
					req[0]=0x03;req[1]=0x02;
					break;
				case LonNodeMode.WINK:
					service=Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceUnacked;
					req[0]=0x03;req[1]=0x06;
					break;
				default:
					throw new Exception("unimplemented mode");
			}
			// The method returns 0 whenever the driver reports no error and -1 otherwise; the
			// reply code is only part of the first test.
			Wrap.eBelraVexDrvErr eRet=SendMessageAndWait(false, service, MessageCode.SET_NODE_MODE_REQUEST, req,ref rCode, ref rLength, ref rData);
			if(service==Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceAcked
				&&eRet==Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone&&rCode==MessageCode.SET_NODE_MODE_REPLY)
				return 0;
			if(eRet==Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone)
				return 0;


			return -1;
		}
	
		#endregion profile methods
		#endregion profile methods
		/// <summary>
		/// the device created can be retrieved
		/// </summary>
		protected internal Wrap.BelraVexDevice loomDevice
		{
			get
			{
				// The binding can leave _device null when the device is neither in the project nor
				// could be added to the discovered list, so callers must check for null or use
				// safeGetLoomDevice.
				if(_device==null)
					bindToDevice();
				
				return _device;
			
			}
		}
		/// <summary>
		/// if the device does not exist, an exception is launched!
		/// </summary>
		/// <returns></returns>
		protected internal  Wrap.BelraVexDevice safeGetLoomDevice()
		{
			Wrap.BelraVexDevice dev=loomDevice;
			if(dev==null)
				throw new ApplicationException("Cannot communicate with the device");
			return dev;
		}
		/// <summary>
		/// 
		/// </summary>
		/// <returns>Number of bytes written. If -1 is returned, an error has occurred
		/// 
		/// </returns>
		public int writeMemory(ushort address,byte[] data)
		{
			// Passes mode 0 to the overload below.
			return writeMemory(address,data,0);
		}
			
		/// <summary>
		/// True if the device has been found within the project
		/// </summary>
		public bool isExplored
		{
			get
			{
				// Reading the flag triggers binding first, so it reflects the current neuronID.
				// bindToDevice throws when neuronID is null.
				if(_device==null)
					bindToDevice();
				return _bExplored;
			}
		}
		/// <summary>
		/// True if the device has been found within the discovered devices
		/// </summary>
		public bool isDiscovered
		{
			get
			{
				if(_device==null)
					bindToDevice();
				return _bDiscovered;
			}
		}
		/// <summary>
		/// 
		/// </summary>
		/// <param name="address"></param>
		/// <param name="data"></param>
		/// <param name="mode">
		/// Mode:
		/// bit 7 - 1 = Immediate nv update
		/// 0 = Delayed nv update
		/// bit 6..2 = Reserved
		/// bit 1,0 = Persistence
		/// 0 update is not persistent
		/// 1 update is persistent
		/// 2 update is factory persistence
		/// 3 copy and lock request</param>
		/// <returns>Number of bytes written. If -1 is returned, an error has occurred
		/// 
		/// </returns>
		public int writeMemory(ushort address,byte[] data,byte mode)
		{
			// Null or empty data returns -1. Otherwise the result is the count of bytes
			// acknowledged, which is smaller than data.Length when a chunk fails three times.
			if(data==null||data.Length==0)
				return -1;
			// For example, 25 bytes give chunks = 2 and lastBlockLen = 3, written at address,
			// address+11 and address+22.
			int chunks=data.Length/BYTES_WRITTEN_EACH_TIME;
			byte lastBlockLen=(byte)(data.Length%BYTES_WRITTEN_EACH_TIME);
			int myCode=MessageCode.WRITE_MEMORY_REQUEST;
			int rCode=0, rLength=0;
			object rData=null;
			
			ushort nextAddress=address;
			int totalWritten=0;
			// One PDU is reused for every chunk; only its payload, length and address change
			// between sends.
			WritePDU pdu=new WritePDU(nextAddress,BYTES_WRITTEN_EACH_TIME);
			pdu.mode=mode;
			for(int block=0;block<chunks;++block)
			{
				for(int i=0;i<BYTES_WRITTEN_EACH_TIME;++i)
					pdu[(byte)i]=data[i+BYTES_WRITTEN_EACH_TIME*block];
				pdu.length=BYTES_WRITTEN_EACH_TIME;
				//try 3 times
				bool retry=true;
				int retriesLeft=MAX_WRITE_RETRIES;
				do
				{
					
					Wrap.eBelraVexDrvErr eRet=SendMessageAndWait(false,
						Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceAcked, myCode, pdu.pduBytes, ref rCode, ref rLength, ref rData);
					if(eRet!=Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone||rCode!=MessageCode.WRITE_MEMORY_REPLY)
					{
						--retriesLeft;
						if(retriesLeft==0)
						{
							System.Diagnostics.Trace.WriteLine("Failed to write data");
							return totalWritten;
						}
					}
					else
						retry=false;
				}
				while(retry);
				// The address and total advance only after an acknowledged chunk, so a partial
				// return counts only confirmed bytes.
				nextAddress+=BYTES_WRITTEN_EACH_TIME;
				totalWritten+=BYTES_WRITTEN_EACH_TIME;
				pdu.address=nextAddress;
			}
			if(lastBlockLen!=0)
			{
				// The tail reuses the same PDU with a shorter length.
				pdu.length=lastBlockLen;
				for(int i=0;i<lastBlockLen;++i)
					pdu[(byte)i]=data[i+BYTES_WRITTEN_EACH_TIME*chunks];
				//try 3 times
				bool retry=true;
				int retriesLeft=MAX_WRITE_RETRIES;
				do
				{
					
					Wrap.eBelraVexDrvErr eRet=SendMessageAndWait(false,
						Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceAcked, myCode, pdu.pduBytes, ref rCode, ref rLength, ref rData);
					if(eRet!=Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone||rCode!=MessageCode.WRITE_MEMORY_REPLY)
					{
						--retriesLeft;
						if(retriesLeft==0)
						{
							System.Diagnostics.Trace.WriteLine("Failed to write data");
							return totalWritten;
						}
					}
					else
					{
						retry=false;totalWritten+=lastBlockLen;
					}
				}
				while(retry);
			}
			return totalWritten;
		}
		/// <summary>
		/// Works only when the firmware for the device is loaded
		/// </summary>
		/// <param name="address"></param>
		/// <param name="length"></param>
		/// <returns></returns>
		public byte[] readMemory(ushort address,int length)
		{
			// Passes mode 0 to the overload below.
			return readMemory(address,length,0);
		}
		/// <summary>
		/// Works only when the firmware for the device is loaded
		/// </summary>
		/// <param name="address"></param>
		/// <param name="length"></param>
		/// <returns></returns>
		public byte[] readMemory(ushort address,int length,byte mode)
		{

            const int BYTES_TO_REQUEST = BYTES_READ_EACH_TIME;

			// For example, length 25 gives two 11-byte requests and a 3-byte tail. Any driver
			// error, wrong reply code or reply length differing from the request makes the whole
			// read return null, with no retries.
			int chunks=length/BYTES_READ_EACH_TIME;
			
			byte tailLen=(byte)(length%BYTES_READ_EACH_TIME);
			int myCode=MessageCode.READ_MEMORY_REQUEST;
			int rCode=0, rLength=0;
			object rData=null;
			
			int nextAddress=address;
			byte[] retval=new byte[length];
			int len=0;
			
			for(int block=0;block<chunks;++block)
			{
					// Request layout: a mode byte (0 for the full chunks), the address high byte,
					// the address low byte and the byte count.
					byte[] req=new byte[]{0,(byte)(nextAddress/256),
											 (byte)(nextAddress%256),BYTES_TO_REQUEST};
					Wrap.eBelraVexDrvErr eRet=
						SendMessageAndWait(false,
						Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceAcked, myCode, req, ref rCode, ref rLength, ref rData);
					if(eRet!=Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone||rCode!=MessageCode.READ_MEMORY_REPLY||BYTES_TO_REQUEST!=rLength)
						return null;

				for(int i=0;i<BYTES_TO_REQUEST;++i)
					retval[len++]=((byte[])rData)[i];

				nextAddress+=BYTES_TO_REQUEST;
			}

			if(tailLen!=0)
			{
					// The tail request carries the caller's mode in its first byte.
					byte[] req=new byte[]{mode, (byte)(nextAddress/256),(byte)(nextAddress%256),tailLen};
					Wrap.eBelraVexDrvErr eRet=SendMessageAndWait(false,
						Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceAcked, myCode, req, ref rCode, ref rLength, ref rData);
					if(eRet!=Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone||rCode!=MessageCode.READ_MEMORY_REPLY||tailLen!=rLength)
						return null;
				
				for(int i=0;i<tailLen;++i)
					retval[len++]=((byte[])rData)[i];
			}
			return retval;
		}
		#region internal
		/// <summary>
		/// 
		/// </summary>
		/// <param name="toRouterFar"></param>
		/// <param name="service"></param>
		/// <param name="code"></param>
		/// <param name="reqData"></param>
		/// <param name="rCode"></param>
		/// <param name="rLength"></param>
		/// <param name="rData"></param>
		/// <returns></returns>
		public Wrap.eBelraVexDrvErr SendMessageAndWait(
			bool toRouterFar, Wrap.eBelraVexLontalkService service, int code, object reqData,
			ref int rCode, ref int rLength, ref object rData)
		{
			// Every direct message in this class passes through here, so the total and error
			// counters cover them all. Going through directMessaging also binds it to the neuronID
			// on first use.
			Wrap.eBelraVexDrvErr eRet=directMessaging.SendMessageAndWait(toRouterFar,service,code,reqData,ref rCode, ref rLength,ref rData);
			++_nTotalMessages;
			if(eRet!=Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone)
				++_nErrorMessages;
			return eRet;
		}
		#endregion
		/// <summary>
		/// True if device can be reachable
		/// </summary>
		public bool isReachable
		{
			get
			{
				
				// Reading loomDevice binds the device when needed; either way the answer comes
				// from ping.
				return loomDevice!=null ? ping():ping();
			}
		}
		/// <summary>
		/// 
		/// </summary>
		public int  filesCount
		{
			get
			{
				// A cached count is returned without a device call. Otherwise up to five attempts
				// are made, 200 ms apart, and -1 is cached and returned when all of them fail.
				if(_filesCount!=-1)
					return _filesCount;
				bool retry=true;
				int retries=MAX_FTP_RETRIES;
				do
				{
					try
					{
						++_nTotalMessages;
						_filesCount=ftp.numberOfFiles;
						retry=false;
					}
					catch(Exception exc)
					{
						++_nErrorMessages;
						retries--;
						// Clears the cached _ftp so the next attempt fetches a new file-transfer
						// object.
						invalidateCachedData();//cleans _filesCount and setups _ftp=NULL
						if(retries<=0)
							retry=false;
						else
							System.Threading.Thread.Sleep(200);
						_filesCount=-1;
						System.Diagnostics.Trace.WriteLine(exc.StackTrace);
					}
				}while(retry);
				return _filesCount;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public void dumpFileInfo()
		{
			try
			{
				// Errors are only traced; a count of -1 makes the loop do nothing.
				int count=filesCount;
				System.Diagnostics.Trace.WriteLine("Found "+count);

				for(int i=0;i<count;++i)
				{
					++_nTotalMessages;
					int type,size;
					_getFileInfo(i,out type,out size);
					System.Diagnostics.Trace.WriteLine("FileInfo index="+i+" type="+type+" size="+size);
				}
			}
			catch(Exception exc)
			{
				++_nErrorMessages;
				System.Diagnostics.Trace.WriteLine(exc.StackTrace);
				System.Diagnostics.Trace.WriteLine(exc.Message);
			}

		}
		/// <summary>
		/// 
		/// </summary>
		/// <param name="fileIndex"></param>
		/// <returns></returns>
		public int getFileID(int fileIndex)
		{
			int ret;
			try
			{
				// Returns -2 when the index is not below filesCount (every non-negative index when
				// the count is -1) and -1 when file info fails after its retries. Otherwise it
				// returns the file's type.
				int count=filesCount;
				if(fileIndex<count)
				{
					++_nTotalMessages;
					int size;
					_getFileInfo(fileIndex,out ret,out size);
				}
				else
				{
					ret=-2;
				}
			}
			catch(Exception exc)
			{
				++_nErrorMessages;
				System.Diagnostics.Trace.WriteLine(exc.Message);
				ret=-1;
			}
			
			return ret;
		}
		/// <summary>
		/// 
		/// </summary>
		/// <param name="fileIndex"></param>
		/// <returns></returns>
		public int getFileSize(int fileIndex)
		{
			int ret;
			try
			{
				// Same return codes as getFileID, but gives the file size.
				int count=filesCount;
				if(fileIndex<count)
				{
					++_nTotalMessages;
					int type;
					_getFileInfo(fileIndex,out type,out ret);
				}
				else
				{
					ret=-2;
				}
			}
			catch(Exception exc)
			{
				++_nErrorMessages;
				System.Diagnostics.Trace.WriteLine(exc.Message);
				ret=-1;
			}


			return ret;
		}

		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public bool reset()
		{
			// Returns false without sending anything when the device cannot be bound.
			Wrap.BelraVexDevice dev=loomDevice;
			if(dev!=null)
			{
				dev.Reset();
				return true;
			}
			else
				return false;
		}
		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		protected override LoomClient clone()
		{
			// The copy shares _sharedInfo with this instance, so the one-operation-at-a-time rule
			// and the operation status span both.
			return new LoomNetworkDevice(this);
		}
		/// <summary>
		/// this method returns the node status when haven't LSD or in explored node
		/// </summary>
		/// <returns></returns>
		public LonNodeStatus getNodeStatus()
		{
			int rCode=0, rLength=0;
			object rData=null;
			byte []req=null;
			// The query carries no request data. The reply bytes are passed to LonNodeStatus, or
			// null is returned on a driver error or wrong reply code.
			Wrap.eBelraVexDrvErr eRet=SendMessageAndWait(false,
				Wrap.eBelraVexLontalkService.kBelraVexLontalkServiceAcked,
				MessageCode.QUERY_STATUS_REQUEST, req,ref rCode, ref rLength, ref rData);
			if(eRet!=Wrap.eBelraVexDrvErr.kBelraVexDrvErrNone||rCode!=MessageCode.QUERY_STATUS_REPLY)
				return null;


			return new LonNodeStatus((byte[])rData);
		}

		#region PROPERTIES
		public long nTotalMessages{get{return _nTotalMessages;}}
		public long nErrorMessages{get{return _nErrorMessages;}}
		#endregion
		/// <summary>
		/// 
		/// </summary>
		~LoomNetworkDevice()
		{
			// Called from the finalizer with false, so cached COM objects are not released and
			// events are not disabled on this path.
			Dispose(false);
		}

		
		/// <summary>
		/// 
		/// </summary>
		/// <returns></returns>
		public ILonProfile profile
		{
			get
			{
				// A new profile object is built on every read from the current bound device.
				return new LoomNetworkProfileStepByStep(loomDevice,measurementIndex);
			}
		}
		/// <summary>
		/// 
		/// </summary>
		/// <param name="original"></param>
		protected LoomNetworkDevice (LoomNetworkDevice original):base(original)
		{
			// The shared record is taken by reference, not copied. The new instance then clears
			// its own caches, so it binds separately.
			this._sharedInfo=original._sharedInfo;
			
			invalidateCachedData();
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing)
		{
			
			// COM references and events are released only on explicit disposal.
			if(disposing)    
			{
				invalidateCachedData();
				_disableAlwaysOnEvents();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// looks for the device among the project devices and then among the discovered ones
		/// </summary>
		private void bindToDevice()
		{
			// The order of the searches matters: a device found in the project is marked both
			// explored and discovered, while one found only among the discovered devices is marked
			// discovered.
			if(neuronID==null)
				throw new InvalidOperationException("no operation is allowed on the device until the neuronID property has been set");
			_bExplored=false;
			_bDiscovered=false;
			Wrap.BelraVexDevice device=_isExplored();
			if(device!=null)
				return;
			device=_isDiscovered();
			if(device!=null)
				return;
			// When adding the device to the discovered list succeeds, the discovered list is
			// searched again so that _device gets set.
			_bDiscovered=addToDiscovered(neuronID);
			if(_bDiscovered)
				_isDiscovered();
		}
		private Wrap.BelraVexDevice _isExplored()
		{
			try
			{
				// The project collection is indexed from 1 to count inclusive. Exceptions during
				// the scan are traced and treated as not found.
				for(int i=1;i<=proj.devices.count;++i)
				{
					Wrap.BelraVexDevice device=proj.devices[i];
					string id=device.neuronId.ToLower();
					// neuronID is compared against the lower-cased id, so it must be stored
					// lower-case; the constructor and the neuronID setter both lower it.
					if(neuronID.Equals(id))
					{
						_device=device;
						directMessaging.SetAsNeuronId(neuronID);
						_bExplored=true;
						_bDiscovered=true;
						return device;
					}
				}
			}
			catch(Exception exc)
			{
				System.Diagnostics.Trace.WriteLine(exc.StackTrace);
			}
			return null;
		}
		private Wrap.BelraVexDevice _isDiscovered()
		{
			try
			{
				// Same scan as _isExplored over the discovered devices, but it sets only the
				// discovered flag.
				for(int i=1;i<=proj.discoveredDevices.count;++i)
				{
					Wrap.BelraVexDevice device=proj.discoveredDevices[i];
					string id=device.neuronId.ToLower();
					if(neuronID.Equals(id))
					{
						_device=device;
						directMessaging.SetAsNeuronId(neuronID);
						_bDiscovered=true;
						return device;
					}
				}
			}
			catch(Exception exc)
			{
				System.Diagnostics.Trace.WriteLine(exc.StackTrace);
			}
			return null;
		}
		private void _longOperationRequest()
		{
			// Guards the shared record against concurrent requests, including those from clones
			// that share it.
			lock(_sharedInfo)
			{
				if(_sharedInfo.bLongOpeationInProgress)
					throw new Exception("Only onle long operation per device is allowed");
				_sharedInfo.asynchOperationDataReturned=null;
				_sharedInfo.longOperationResult=LongOperationResult.IN_PROGRESS;
				_sharedInfo.bLongOpeationInProgress=true;
			}
		}
		private void _longOperationFailed()
		{
			lock(_sharedInfo)
			{
				// Failing or completing requires a prior request; the flag check turns an
				// out-of-order call into an exception.
				if(_sharedInfo.bLongOpeationInProgress==false)
					throw new Exception("Programmatic Error:cannot fail before inprogress flag is set");
				_sharedInfo.longOperationResult=LongOperationResult.FAILED;
				_sharedInfo.bLongOpeationInProgress=false;
				_sharedInfo.asynchOperationDataReturned=null;
			}
		}
		private void _longOperationCompleted(LongOperationResult res,object returnedData)
		{
			lock(_sharedInfo)
			{
				if(_sharedInfo.bLongOpeationInProgress==false)
					throw new Exception("Programmatic Error:cannot complete with flag not set");
				_sharedInfo.longOperationResult=res;
				_sharedInfo.bLongOpeationInProgress=false;
				_sharedInfo.asynchOperationDataReturned=returnedData;
			}
			// Listeners are invoked outside the lock, using a local copy so a concurrent
			// unsubscribe cannot null it between the check and the call.
			LongOperationExecutionResult listeners=_resultListeners;
			if(listeners!=null)
				listeners(this,res,returnedData);
		}
		private void loomServer_EndAsyncDownload(int projectId,int deviceId,Wrap.eBelraVexResultAsyncDownload result)
		{
			LongOperationResult res;
			// Any result other than success counts as FAILED.
			if(result==Wrap.eBelraVexResultAsyncDownload.kBelraVexResultAsyncDownloadSuccess)
				res=LongOperationResult.SUCCESS;
			else
				res=LongOperationResult.FAILED;
			_longOperationCompleted(res,null);
		}
		private void loomServer_EndAsynchronousReadFile(int projectId,int deviceId,Wrap.eBelraVexResultAsyncOperation result,int lengthRead,bool toData,object data)
		{
			LongOperationResult res;
			object returnedData=null;
			// Only a successful read passes the data on. Result codes other than success and read
			// error throw from this handler.
			switch(result)
			{
				case Wrap.eBelraVexResultAsyncOperation.kBelraVexResultAsyncOperationSuccess:
					res=LongOperationResult.SUCCESS;
					returnedData=data;
					break;
				case Wrap.eBelraVexResultAsyncOperation.kBelraVexResultAsyncOperationReadError:
					res=LongOperationResult.FAILED;
					break;
				default:
					throw new Exception("Who is firing on me!!!");
			}
			_longOperationCompleted(res,returnedData);
		}
		private void loomServer_EndAsynchronousWriteFile(int projectId,int deviceId,Wrap.eBelraVexResultAsyncOperation result,int lengthWritten,bool fromData)
		{
			// Unlike the read handler, any exception here, including one for an unexpected result,
			// is traced and not passed on.
			try
			{
				LongOperationResult res;
				switch(result)
				{
					case Wrap.eBelraVexResultAsyncOperation.kBelraVexResultAsyncOperationSuccess:
						res=LongOperationResult.SUCCESS;
						break;
					case Wrap.eBelraVexResultAsyncOperation.kBelraVexResultAsyncOperationWriteError:
						res=LongOperationResult.FAILED;
						break;
					default:
						throw new Exception("Who is firing on me!!!");
				}
				_longOperationCompleted(res,null);
			}
			catch(Exception exc)
			{
				System.Diagnostics.Trace.WriteLine("error on event"+exc.Message);
			}
		}
		/// <summary>
		/// file access object of the device, created on first use
		/// </summary>
		private Wrap.BelraVexFTP ftp
		{
			get
			{
				// Fetched from the bound device on first use. On an exception the error is traced
				// and _ftp stays null, so the next access tries again and callers' own catch
				// blocks handle the null.
				if(_ftp==null)
				{
					try
					{
						++_nTotalMessages;
						_ftp=loomDevice.ftp;
					}
					catch(Exception exc)
					{
						System.Diagnostics.Trace.WriteLine(exc.Message);
						++_nErrorMessages;
					}
				}
				return _ftp;
			}
		}
	}
}
