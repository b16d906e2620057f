/*
 * Transfers files to and from an N2 network device as a sequence of numbered records. A download
 * switches the device to idle, erases the target file and waits for the erase to finish, runs a
 * blank check, sends a request, streams the byte array in header-prefixed chunks and sends a
 * complete command, optionally re-initialising the device. An upload requires the device to be
 * working, selects the file if needed, requests it, reads records until the device marks the last
 * one, and rebuilds the file from the offsets in the record headers. Record numbers combine a
 * base, the file type and a command in the low two bits. The download wait loops share running and
 * timeout flags, which the Force methods and a one-shot timer set to end those loops early.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.FXCommProN2.Server;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public class FTP_Helper
    {
        #region Public declarations
        /// <summary>
        /// Bit flags of the status byte read by SendFileStatusRequest; because they are powers of
        /// two, several can be set at once, and DownloadRequest tests them with masks.
        /// </summary>
        public enum eFTP_FileStatus
        {
            FilePresent = 1,
            SpaceCorrupt = 2,
            NoUpload = 4,
            ErasingBusy = 8,    
        };
        /// <summary>
        /// Receives one percentage per record: DownloadSequence passes each record's share of 100
        /// and UploadSequence the share computed from the first record, so the overall progress is
        /// the sum of the calls.
        /// </summary>
        public delegate void ProgressBarUpdateCallBack(float Percentage);
        public int RecordLength { get { return _RecordLength;}}
        #endregion

        #region Private declarations
        private const ushort RECNUM_BOARD_ID = 0xFFFE;

        private const int CUSTOMER_ID_STARTPOS = 8;
        /// <summary>
        /// Milliseconds (two minutes) allowed both for the device to reach idle and for the erase
        /// to finish; each of the two waits starts its own timer.
        /// </summary>
        private const int PROTECTION_TIME = 120000;
        /// <summary>
        /// Bytes before the payload in every data record: a zero byte followed by the 24-bit
        /// big-endian offset of the payload within the file.
        /// </summary>
        private const int DOWNLOAD_MSG_HEAD_SIZE = 4;
        private const int DOWNLOAD_RETRY_NUM = 3;
        /// <summary>
        /// Upload steps and GetAreaSize build their record numbers from this constant, while the
        /// download, erase, blank-check and status steps use _BaseRecord.
        /// </summary>
        private const int UPLOAD_BASE_RECORD = 0xA000;
        private ushort _BaseRecord = UPLOAD_BASE_RECORD;
        /// <summary>
        /// Payload bytes per download record; the last record carries only the remainder.
        /// </summary>
        private ushort _RecordLength = 128;

        private int _OperationCompleteTimeout;

        /// <summary>
        /// Values sent as the one-byte payload of command-2 records.
        /// </summary>
        private enum eFTP_RequestType
        {
            DownloadRequest = 0,
            DownloadComplete = 1,
            UploadRequest = 2,
            UploadComplete = 3,
            EraseFile = 16,
            BlankCheck = 17
        };

        /// <summary>
        /// These values match the command numbers passed to FTP_AssembleRecordNumber: 0 repeats a
        /// record, 1 carries data, 2 carries control and status, 3 selects.
        /// </summary>
        private enum eFTP_Upload_CmdID
        {
            RepeatLastRecord = 0,
            GetNextRecord = 1,
            GetFileInfo = 2,
            GetAdditionalInfo = 3
        };

        private enum eFTP_Download_CmdID
        {
            NewRecord = 1,
            FileCommand = 2,
            SelectOptionAndRange = 3
        };

        /// <summary>
        /// Cleared by the Force methods to break out of wait loops and the record loop; set back to
        /// true when a download starts.
        /// </summary>
        private bool _bOperationRunning = true;

        /// <summary>
        /// Set by TimeOutProtection when the one-shot timer fires and by the Force methods; polled
        /// by the DownloadRequest wait loops.
        /// </summary>
        private bool _bProtectionTimeElapsed = false;
        private ProgressBarUpdateCallBack _NotifyProgressBarUpdate;
        /// <summary>
        /// Exists only while a wait runs; KillProtectionTimer disposes it and sets it back to null.
        /// </summary>
        private System.Threading.Timer _ProtectionTimer;
        /// <summary>
        /// Polled for cancellation in UploadSequence; only the two-argument constructor sets it.
        /// </summary>
        private BackgroundWorker _ReferencedWorker;
        /// <summary>
        /// Expected upload size, used only to scale the upload progress.
        /// </summary>
        private uint _FileSize;

        #endregion

        #region Public Methods

        public FTP_Helper()
        {
            _bOperationRunning = true;
        }
        /// <summary>
        /// Supplies the progress callback and the worker whose CancellationPending ends an upload
        /// early; the parameterless constructor leaves both null.
        /// </summary>
        public FTP_Helper(ProgressBarUpdateCallBack ProgressBarUpdate, BackgroundWorker ReferencedWorker)
        {
            _NotifyProgressBarUpdate = ProgressBarUpdate;
            _ReferencedWorker = ReferencedWorker;
        }
        /// <summary>
        /// Stores base record, record length and timeout on the instance, so they also apply to
        /// later calls of the shorter overloads, then runs the download.
        /// </summary>
        public eDownloadingResult Download(eFTPFileType FileType, byte[] ByteStream, Server.Interfaces.IN2NetworkDevice Device, bool SendDeviceToInitAfterDownload, ushort BaseRecord, ushort RecordLength, int Timeout)
        {
            _BaseRecord = BaseRecord;
            _RecordLength = RecordLength;
            _OperationCompleteTimeout = Timeout;
            return Download(FileType, ByteStream, Device, SendDeviceToInitAfterDownload);
        }
        /// <summary>
        /// Returns a result code instead of throwing: an N2Exception from the steps becomes
        /// DeviceHasNacked or DeviceHasNoReplied depending on its nack flag, and any other
        /// exception becomes DeviceHasNoReplied.
        /// </summary>
        public eDownloadingResult Download(eFTPFileType FileType, byte[] ByteStream, Server.Interfaces.IN2NetworkDevice Device, bool SendDeviceToInitAfterDownload)
        {
            // Both flags are reset so that an earlier Force call or timeout does not end this
            // download at once.
            _bOperationRunning = true;
            _bProtectionTimeElapsed = false;
            try
            {
                // A null or empty stream returns NotHandledError before the device is contacted.
                if (null != ByteStream && ByteStream.Length > 0)
                {
                    if (DownloadRequest(FileType, Device))
                    {
                        if (FileType == eFTPFileType.ZippedArea)
                        {
                            // For zipped areas, bytes 6 and 7 hold a big-endian customer ID, e.g.
                            // 0x12 and 0x34 give 0x1234. It is written to the device only if it
                            // differs, after the request succeeded and before any data. A stream
                            // shorter than eight bytes throws here and ends as DeviceHasNoReplied.
                            ushort CustomerID = (ushort)(ByteStream[6] * 256);
                            CustomerID += ByteStream[7];
                            if (CustomerID != Device.CustomerID)
                            {
                                NetworkUtils.UpdateCustomerIDToDevice(Device, CustomerID);
                            }
                        }
                        if (DownloadSequence(FileType, ByteStream, Device))
                        {
                            if (DownloadComplete(FileType, Device, SendDeviceToInitAfterDownload))
                            {
                                return eDownloadingResult.DownloadOperationOK;
                            }
                            else
                            {
                                return eDownloadingResult.DownloadCompleteFailed;
                            }
                        }
                        else
                        {
                            return eDownloadingResult.DownloadRecordSequenceFailed;
                        }
                    }
                    else
                    {
                        return eDownloadingResult.DownloadRequestFailed;
                    }
                }
                else
                {
                    return eDownloadingResult.NotHandledError;
                }
            }
            catch(N2Exception n2e)
            {
                if (n2e.IS_NackCode)
                {
                    return eDownloadingResult.DeviceHasNacked;
                }
                else
                {
                    return eDownloadingResult.DeviceHasNoReplied;
                }
            }
            catch
            {
                return eDownloadingResult.DeviceHasNoReplied;
            }
        }
        /// <summary>
        /// As with the download overload, these values stay on the instance for later calls.
        /// </summary>
        public eUploadingResult Upload(eFTPFileType FileType, eJalberioFileTypeID FileID, Server.Interfaces.IN2NetworkDevice Device, ushort BaseRecord, ushort RecordLength, int Timeout, ref byte[] RxByteStream, uint FileToUploadSize)
        {
            _BaseRecord = BaseRecord;
            _RecordLength = RecordLength;
            _OperationCompleteTimeout = Timeout;
            return Upload(FileType, FileID, Device, ref RxByteStream, FileToUploadSize);
        }
        
        /// <summary>
        /// Each step must succeed before the next one runs, and the first failure picks the result;
        /// RxByteStream stays null unless every step succeeds and the records join.
        /// </summary>
        public eUploadingResult Upload(eFTPFileType FileType, eJalberioFileTypeID FileID, Server.Interfaces.IN2NetworkDevice Device, ref byte[] RxByteStream, uint FileToUploadSize)
        {
            // Intial values
            RxByteStream = null;
            List<byte[]> RecordStream = new List<byte[]>(); // stores a copy of the uploaded stream
            _FileSize = FileToUploadSize;

            //Start of upload procedure
            if((IsUploadAllowed(FileType, FileID, Device)) && (SelectFileToUpload(FileType, FileID, Device)))
            {
                if (UploadRequest(FileType, Device))
                {
                    if (UploadSequence(FileType, Device, ref RecordStream))
                    {
                        if (UploadComplete(FileType, Device))
                        {
                            RxByteStream = JoinUploadMessages(ref RecordStream);
                            if (RxByteStream != null)
                            {
                                return eUploadingResult.UploadOperationOK;
                            }
                            else
                            {
                                return eUploadingResult.RecordAssemblingError;
                            }
                        }
                        else
                        {
                            return eUploadingResult.UploadCompleteFailed;
                        }
                    }
                    else
                    {
                        return eUploadingResult.UploadRecordSequenceFailed;
                    }
                }
                else
                {
                    return eUploadingResult.UploadRequestFailed;
                }
            }
            else
            {
                return eUploadingResult.FileNotFoundOrCorrupted;
            }    

        }
        /// <summary>
        /// A true result means only that the erase record was sent without an exception, not that
        /// erasing has finished.
        /// </summary>
        public bool SendEraseFile(Server.Interfaces.IN2NetworkDevice Device, eFTPFileType FileType)
        {
            ushort recnum = FTP_AssembleRecordNumber(_BaseRecord, FileType, 2);
            byte[] cmd = new byte[1];
            cmd[0] = Convert.ToByte(eFTP_RequestType.EraseFile);
            try
            {
                Device.DownloadRecord(recnum, cmd, true);
                return true;
            }
            catch
            {
                return false;
            }
        }
        public bool SendBlankCheck(Server.Interfaces.IN2NetworkDevice Device, eFTPFileType FileType)
        {
            ushort recnum = FTP_AssembleRecordNumber(_BaseRecord, FileType, 2);
            byte[] cmd = new byte[1];
            cmd[0] = Convert.ToByte(eFTP_RequestType.BlankCheck);
            try
            {
                Device.DownloadRecord(recnum, cmd, true);
                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// On failure FileStatus is 0xFF, which has every eFTP_FileStatus bit set, so the erase
        /// wait keeps polling and the later blank-state check fails.
        /// </summary>
        public bool SendFileStatusRequest(Server.Interfaces.IN2NetworkDevice Device, eFTPFileType FileType, out byte FileStatus)
        {
            ushort recnum = FTP_AssembleRecordNumber(_BaseRecord, FileType, 2);
            try
            {
                byte[] answer = Device.UploadRecord(recnum);
                FileStatus = answer[0];
                return true;
            }
            catch
            {
                FileStatus = (byte)0xFF;
                return false;
            }
        }
        /// <summary>
        /// Clears the running flag and marks the timeout so the wait loops and DownloadSequence
        /// stop at their next check, then sends download complete with re-initialisation and pings
        /// the device; every exception is ignored.
        /// </summary>
        public void ForceDownloadComplete(eFTPFileType FileType, Server.Interfaces.IN2NetworkDevice Device)
        {
            _bOperationRunning = false;
            _bProtectionTimeElapsed = true;
            try
            {
                DownloadComplete(FileType, Device, true);
                Device.Ping(250);
            }
            catch
            {
            }
        }
        /// <summary>
        /// Sets the same flags as ForceDownloadComplete, but UploadSequence checks the worker's
        /// cancellation rather than these flags, and an exception from Ping is not caught here.
        /// </summary>
        public void ForceUploadComplete(eFTPFileType FileType, Server.Interfaces.IN2NetworkDevice Device)
        {
            _bOperationRunning = false;
            _bProtectionTimeElapsed = true;
            UploadComplete(FileType, Device);
            Device.Ping(250);
        }
        /// <summary>
        /// Reads the command-2 record under the upload base and converts the answer with
        /// Utils.ConvertByteArrayToUInt32, passing 4; any exception yields 0.
        /// </summary>
        public uint GetAreaSize(eFTPFileType FileType,Server.Interfaces.IN2NetworkDevice Device)
        {
            uint RetVal;
            ushort TxrecNum = FTP_AssembleRecordNumber(UPLOAD_BASE_RECORD, FileType, 2);

            try
            {
                byte[] answer = Device.UploadRecord(TxrecNum);
                RetVal = Utils.ConvertByteArrayToUInt32(ref answer, 4);
            }
            catch
            {
                RetVal = 0;
            }

            return RetVal;
        }
        #endregion

        #region Private Methods
        /****************************************************************************************
         *  DownloadRequest prepares the controller for the download of a file.
         *  FileType  ...  is the filetype of the file which should be downloaded
         ****************************************************************************************/
        private bool DownloadRequest(eFTPFileType FileType, Server.Interfaces.IN2NetworkDevice Device)
        {
            Server.N2DeviceStatus DevState;
            byte b;
            try
            {
                // The idle switch is skipped if the device is already idle. Otherwise the status
                // is polled every 250 ms until it reports IDLE, the two-minute timer fires, or a
                // Force call clears the running flag.
                if (Server.N2DeviceStatus.eRunMode.IDLE != Device.Status.RunMode)
                {
					// Set Operation Mode from device to idle
                    if (NetworkUtils.SendChangeOperationMode(Device, eOperationMode.Idle))
                    {
                        StartProtectionTimer(PROTECTION_TIME);
                        do
                        {
                            DevState = Device.ReadStatus();
                            Thread.Sleep(250);
                            if (!_bOperationRunning)
                            {
                                KillProtectionTimer();
                                return false;
                            }
                        } while (DevState.RunMode != Server.N2DeviceStatus.eRunMode.IDLE && !_bProtectionTimeElapsed);
                        KillProtectionTimer();
                    }
                    else
                    {
                        return false;
                    }
                }
                // If the idle wait ended by timeout, no erase is sent and the method falls through
                // to return false.
                if (!_bProtectionTimeElapsed)
                {
					// Erase File on device
                    if(SendEraseFile(Device, FileType))
                    {
						// Wait until Erasing File done
                        StartProtectionTimer(PROTECTION_TIME);
                        do
                        {
                            // The loop continues while the ErasingBusy bit (8) is set: status 0x08
                            // keeps waiting, 0x00 ends it.
                            SendFileStatusRequest(Device, FileType, out b);
                            Thread.Sleep(250);
                            if (!_bOperationRunning)
                            {
                                KillProtectionTimer();
                                return false;
                            }
                        } while(!_bProtectionTimeElapsed && ((b & (byte)eFTP_FileStatus.ErasingBusy) != 0x00));
                        // The download goes on only if the wait did not time out and neither
                        // FilePresent nor SpaceCorrupt is set; for example, status 0x01 or 0x02
                        // leads to false.
                        KillProtectionTimer();
                        
						// File erased on device -> start download procedure
                        if (!_bProtectionTimeElapsed && (b & (byte)eFTP_FileStatus.FilePresent) == 0 && (b & (byte)eFTP_FileStatus.SpaceCorrupt) == 0)
                        {
                            // Perform Blank Check
                            if(SendBlankCheck(Device, FileType))
                            {
                                // Send Download Request
                                if (SendDownloadRequest(Device, FileType))
                                {
                                    return true;
                                }
                            }
                        }
                    }                    
                }

               
            }
            catch (N2Exception dfe)
            {
                // Rethrown as a new N2Exception that keeps only the nack flag; any other exception
                // becomes a non-nack N2Exception, which Download maps to DeviceHasNoReplied.
                throw new N2Exception(dfe.IS_NackCode);
            }
            catch
            {
                throw new N2Exception(false);
            }
            finally
            {
                // The null check is needed because KillProtectionTimer dereferences the timer, and
                // the normal paths have already disposed of it and set it to null.
                if (_ProtectionTimer != null)
                {
                    KillProtectionTimer();
                }
            }
            return false;
        
        }
        /****************************************************************************************
        *  DownloadSequence sends the content of the file record by record.
        ****************************************************************************************/
        private bool DownloadSequence(eFTPFileType FileType, byte[] ByteStream, Server.Interfaces.IN2NetworkDevice Device)
        {
            // Variables
            ushort OptRecLength = _RecordLength;
            // The record count rounds up: 300 bytes with 128-byte records give 2 full records plus
            // 44 bytes, so three records at offsets 0, 128 and 256, the last one 44 bytes long.
            int NumOfRecords = ByteStream.Length / OptRecLength;

            ushort RemainingBytes = (ushort)(ByteStream.Length % OptRecLength);
            if (RemainingBytes != 0)
            {
                NumOfRecords++;
            }
            // Each record's share of 100; with three records every callback receives about 33.3.
            float PercentageDone = (float)100/NumOfRecords ;
            uint DwnldByteStreamCnt = 0;
            bool LastRec = false;
            // All data records go to the command-1 record number; the offset in each header tells
            // the device where its payload belongs.
            ushort RecNum = FTP_AssembleRecordNumber(_BaseRecord, FileType, 1);

            for (int actRec = 0; actRec < NumOfRecords; actRec++)
            {
                // Only the last record is flagged to DownloadRecord, and only that record is
                // shortened to the remainder.
                if (actRec == (NumOfRecords - 1))
                {
                    LastRec = true;
                    if (RemainingBytes != 0)
                    {
                        OptRecLength = RemainingBytes;
                    }
                }
                // assemble message
                byte[] txBabRaw = new byte[DOWNLOAD_MSG_HEAD_SIZE + OptRecLength];
                // Byte 0 is zero and bytes 1 to 3 hold the offset, high byte first, the layout
                // JoinUploadMessages parses; offsets above 0xFFFFFF do not fit in this header.
                txBabRaw[0] = 0x00;
                txBabRaw[1] = (byte)((DwnldByteStreamCnt >> 16) & 0xFF);
                txBabRaw[2] = (byte)((DwnldByteStreamCnt >> 8) & 0xFF);
                txBabRaw[3] = (byte)(DwnldByteStreamCnt & 0xFF);
                System.Array.Copy(ByteStream, DwnldByteStreamCnt, txBabRaw, DOWNLOAD_MSG_HEAD_SIZE, OptRecLength);
                try
                {
                    // Checked before every send, so ForceDownloadComplete stops the sequence
                    // between records.
                    if(!_bOperationRunning)
                    {
                        return false;
                    }
                    Device.DownloadRecord(RecNum, txBabRaw, LastRec);
                    if (_NotifyProgressBarUpdate != null)
                    {
                        _NotifyProgressBarUpdate(PercentageDone);
                    }

                }
                catch (N2Exception ngde)
                {
                    throw new N2Exception(ngde.IS_NackCode);
                }
                catch
                {
                    throw new N2Exception(false);
                }

                // The offset advances by the bytes just sent, so the next header points directly
                // behind them.
                DwnldByteStreamCnt += OptRecLength;
            }
            return true;
        }
        /****************************************************************************************
        *  DownloadComplete is the final procedure after downloading the record-sequence
        *  ... it sends the complete-command and, if asked, sends the device to init.
        ****************************************************************************************/

        private bool DownloadComplete(eFTPFileType FileType, Server.Interfaces.IN2NetworkDevice Device, bool SendDeviceToInit)
        {
            try
            {
                // SendDownloadComplete catches its own errors, so a failed send returns false here
                // instead of throwing; the result of the mode change to Initialize is not checked.
                if (SendDownloadComplete(Device, FileType))
                {
                    if (SendDeviceToInit)
                    {
                        NetworkUtils.SendChangeOperationMode(Device, eOperationMode.Initialize);
                    }
                    return true;
                }
            }
            catch (N2Exception dfe)
            {
                throw new N2Exception(dfe.IS_NackCode);
            }
            catch
            {
                throw new N2Exception(false);
            }
            return false;
        }
        #endregion

        #region helperroutines
        
        private bool SendDownloadRequest(Server.Interfaces.IN2NetworkDevice Device , eFTPFileType FileType)
        {
            // Control records use command 2 under _BaseRecord, like erase, blank check and status.
            ushort recnum = FTP_AssembleRecordNumber(_BaseRecord, FileType, 2);
            byte[] cmd = new byte[1];
            cmd[0]=Convert.ToByte(eFTP_RequestType.DownloadRequest);
            try
            {
                Device.DownloadRecord(recnum, cmd,true);
                return true;
            }
            catch
            {
                return false;
            }
        }

        private bool SendDownloadComplete(Server.Interfaces.IN2NetworkDevice Device , eFTPFileType FileType) 
        {
            ushort recnum = FTP_AssembleRecordNumber(_BaseRecord, FileType, 2);
            byte[] cmd = new byte[1];
            cmd[0] = Convert.ToByte(eFTP_RequestType.DownloadComplete);
            try
            {
                Device.DownloadRecord(recnum, cmd, true);
                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Sent under UPLOAD_BASE_RECORD with the two-argument DownloadRecord overload, as are the
        /// select and upload-complete records.
        /// </summary>
        private bool UploadRequest(eFTPFileType FileType, Server.Interfaces.IN2NetworkDevice Device)
        {
            ushort recnum = FTP_AssembleRecordNumber(UPLOAD_BASE_RECORD, FileType, 2);
            byte[] cmd = new byte[1];
            cmd[0] = Convert.ToByte(eFTP_RequestType.UploadRequest);
            try
            {
                Device.DownloadRecord(recnum, cmd);
                return true;
            }
            catch
            {
                return false;
            }
        }
        private bool SelectFileToUpload(eFTPFileType FileType, eJalberioFileTypeID FileID, Server.Interfaces.IN2NetworkDevice Device)
        {
            bool RetVal;
            // Only zipped areas need a file selected, by writing the file ID to the command-3
            // record; other file types pass straight through as true.
            if (FileType == eFTPFileType.ZippedArea)
            {
                ushort recnum = FTP_AssembleRecordNumber(UPLOAD_BASE_RECORD, FileType, 3);
                byte[] cmd = new byte[1];
                cmd[0] = (byte)FileID;
                try
                {
                    Device.DownloadRecord(recnum, cmd);
                    RetVal = true;
                }
                catch
                {
                    RetVal = false;
                }
            }
            else
            {
                RetVal = true;
            }
            return(RetVal);
        }
        /// <summary>
        /// Reads records until the device reports the last one, adding each raw record, header
        /// included, to the list; the command-1 and command-0 record numbers are both passed to
        /// UploadRecord.
        /// </summary>
        private bool UploadSequence(eFTPFileType FileType, Server.Interfaces.IN2NetworkDevice Device, ref List<byte[]> ByteArrayList)
        {
            ushort TxrecNum = FTP_AssembleRecordNumber(UPLOAD_BASE_RECORD, FileType, 1);
            ushort RepeatCommand = FTP_AssembleRecordNumber(UPLOAD_BASE_RECORD, FileType, 0);
            float PercentageDone = 0.0F;
            bool RecordComplete;
            byte[] RxByteArray = null;
            int CheckCnt = 0;
            
            do
            {
                try
                {
                    // A null worker makes this check throw, and the catch reports that as failure,
                    // so an upload needs the two-argument constructor.
                    if (_ReferencedWorker.CancellationPending) // Cancel button pressed
                    {
                        return false;
                    }
                    RxByteArray =  Device.UploadRecord(TxrecNum, RepeatCommand, out RecordComplete);
                    if (RxByteArray != null)
                    {
                        // Example: a first record of 132 bytes and a 1024-byte file give (132 - 4)
                        // * 100 / 1024 = 12.5 per record.
                        if (PercentageDone == 0.0F)
                        {
                           PercentageDone = ((RxByteArray.Length - DOWNLOAD_MSG_HEAD_SIZE) * 100F) / (float)_FileSize; // takes the data size from the 1. packet for the progress bar calculation, eventuel changed because packets different in size
                        }
                        ByteArrayList.Add(RxByteArray);
                        if (_NotifyProgressBarUpdate != null)
                        {
                            _NotifyProgressBarUpdate(PercentageDone);
                            CheckCnt++;
                        }
                    }
                    else
                    {
                        // A null record ends the upload as failed, and so does any exception from
                        // the device.
                        return false;
                    }
                }
                catch
                {
                    return false;
                }
            } while (!RecordComplete);
            
            return true;
        }
        private bool UploadComplete(eFTPFileType FileType, Server.Interfaces.IN2NetworkDevice Device)
        {
            ushort recnum = FTP_AssembleRecordNumber(UPLOAD_BASE_RECORD, FileType, 2);
            byte[] cmd = new byte[1];
            cmd[0] = Convert.ToByte(eFTP_RequestType.UploadComplete);
            try
            {
                Device.DownloadRecord(recnum, cmd);
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Sums the payload lengths (record length minus the 4-byte header), then copies the
        /// payloads in list order, accepting a record only if its header offset equals the bytes
        /// joined so far; 128-byte payloads must carry offsets 0, 128, 256 and so on. A gap, repeat
        /// or reordering returns null, which Upload reports as RecordAssemblingError.
        /// </summary>
        private byte[] JoinUploadMessages(ref List<byte[]> ByteArrayList)
        {
            byte[] RxByteS = null;
            int RetVal_DataLength = 0;
            int i;
            for (i = 0; i < ByteArrayList.Count; i++)
            {
                RetVal_DataLength += ByteArrayList[i].Length - DOWNLOAD_MSG_HEAD_SIZE;
            }
            RxByteS = new byte[RetVal_DataLength];

            int RetValStreamPosition = 0;
            uint ExpectedByteStreamOffSet=0; // offset of the next expected message.
            uint ByteStreamOffSet = 0;

            for (int dataIndex = 0; dataIndex < ByteArrayList.Count; dataIndex++)
            {
                ByteStreamOffSet = (uint)(ByteArrayList[dataIndex][1] * 65536);
                ByteStreamOffSet += (uint)(ByteArrayList[dataIndex][2] * 256);
                ByteStreamOffSet += (uint)(ByteArrayList[dataIndex][3]);
                
                if (ByteStreamOffSet == ExpectedByteStreamOffSet) // so all received package are complete, join together ,in right sequence, else error !
                {
                    int len = ByteArrayList[dataIndex].Length - DOWNLOAD_MSG_HEAD_SIZE;
                    System.Array.Copy(ByteArrayList[dataIndex], DOWNLOAD_MSG_HEAD_SIZE, RxByteS, RetValStreamPosition, len);
                    RetValStreamPosition = RetValStreamPosition + len;
                    ExpectedByteStreamOffSet = ExpectedByteStreamOffSet + (uint)len;
                }
                else
                {
                    //Error
                    return null;
                }
            }          
            return RxByteS;
        }
        /// <summary>
        /// Resets the timeout flag and starts a one-shot timer that calls TimeOutProtection on a
        /// thread-pool thread after Time milliseconds.
        /// </summary>
        private void StartProtectionTimer(int Time)
        {
            _bProtectionTimeElapsed = false;
            TimerCallback TimerDelegate = new TimerCallback(TimeOutProtection);
            _ProtectionTimer = new System.Threading.Timer(TimerDelegate, null, Time, 0); //0 for single run
        }
        /// <summary>
        /// Requires an active timer; callers that may hold a null timer must check first.
        /// </summary>
        private void KillProtectionTimer()
        {
            _ProtectionTimer.Dispose();
            _ProtectionTimer = null;
        }
        private void TimeOutProtection(object stateInfo)
        {
           _bProtectionTimeElapsed = true;
        }

        /// <summary>
        /// ORs the file type, shifted left by two bits, and the command into the base; e.g. base
        /// 0xA000, file type 3 and command 2 give 0xA000 | 0x0C | 0x02 = 0xA00E. A command above 3
        /// would overlap the file-type bits.
        /// </summary>
        private ushort FTP_AssembleRecordNumber(ushort BaseRecord, eFTPFileType FileType, ushort Command)
        {
            ushort RecNum = BaseRecord;
            ushort tmp = (ushort)FileType;
            tmp *= 4;
            RecNum |= tmp;
            RecNum |= Command;
            return RecNum;
        }

        /// <summary>
        /// Upload is allowed only in WORKING run mode; FileType and FileID do not affect the
        /// result.
        /// </summary>
        private bool IsUploadAllowed(eFTPFileType FileType, eJalberioFileTypeID FileID, Server.Interfaces.IN2NetworkDevice Device)
        {
            if (Device.Status.RunMode == Server.N2DeviceStatus.eRunMode.WORKING)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        #endregion
    }
}
