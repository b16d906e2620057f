/*
 * Reads an application or another file back from one device through the FTP helper, runs as a
 * BackgroundWorker job and reports the outcome through DataReceivedEvent. Begin takes its
 * parameters from the DoWorkEventArgs. For an application it reads the byte-code area and then the
 * zipped area, decompresses the zipped data, merges it with the byte code through a synchronizer
 * and writes the result to the target file; any other file type is read from the zipped area
 * alone. Progress from the helper is scaled per area by shares computed from the two sizes, and
 * Cancel relies on the fields Begin has set.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Collections.Generic;

using JALBERIO.CommPro.Device.Application;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
	public class FTPApplicationUploadProcedure : IFTPApplicationUploadProcedure
	{
		private const int NUM_RETRIES = 150;
		private const int RETRY_TIMEOUT = 250; // 250 milliseconds
		private enum eDeviceDownloadStatus { UploadOperationOK = 0, UploadOperationFailed }
		
		private bool _OperationCompleted;
		/// <summary>
		/// Running percentage built up in ProgressBarStatusCallback; the two quotes below are each
		/// area's share of the whole transfer.
		/// </summary>
		private float _fProgressValue;
		private float _fAppProgressQuote;
		private float _fFileProgressQuote;
		
		private FTP_Helper _SeqUpload;
		private DoWorkEventArgs _e;
		private BackgroundWorker _ReferencedWorker;
		private FxDevice _CurrentDevice;
		private eFTPFileType _CurrentFileType;

		// Events
		public event OperationStatusHandler DataReceivedEvent;
		public event NetworkStatusHandler DeviceOfflineEvent;

		#region IProcedure Members

		/// <summary>
		/// Returns true in every case, so the outcome of the transfer comes only through the
		/// events. A cancellation pending before the start just sets e.Cancel and sends no event.
		/// </summary>
		public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
		{
			_e = e;
			_ReferencedWorker = worker;
			if (worker.CancellationPending)
			{
				_e.Cancel = true;
			}
			else
			{
				_OperationCompleted = false;
				_ReferencedWorker = worker;
    
				eUploadingResult res;

				if (e.Argument is FTPApplicationUploadProcedureParams)
				{
					FTPApplicationUploadProcedureParams args = (FTPApplicationUploadProcedureParams)e.Argument;
					_CurrentDevice = args.Device;
					_fProgressValue = 0;
    
					_SeqUpload = new FTP_Helper(new FTP_Helper.ProgressBarUpdateCallBack(this.ProgressBarStatusCallback), _ReferencedWorker);
    
					byte[] zippedFileBuffer = null;
					byte[] fileByteCodeBuffer = null;
					if (args.FileToUpload == eJalberioFileTypeID.Application)
					{
						
						// File Byte Code part --->
						_CurrentFileType = eFTPFileType.ApplicationByteCode;
						uint fileByteCodeSize = _SeqUpload.GetAreaSize(eFTPFileType.ApplicationByteCode, _CurrentDevice.N2NetworkDevice);

						// Zipped part --->
						uint zippedFileSize = GetFileSize(eJalberioFileTypeID.Application, _CurrentDevice);
						// Shares are proportional to the two sizes. With 3000 for the byte code
						// and 1000 for the zipped area, 100/4000 = 0.025, so the byte-code share
						// is 0.75 and the zipped share 0.25.
						float tagetFTPSizeQuote = 100.0f/(fileByteCodeSize + zippedFileSize);				
						
						_fAppProgressQuote		= (tagetFTPSizeQuote*(float)fileByteCodeSize)/100.0f;
						_fFileProgressQuote		= (tagetFTPSizeQuote*(float)zippedFileSize)/100.0f;
    					
						// The zipped area is read only if the byte-code read succeeds, since the
						// synchronizer needs both buffers.
						res = _SeqUpload.Upload(eFTPFileType.ApplicationByteCode, eJalberioFileTypeID.Application, _CurrentDevice.N2NetworkDevice, ref fileByteCodeBuffer, fileByteCodeSize);
						if (res == eUploadingResult.UploadOperationOK)
						{
							_CurrentFileType = eFTPFileType.ZippedArea;
							res = _SeqUpload.Upload(_CurrentFileType, eJalberioFileTypeID.Application, _CurrentDevice.N2NetworkDevice, ref zippedFileBuffer, zippedFileSize);    
    
							if (res == eUploadingResult.UploadOperationOK)
							{
								Utils.ZIP_Decompress(zippedFileBuffer, args.FileName);
								string exeFolder = @".\.";
								bool bNoErrors = true;
								byte[] uncompressedBuffer = null; 
								System.IO.Stream syncDataStream = null;
								try
								{
									// Any decompression failure becomes UnzipError and, through
									// bNoErrors, skips the later steps.
									uncompressedBuffer = ZetaCompressionLibrary.CompressionHelper.DecompressBytes(zippedFileBuffer);
								}
								catch
								{
									res = eUploadingResult.UnzipError;
									bNoErrors = false;
								}
								byte[] synchronizedData = null;
								if (bNoErrors)
								{
									try
									{
										SynchronizerFactory synchFactory = new JALBERIO.FXCommProN2.Client.Application.CommProN2SynchronizerFactory(uncompressedBuffer, fileByteCodeBuffer, exeFolder);
										Synchronizer synchronizer = synchFactory.createInstance();
										syncDataStream = synchronizer.Synchronize();
										synchronizedData = new byte[syncDataStream.Length];
										int count = syncDataStream.Read(synchronizedData, 0, synchronizedData.Length);
									}
									catch (Exception ex)
									{
										res = eUploadingResult.SynchronizationError;
										bNoErrors = false;
									}
									finally
									{
										if (syncDataStream != null)
											syncDataStream.Close();
									}
								}
								if (bNoErrors)
								{
									System.IO.FileStream fs = null;
									try
									{
										// FileMode.Create replaces any existing file at
										// args.FileName with the synchronized data.
										fs = new System.IO.FileStream(args.FileName, System.IO.FileMode.Create);
										fs.Write(synchronizedData, 0, synchronizedData.Length);
									}
									catch
									{
										res = eUploadingResult.FileNotFoundOrCorrupted;
										bNoErrors = false;
									}
									finally
									{
										if (fs != null)
											fs.Close();
									}
								}
							}
						}
					}
					else
					{
						_CurrentFileType = eFTPFileType.ZippedArea;
						// With a single area its share is the whole transfer, so helper progress
						// passes through unscaled.
						_fFileProgressQuote = 1.0f; // 100%
						uint zippedFileSize = GetFileSize(args.FileToUpload, _CurrentDevice);
						res = _SeqUpload.Upload(_CurrentFileType, args.FileToUpload, _CurrentDevice.N2NetworkDevice, ref zippedFileBuffer, zippedFileSize);    
						Utils.ZIP_Decompress(zippedFileBuffer, args.FileName);
					}
				}
				else
				{
					res = eUploadingResult.NotHandledError;
				}
            
				// Marked complete before reporting, so a later Cancel no longer forces the helper
				// to finish. A cancellation recorded on e turns whatever result was reached into
				// UploadStopped.
				_OperationCompleted = true;
				if (!_e.Cancel)
				{
					worker.ReportProgress(100);
				}
				else
				{
                    res =	eUploadingResult.UploadStopped;
				}
				eDeviceDownloadStatus devStatus = (res == eUploadingResult.UploadOperationOK) ? eDeviceDownloadStatus.UploadOperationOK : eDeviceDownloadStatus.UploadOperationFailed;
				switch (devStatus)
				{
					case eDeviceDownloadStatus.UploadOperationOK:
						SendOperationStatusEvent(res);
						break;

					case eDeviceDownloadStatus.UploadOperationFailed:
						// A device that did not reply also raises DeviceOfflineEvent after the
						// status event.
						if (res == eUploadingResult.DeviceHasNoReplied)
						{
							SendOperationStatusEvent(res);
							DeviceOfflineEvent(this);	                    
						}
						else
						{
							SendOperationStatusEvent(res);
						}
						break;
				}	
            }
			return (true);
		}

		/// <summary>
		/// Uses _e and _CurrentDevice set by Begin, so it must follow Begin. The helper is told to
		/// finish the current area only while the transfer is still running.
		/// </summary>
		public void Cancel()
		{
			_e.Cancel = true;
			// FTP process will be stopped
			if (null != _SeqUpload)
			{
				if (!_OperationCompleted)
				{
					_SeqUpload.ForceUploadComplete(_CurrentFileType, _CurrentDevice.N2NetworkDevice);
				}
			}
		}
		#endregion

		/// <summary>
		/// Writes each byte as two hex digits, high nibble first, so 0x3C becomes "3C".
		/// </summary>
		private void SaveByteArrayToDisk(byte[] array)
		{
			string strFileName = "C:\\FX16+ Upload Byte array";
      
			System.IO.StreamWriter SW;
			SW = new System.IO.StreamWriter(strFileName);

			int WriteValue;
			for (int i = 0; i < array.Length; i++)
			{
				WriteValue = (array[i] & 0xF0) >> 4;
				SW.Write(IntToChar(WriteValue));
				WriteValue = array [i] & 0x0F;
				SW.Write(IntToChar(WriteValue));
          
			}
			SW.Close();
		}

		/// <summary>
		/// Maps 0–9 to digits and 10–15 to 'A'–'F'; any other value gives 'x'.
		/// </summary>
		private char IntToChar (int Value)
		{
			if ((Value >= 0) && (Value <= 9))
			{
				return ((char) (Value.ToString() [0]));
			}
			else if ((Value >= 10) && (Value <= 15))
			{
				return ((char) (((int) 'A') + (Value-10)));
			}
			else
			{
				return ('x');            
			}
		}

		#region Helper Methods
		/// <summary>
		/// Reads the device's file system table and returns the size recorded for the first entry
		/// of FileID. A failed read, an empty table or a missing type gives 0.
		/// </summary>
		uint GetFileSize(eJalberioFileTypeID FileID, FxDevice Device)
		{
			JalberioFileSystemInfo fileSystemInfo = null;
            
            uint byteCodeFileSize;
			bool bGetFileResult = NetworkUtils.GetFileSystem(Device.N2NetworkDevice, ref fileSystemInfo);
			if (bGetFileResult && (fileSystemInfo.SupportedFileType != null)  && (fileSystemInfo.SupportedFileType.Count > 0))
			{
				foreach (KeyValuePair<eJalberioFileTypeID, string> kvp in fileSystemInfo.SupportedFileType)
				{
					if (kvp.Key == FileID)
					{
						byteCodeFileSize = Convert.ToUInt32 (kvp.Value);
						return (byteCodeFileSize);
					}
				}                
			}
			return (0);
		}

		private void SendOperationStatusEvent(eUploadingResult UploadResult)
		{
			if (null != DataReceivedEvent) 
			{				
				OperationStatusEventArgs args = new OperationStatusEventArgs(ProcedureType.ApplicationUpload, UploadResult);
				DataReceivedEvent(this, args);
			}
		}
		#endregion

		#region Callback Methods
		/// <summary>
		/// Adds the helper's value times the current area's share, truncates the total to an int
		/// and caps it at 100. No progress is reported once cancellation is pending.
		/// </summary>
		void ProgressBarStatusCallback(float fValue)
		{
			switch (_CurrentFileType)
			{
				case eFTPFileType.ApplicationByteCode:
					_fProgressValue += (fValue * _fAppProgressQuote);
					break;

				case eFTPFileType.ZippedArea:
					_fProgressValue += (fValue * _fFileProgressQuote);
					break;
			}

			int iProgressValue = (int)_fProgressValue;
			if (iProgressValue > 100)
				iProgressValue = 100;

			if (!_ReferencedWorker.CancellationPending)
			{
				_ReferencedWorker.ReportProgress(iProgressValue);
			}
		}
		#endregion
	}
}
