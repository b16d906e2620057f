/*
 * Downloads an application byte stream and a packed area of extra files to an N2 device through
 * FTP_Helper, reporting progress through a BackgroundWorker and status through events. Begin runs
 * on the worker thread. It packs the extra streams into one area with a header and a descriptor
 * table, checks the area against the device family's size limit, and sends the byte code and then
 * the area. On success it switches the device to Initialize mode and, on RS485, polls until the
 * device restarts. Cancel sets the shared cancel and running flags that Begin and the polling loop
 * check. FTP_Helper progress is scaled per file so that both downloads together fill one 0–100
 * bar.
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Collections.Generic;

using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public class FTPApplicationDownloadProcedure : IApplicationDownloadProcedure
    {
        private enum eDeviceDownloadStatus
        {
            DownloadOperationOK,
            DownloadOperationFailed
        };

        /// <summary>
        /// Five minutes in milliseconds, used as the limit for the RS485 restart poll.
        /// </summary>
        private const int PROTECTION_TIME = 300000;
        private const int NUM_RETRIES = 150;
        /// <summary>
        /// Pause in milliseconds between device status reads in the polling loop.
        /// </summary>
        private const int RETRY_TIMEOUT = 250;
        
        /* JALBERIO FILE SYSTEM */
        private const int FTP_FS_HEADER_SIZE = 12;
        /// <summary>
        /// Matches the 10 bytes that JalberioFileDescriptor.Serialize produces.
        /// </summary>
        private const int FTP_FS_FILE_DESCRIPTOR_SIZE = 10;

        /// <summary>
        /// Header layout: a 2-byte checksum at 0, a 4-byte total size at 2, a 4-byte application ID
        /// at 6, a version byte at 10 and a file count at 11, filling FTP_FS_HEADER_SIZE exactly.
        /// </summary>
        private const int FTP_FS_HEADER_CHECKSUM_POS = 0;
        private const int FTP_FS_HEADER_BLOCKSIZE_POS = 2;
        private const int FTP_FS_HEADER_APPID_POS = 6;
        private const int FTP_FS_HEADER_VERSION_POS = 10;
        private const int FTP_FS_HEADER_NFILES_POS = 11;

        /// <summary>
        /// Three minutes in milliseconds, slept after a null-modem device is told to initialize,
        /// since no status polling is done on that medium.
        /// </summary>
        private const int DIRECT_CONN_WAIT_TIME = 180000;

        /// <summary>
        /// Set once both downloads have ended, and from then on Cancel no longer forces FTP_Helper
        /// to complete a transfer.
        /// </summary>
        private bool _OperationCompleted = false;
        /// <summary>
        /// Cleared by Cancel; the restart polling loop returns false as soon as it sees this false.
        /// </summary>
        private bool _bOperationRunning = false;
        /// <summary>
        /// The byte code's and the files area's shares of the total bytes, as fractions of 1, which
        /// weight the progress callbacks.
        /// </summary>
        private float _fAppMultiplier = 0.0f;
        private float _fZipMultiplier = 0.0f;
        /// <summary>
        /// Running progress percentage; it accumulates across both files and is reset at the start
        /// of each download run.
        /// </summary>
        private float _fProgressValue = 0.0f;
        private FTP_Helper _SeqDownload = null;
        /// <summary>
        /// Kept so that Cancel, which may run on another thread, can mark the worker's result as
        /// cancelled.
        /// </summary>
        private DoWorkEventArgs _e = null;
        private BackgroundWorker _ReferencedWorker = null;
        private N2Device _CurrentDevice = null;
        /// <summary>
        /// Tells the progress callback which multiplier to apply, and tells ForceDownloadComplete
        /// which transfer to end.
        /// </summary>
        private eFTPFileType _CurrentFileType;

        /// <summary>
        /// Written by the timer's thread-pool callback and read by the polling loop.
        /// </summary>
        private bool _TimerProtectionElapsed = false;
        private System.Threading.Timer _ProtectionTimer = null;
        public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;

        /// <summary>
        /// Returns true only when the downloads succeed and the device has been sent the Initialize
        /// mode. A cancel before start, a wrong argument type, an oversized area or any failed step
        /// returns false.
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            FTPApplicationDownloadProcedureParams FTPAppDownloadParams;
            UInt32 ApplicationID = 0;
            _e = e;
            _ReferencedWorker = worker;

            // A cancel requested before start sets the cancel flag and returns false without
            // raising any status event.
            if (_ReferencedWorker.CancellationPending)
            {
                _e.Cancel = true;
            }
            else
            {
                _OperationCompleted = false;
                _bOperationRunning = true;
                _ReferencedWorker = worker;
                eDownloadingResult Result;
                if (e.Argument is FTPApplicationDownloadProcedureParams)
                {
                    FTPAppDownloadParams = (FTPApplicationDownloadProcedureParams)e.Argument;
                    
                    _CurrentDevice = FTPAppDownloadParams.FXDevice;

                    /* BEGIN DOWNLOADING PROCEDURE */
                    byte[] tmpbyteStream = FTPAppDownloadParams.ApplicationByteStream;
                    // The application ID read here is written into the files area header.
                    ApplicationID = Utils.GetApplicationID(ref tmpbyteStream);
                    byte[] FilesArea = CreateFilesArea(ApplicationID, FTPAppDownloadParams.StreamsToDownload) ?? new byte[0];

                    // The packed area must fit the file system size allowed for this device
                    // family, or nothing is sent.
                    if (FilesArea.Length > Utils.GetResxMaxFileSystemDimension(_CurrentDevice.FamilyID))
                    {
                        Result = eDownloadingResult.FileSystemTooBig;
                    }
                    else
                    {
                        _fProgressValue = 0.0f;
                        // Worked example: a 3000-byte application and a 1000-byte area give
                        // 100/4000 = 0.025, so _fAppMultiplier = 0.75 and _fZipMultiplier = 0.25.
                        // If each file's callback values add up to 100, the application
                        // contributes 75 and the area 25.
                        float fTotalStreamsLengths = FTPAppDownloadParams.ApplicationByteStream.Length + FilesArea.Length;
                        float fProgressElementMultiplier = 100.0F / fTotalStreamsLengths;
                        _fAppMultiplier = (fProgressElementMultiplier * FTPAppDownloadParams.ApplicationByteStream.Length) / 100;
                        _fZipMultiplier = (fProgressElementMultiplier * FilesArea.Length) / 100;

                        _SeqDownload = new FTP_Helper(new FTP_Helper.ProgressBarUpdateCallBack(ProgressBarStatusCallback), _ReferencedWorker);
                        _CurrentFileType = eFTPFileType.ApplicationByteCode;
                        SendOperationStatusEvent(eDownloadingResult.DownloadAppByteStreamRequest);

                        Result = _SeqDownload.Download(_CurrentFileType, FTPAppDownloadParams.ApplicationByteStream, _CurrentDevice.N2NetworkDevice, false);

                        if (Result == eDownloadingResult.DownloadOperationOK)
                        {
                            // An empty StreamsToDownload makes CreateFilesArea return null, which
                            // is taken here as an empty area and reported as NotHandledError. Any
                            // area it does return is non-empty.
                            if (FilesArea.Length > 0x00)
                            {
                                _CurrentFileType = eFTPFileType.ZippedArea;
                                SendOperationStatusEvent(eDownloadingResult.DownloadFileRequest);
                                Result = _SeqDownload.Download(_CurrentFileType, FilesArea, _CurrentDevice.N2NetworkDevice, false);
                            }
                            else
                            {
                                Result = eDownloadingResult.NotHandledError;
                            }
                        }
                    }
                }
                else
                {
                    Result = eDownloadingResult.NotHandledError;
                }

                // Set before the outcome is examined, so a later Cancel does not force-complete a
                // transfer that has already finished.
                _OperationCompleted = true;

                // A cancel requested during the downloads turns any result, a successful one
                // included, into DownloadStopped.
                if (_e.Cancel == false)
                {
                    worker.ReportProgress(100);
                }
                else
                {
                    Result = eDownloadingResult.DownloadStopped;
                }

                switch (Result)
                {
                    // The one branch that returns true. The device is always told to initialize,
                    // but only on RS485 is its restart confirmed.
                    case eDownloadingResult.DownloadOperationOK:
                    SendOperationStatusEvent(eDownloadingResult.DeviceRestarting);

                        switch(_CurrentDevice.N2NetworkDevice.PhysicalMedium)
                        {
                            case N2PhysicalMedium.N2oRS485:
                                // Success is reported only if the mode change is accepted and the
                                // device shows a restart within PROTECTION_TIME. Either way, a
                                // device status event follows.
                                if (NetworkUtils.SendChangeOperationMode(_CurrentDevice.N2NetworkDevice, eOperationMode.Initialize) && _WaitForDeviceRestarting(_CurrentDevice.N2NetworkDevice, PROTECTION_TIME))
                                {
                                    SendOperationStatusEvent(eDownloadingResult.DownloadOperationOK);
                                }
                                else
                                {
                                    SendOperationStatusEvent(eDownloadingResult.DownloadCompleteFailed);
                                }
                                SendDeviceUpdateStatusEvent();
                                break;
                            // A null-modem link is not polled. After a fixed three-minute wait,
                            // success is reported whatever the device did.
                            case N2PhysicalMedium.N2oNullModem:
                                NetworkUtils.SendChangeOperationMode(_CurrentDevice.N2NetworkDevice, eOperationMode.Initialize);
                                Thread.Sleep(DIRECT_CONN_WAIT_TIME);
                                SendOperationStatusEvent(eDownloadingResult.DownloadOperationOK);
                                break;
                            default:
                                NetworkUtils.SendChangeOperationMode(_CurrentDevice.N2NetworkDevice, eOperationMode.Initialize);
                                SendOperationStatusEvent(eDownloadingResult.DownloadOperationOK);
                                break;
                        }
                    return true;
                    // Besides the status event, the device is reported as offline to
                    // DeviceOfflineEvent subscribers.
                    case eDownloadingResult.DeviceHasNoReplied:
                        SendOperationStatusEvent(Result);
                        DeviceOfflineEvent(this);
                        break;
                    default:
                        SendOperationStatusEvent(Result);
                        break;
                }
            }
            
            return false;

        }

        /// <summary>
        /// Must be called after Begin, which sets _e. It only forces FTP_Helper to end a transfer
        /// while a download is still under way.
        /// </summary>
        public void Cancel()
        {
            _e.Cancel = true;
            _bOperationRunning = false;

            if ((_SeqDownload != null) && (_OperationCompleted == false))
            {
                _SeqDownload.ForceDownloadComplete(_CurrentFileType, _CurrentDevice.N2NetworkDevice);
            }
        }


        private void SendOperationStatusEvent(eDownloadingResult DownloadResult)
        {
            if (DataReceivedEvent != null)
            {
                // For an application download procedure, the Parameter is directly the Download Result
                OperationStatusEventArgs ea = new OperationStatusEventArgs(ProcedureType.ApplicationDownload, DownloadResult);
                DataReceivedEvent(this, ea);
            }
        }

        /// <summary>
        /// Refreshes the device's status and then raises a DevicePolling event that carries that
        /// status. A failure in ChangedStatus is ignored, so the event is still sent.
        /// </summary>
        private void SendDeviceUpdateStatusEvent()
        {
            if (DataReceivedEvent != null)
            {
                try
                {
                    _CurrentDevice.N2NetworkDevice.ChangedStatus();  // Force update on Device Status
                }
                catch
                {
                }

                // For a DevicePolling procedure, the Parameter is the Device Status:
                OperationStatusEventArgs ea = new OperationStatusEventArgs(ProcedureType.DevicePolling, _CurrentDevice.N2NetworkDevice.Status);
                DataReceivedEvent(this, ea);
            }
        }

        // As this .dll implementes a FTP downloading method, the chosen package dispatching method is to incorporate all the files
        // so that they are sent all at once. CreateFilesArea takes care of this.
        private byte[] CreateFilesArea(uint ApplicationID, List<KeyValuePair<eJalberioFileTypeID, byte[]>> StreamsToDownload)
        {
            byte[] FilesArea = null;
            uint FileSystemContent = 0;
            List<JalberioFileDescriptor> AllFilesList = new List<JalberioFileDescriptor>();
            JalberioFileDescriptor JalberioFileDesc;
            foreach (KeyValuePair<eJalberioFileTypeID, byte[]> FileStreamAndID in StreamsToDownload)
            {
                JalberioFileDesc = new JalberioFileDescriptor();
                JalberioFileDesc.FieldID = (byte)FileStreamAndID.Key;
                JalberioFileDesc.ByteStream = FileStreamAndID.Value;
                AllFilesList.Add(JalberioFileDesc);
                // Total payload bytes, which together with the header and descriptors sets the
                // area size.
                FileSystemContent = FileSystemContent + (uint)FileStreamAndID.Value.Length;
            }

            if (StreamsToDownload.Count > 0)
            {
                uint FileDescriptorOffset = (uint)(FTP_FS_HEADER_SIZE + (FTP_FS_FILE_DESCRIPTOR_SIZE * StreamsToDownload.Count));
                uint HeaderCounter = FTP_FS_HEADER_SIZE;
                uint FileOffset = FileDescriptorOffset;
                uint FilesAreaSize = (uint)(FileDescriptorOffset + FileSystemContent);
                FilesArea = new byte[FilesAreaSize];

                foreach (JalberioFileDescriptor FileDescriptor in AllFilesList)
                {
                    if (FileDescriptor != null)
                    {
                        // The offset has to be set before Serialize, so that the descriptor
                        // records where its data was copied.
                        FileDescriptor.Offset = FileOffset;
                        Array.Copy(FileDescriptor.ByteStream, 0, FilesArea, FileOffset, FileDescriptor.ByteStream.Length);
                        byte[] TmpBuffer = FileDescriptor.Serialize();
                        Array.Copy(TmpBuffer, 0, FilesArea, HeaderCounter, TmpBuffer.Length);
                        HeaderCounter = HeaderCounter + FTP_FS_FILE_DESCRIPTOR_SIZE;
                        FileOffset = FileOffset + (uint)FileDescriptor.ByteStream.Length;
                    }
                }
                /* Header */
                FilesArea[FTP_FS_HEADER_BLOCKSIZE_POS] = (byte)((FilesAreaSize & 0xFF000000) >> 24);
                FilesArea[FTP_FS_HEADER_BLOCKSIZE_POS + 1] = (byte)((FilesAreaSize & 0x00FF0000) >> 16);
                FilesArea[FTP_FS_HEADER_BLOCKSIZE_POS + 2] = (byte)((FilesAreaSize & 0x0000FF00) >> 8);
                FilesArea[FTP_FS_HEADER_BLOCKSIZE_POS + 3] = (byte)(FilesAreaSize & 0x000000FF);
                // Application ID, also written big-endian.
                FilesArea[FTP_FS_HEADER_APPID_POS] = (byte)((ApplicationID & 0xFF000000) >> 24);
                FilesArea[FTP_FS_HEADER_APPID_POS + 1] = (byte)((ApplicationID & 0x00FF0000) >> 16);
                FilesArea[FTP_FS_HEADER_APPID_POS + 2] = (byte)((ApplicationID & 0x0000FF00) >> 8);
                FilesArea[FTP_FS_HEADER_APPID_POS + 3] = (byte)(ApplicationID & 0x000000FF);
                FilesArea[FTP_FS_HEADER_VERSION_POS] = (byte)0x00;
                // Stored as a single byte, so a count above 255 keeps only its low byte.
                FilesArea[FTP_FS_HEADER_NFILES_POS] = (byte)StreamsToDownload.Count;
                // The checksum is the sum of every byte modulo 256, taken while bytes 0 and 1 are
                // still zero. The high checksum byte therefore always ends up 0. Example: bytes
                // 0x80 and 0x90 sum to 0x110, which masks to 0x10.
                int CheckSum = 0;
                for (int i = 0; (i < FilesArea.Length); i++)
                {
                    CheckSum = CheckSum + (int)FilesArea[i];
                    CheckSum = CheckSum & 0x000000FF;
                }
                FilesArea[FTP_FS_HEADER_CHECKSUM_POS] = (byte)((CheckSum & 0xFF00) >> 8);
                FilesArea[FTP_FS_HEADER_CHECKSUM_POS + 1] = (byte)(CheckSum & 0x00FF);
            }

            return FilesArea;
        }

        /// <summary>
        /// Adds the reported value, weighted by the current file's multiplier, to the running total
        /// and reports it capped at 100. Example: a value of 10 during the byte code with
        /// multiplier 0.75 adds 7.5. Nothing is reported once a cancel is pending.
        /// </summary>
        private void ProgressBarStatusCallback(float fValue)
        {
            switch (_CurrentFileType)
            {
                case eFTPFileType.ApplicationByteCode:
                    _fProgressValue = _fProgressValue + (fValue * _fAppMultiplier);
                    break;
                case eFTPFileType.ZippedArea:
                    _fProgressValue = _fProgressValue + (fValue * _fZipMultiplier);
                    break;
                default:
                    break;
            }
            int ProgressBarValue = (int)_fProgressValue;
            if(ProgressBarValue > 100 )
            {
                ProgressBarValue = 100;
            }
            if (_ReferencedWorker.CancellationPending == false)
            {
                _ReferencedWorker.ReportProgress(ProgressBarValue);
            }
        }

        /// <summary>
        /// Fired once by the one-shot timer to end the polling loop.
        /// </summary>
        private void _TimeOutProtectionCallBack(Object stateInfo)
        {
            _TimerProtectionElapsed = true;
        }
        private void _StartProtectionTimer(int Time)
        {
            _TimerProtectionElapsed = false;
            TimerCallback TimerDelegate = new TimerCallback(_TimeOutProtectionCallBack);
            // A period of 0 makes the timer fire only once, after Time milliseconds.
            _ProtectionTimer = new System.Threading.Timer(TimerDelegate, null, Time, 0);
        }
        /// <summary>
        /// Must follow _StartProtectionTimer, because it disposes the timer created there.
        /// </summary>
        private void _KillProtectionTimer()
        {
            _ProtectionTimer.Dispose();
            _ProtectionTimer = null;
        }
        private bool _WaitForDeviceReady(IN2NetworkDevice Device, int WaitTimeOut)
        {
            // Wait for the change of operation mode to take effect
            Thread.Sleep(2000);
            _StartProtectionTimer(WaitTimeOut);
            N2DeviceStatus PingResult = new N2DeviceStatus();
            do
            {
                try
                {
                    PingResult = Device.ReadStatus();
                }
                catch
                {
                }
                Thread.Sleep(RETRY_TIMEOUT);
                if (_bOperationRunning == false)
                {
                    _KillProtectionTimer();
                    return false;
                }
            }
            while ((PingResult.RunMode == N2DeviceStatus.eRunMode.IDLE) && (_TimerProtectionElapsed == false));
            _KillProtectionTimer();
            if((_TimerProtectionElapsed == false) && (PingResult.RunMode != N2DeviceStatus.eRunMode.IDLE))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Reads the device status every RETRY_TIMEOUT ms. A failed read is ignored and the last
        /// status is kept. Returns true once the device is WORKING, or IDLE with its error flag
        /// set. Returns false when the timer elapses or the operation is cancelled, and stops the
        /// timer on every path.
        /// </summary>
        private bool _WaitForDeviceRestarting(IN2NetworkDevice Device, int WaitTimeOut)
        {
            _StartProtectionTimer(WaitTimeOut);
            N2DeviceStatus PingResult = new N2DeviceStatus();
            do
            {
                try
                {
                    PingResult = Device.ReadStatus();
                }
                catch
                {
                }
                Thread.Sleep(RETRY_TIMEOUT);
                if (_bOperationRunning == false)
                {
                    _KillProtectionTimer();
                    return false;
                }
                if ((PingResult.RunMode == N2DeviceStatus.eRunMode.WORKING) || ((PingResult.RunMode == N2DeviceStatus.eRunMode.IDLE) && (PingResult.ErrorFlag == true)))
                {
                    _KillProtectionTimer();
                    return true;
                }
            }
            while (_TimerProtectionElapsed == false);
            _KillProtectionTimer();
            return false;
        }
    }

    /// <summary>
    /// Holds one 10-byte entry of the files area's descriptor table: the file type ID, its data
    /// length and its offset within the area.
    /// </summary>
    public class JalberioFileDescriptor
    {
        private byte _FieldID = 0;
        private uint _Size = 0;
        private uint _Offset = 0;
        private byte[] _ByteStream = null;

        public byte FieldID
        {
            set { _FieldID = value; }
        }
        public uint Offset
        {
            set { _Offset = value; }
        }
        public byte[] ByteStream
        {
            get { return _ByteStream; }
            set 
            { 
                _ByteStream = value;
                // The size is taken from the stream at assignment, so a stream swapped later gets
                // a matching size.
                _Size = (uint)_ByteStream.Length;
            }
        }
        /// <summary>
        /// Layout: the field ID, an attribute byte that is always 0, a big-endian 4-byte size and a
        /// big-endian 4-byte offset.
        /// </summary>
        public byte[] Serialize()
        {
            byte[] ReturnBytes = {
                                    _FieldID,
                                    0x00,       /* Attributes Field is Empty (RFU) */
                                    (byte)((_Size & 0xFF000000) >> 24),
                                    (byte)((_Size & 0x00FF0000) >> 16),
                                    (byte)((_Size & 0x0000FF00) >> 8),
                                    (byte)(_Size & 0x000000FF),
                                    (byte)((_Offset & 0xFF000000) >> 24),
                                    (byte)((_Offset & 0x00FF0000) >> 16),
                                    (byte)((_Offset & 0x0000FF00) >> 8),
                                    (byte)(_Offset & 0x000000FF),
                                 };
            return ReturnBytes;
        }
    }
}
