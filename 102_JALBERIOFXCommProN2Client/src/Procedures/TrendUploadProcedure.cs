/*
 * Uploads every trend stored on an FX device into one file and can then erase the device's trend
 * buffer. Begin shortens the device's network timeout and reads how many trends exist. For each
 * trend it reads the description record, selects the time range, uploads the samples through
 * FTP_Helper and appends a header plus the raw samples to the destination file. Progress from
 * FTP_Helper is scaled by the trend count before it reaches the worker. Erasing polls the device's
 * file status under a one-minute timer, and the final result goes out as an OperationStatus event.
 */
using System;
using System.IO;
using System.Threading;
using System.ComponentModel;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Class which implements the trend upload procedure.
    /// </summary>
    public class TrendUploadProcedure : ITrendUploadProcedure
    {
        #region CONSTANTS
        private const int PROTECTION_TIME = 60000;		// Assign 1 minute for the trend buffer erasing.
        /// <summary>
        /// Record read by _GetTrendInfo: byte 0 is the trend count, bytes 1 and 2 are buffer
        /// percentages.
        /// </summary>
        private const ushort REC_NUM_TREND_INFO = 58623;
        /// <summary>
        /// Base of the per-trend description records; trend index 2 is read from 0xE402.
        /// </summary>
        private const ushort REC_NUM_BASE_VAR_INFO = 0xE400;
        /// <summary>
        /// Record that receives the trend index and its start and stop timestamps before each
        /// upload.
        /// </summary>
        private const ushort REC_NUM_OPTION_RANGE = 40979;
        /// <summary>
        /// Record whose download starts erasing the trend buffer.
        /// </summary>
        private const ushort REC_NUM_CLEAR_TREND = 55812;
        #endregion
        #region PRIVATE CLASS
        /// <summary>
        /// Decoded description of one trend: bytes 0–3 sample count, 4–7 first timestamp, 8–11 last
        /// timestamp, 12–13 sample period, 14 variable type, 15 the byte exposed as Factor, 16–31
        /// unit tag and 32–63 name tag.
        /// </summary>
        private class TrendVariableInfo
        {
            public enum eTrendVariableType { Analog = 0, Digital = 1 }
            #region PRIVATE_MEMBERS
            private UInt32 _NSamples;
            private UInt32 _FirstSampleTimeStamp;
            private UInt32 _LastSampleTimeStamp;
            private UInt16 _SamplePeroid;
            private byte _VariableType;
            private byte _UomID;
            private byte[] _UomTag;
            private byte[] _VarNameTag;
            #endregion
            #region CONSTRUCTOR
            public TrendVariableInfo(ref byte[] DeviceResponse)
            {
                // A null or empty response leaves every field at zero and both tag arrays null; a
                // response shorter than 64 bytes makes Array.Copy throw.
                if (DeviceResponse != null && DeviceResponse.Length != 0)
                {
                    _NSamples = Utils.ConvertByteArrayToUInt32(ref DeviceResponse, 0);
                    _FirstSampleTimeStamp = Utils.ConvertByteArrayToUInt32(ref DeviceResponse, 4);
                    _LastSampleTimeStamp = Utils.ConvertByteArrayToUInt32(ref DeviceResponse, 8);
                    _SamplePeroid = Utils.ConvertByteArrayToUInt16(ref DeviceResponse, 12);
                    _VariableType = DeviceResponse[14];
                    _UomID = DeviceResponse[15];
                    _UomTag = new byte[16];
                    Array.Copy(DeviceResponse, 16, _UomTag, 0, 16);

                    _VarNameTag = new byte[32];
                    Array.Copy(DeviceResponse, 32, _VarNameTag, 0, 32);
                }
            }
            #endregion
            #region PUBLIC_PROPERTIES
            public UInt32 FirstSampleTimeStamp
            {
                get { return _FirstSampleTimeStamp; }
            }

            public UInt32 LastSampleTimeStamp
            {
                get { return _LastSampleTimeStamp; }
            }

            public eTrendVariableType VariableType
            {
                // Casts the raw byte, so a type other than 0 or 1 gives an enum value that matches
                // neither Analog nor Digital.
                get { return (eTrendVariableType)_VariableType; }
            }
            public UInt32 NumberOfSamples
            {
                get { return _NSamples; }
            }

            public byte[] UomTag
            {
                get { return _UomTag; }
            }

            public byte[] VarNameTag
            {
                get { return _VarNameTag; }
            }

            public byte Factor
            {
                get { return _UomID; }
            }
            #endregion
        }
        #endregion
        #region PRIVATE_MEMBERS

        /// <summary>
        /// Overall progress in percent, accumulated across all trends by ProgressBarStatusCallback.
        /// </summary>
        float _fProgressValue;
        FTP_Helper _SeqUpload;
        BackgroundWorker _ReferencedWorker;
        FxDevice _CurrentDevice;

        DoWorkEventArgs _e;
        /// <summary>
        /// Trend count read from the device, also used as the divisor that scales each trend's
        /// progress.
        /// </summary>
        byte _NTrends;

        private System.Threading.Timer _ProtectionTimer;
        /// <summary>
        /// Set by the timer thread when the erase protection time runs out; polled by _ClearTrend.
        /// </summary>
        private bool _bProtectionTimeElapsed;

        /// <summary>
        /// Timeout forced on the device during the upload; the previous timeout and retry count are
        /// saved in the next two fields and restored in the finally block.
        /// </summary>
        private int _forceTimer = 5000;
        private int _oldTimer;
        private int _oldNRetries;
        #endregion
        #region CONSTRUCTOR
        public TrendUploadProcedure()
        {
        }
        #endregion
        #region PUBLIC CLASSES
        public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;
        #endregion
        #region PUBLIC METHODS
        /// <summary>
        /// Begins the trend upload procedure.
        /// </summary>
        /// <param name="worker">Reference to a BackgroundWorker object.</param>
        /// <param name="e">Procedure's initial parameters object.</param>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            _e = e;
            _ReferencedWorker = worker;

            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return false;
            }

            eUploadingResult TransferResult = eUploadingResult.UploadInfoFailed;

            // Any other argument type leaves the device untouched and reports NotHandledError.
            if (e.Argument is TrendUploadProcedureParms)
            {
                TrendUploadProcedureParms EventParam = (TrendUploadProcedureParms)e.Argument;
                _CurrentDevice = EventParam.Device;
                // Saves the current network parameters so the finally block below can restore them
                // whatever happens during the upload.
                _CurrentDevice.N2NetworkDevice.GetNetworkParameters(out _oldTimer, out _oldNRetries);
                _CurrentDevice.N2NetworkDevice.SetNetworkParameters(_forceTimer, _oldNRetries);
                _fProgressValue = 0;
                byte UsedBufferPerc;
                byte BufferFullLimitPerc;

                // Returns 0 both when the device has no trends and when the info record can't be
                // read, and both cases end as NotHandledError.
                _NTrends = _GetTrendInfo(_CurrentDevice.N2NetworkDevice, out UsedBufferPerc, out BufferFullLimitPerc);

                // FileMode.Create truncates an existing file, so each run replaces the previous
                // output.
                FileStream TrendFile = new FileStream(EventParam.DestinationPath, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite);

                try
                {
                    try
                    {
                        if (_NTrends != 0) // there is some trend
                        {
                            // Created only when trends exist; Cancel and _ClearTrend both use it.
                            _SeqUpload = new FTP_Helper(new FTP_Helper.ProgressBarUpdateCallBack(ProgressBarStatusCallback), _ReferencedWorker);

                            TrendVariableInfo TrendVarInfo = null;

                            #region get trend variable
                            for (int nIdx = 0; nIdx < _NTrends; nIdx++)
                            {
                                if (_GetVariableInfo(_CurrentDevice.N2NetworkDevice, (byte)nIdx, ref TrendVarInfo))
                                {
                                    // Example: an analog trend with 100 samples needs (4 + 4) *
                                    // 100 = 800 bytes, a digital one (4 + 1) * 100 = 500 bytes.
                                    UInt32 SampleDim = 4;	// Date+Time portion of the trend sample byte dimension.
                                    if (TrendVarInfo.VariableType == TrendVariableInfo.eTrendVariableType.Analog)
                                        SampleDim += 4;		// The dimension (expressed in byte) of every sample
                                    else if (TrendVarInfo.VariableType == TrendVariableInfo.eTrendVariableType.Digital)
                                        SampleDim += 1;

                                    UInt32 TrendFilePartLength = SampleDim * TrendVarInfo.NumberOfSamples;
                                    Byte[] TrendValues = new byte[TrendFilePartLength];

                                    // When range selection fails, this trend is skipped without a
                                    // record in the file, and TransferResult keeps the value it
                                    // had from the previous trend.
                                    if (_SelectOptionAndRange(_CurrentDevice.N2NetworkDevice, (byte)nIdx, TrendVarInfo.FirstSampleTimeStamp, TrendVarInfo.LastSampleTimeStamp))
                                    {
                                        TransferResult = _SeqUpload.Upload(eFTPFileType.TrendArea, eJalberioFileTypeID.Application, _CurrentDevice.N2NetworkDevice, ref TrendValues, TrendFilePartLength);
                                        if (TransferResult == eUploadingResult.UploadOperationOK)
                                        {
                                            _AddTrendVariableToFile(TrendFile, ref TrendVarInfo, ref TrendValues);
                                        }
                                        else
                                        {
                                            // Any upload outcome other than OK becomes
                                            // UploadRecordSequenceFailed, and the remaining trends
                                            // are not read.
                                            TransferResult = eUploadingResult.UploadRecordSequenceFailed;
                                            break;	// Stop the trendupload process 
                                        }
                                    }
                                }
                                else
                                {
                                    // A description record that can't be read also stops the loop.
                                    TransferResult = eUploadingResult.UploadInfoFailed;
                                    break;	// Stop the trendupload process 
                                }
                            }
                            #endregion

                            if (TransferResult == eUploadingResult.UploadOperationOK)
                            {
                                // Erasing runs only when the loop ended with an OK result and the
                                // caller asked for it.
                                if (EventParam.ClearBufferEnabled)
                                {
                                    SendOperationStatusEvent(eUploadingResult.ErasingBuffer);
                                    if (_ClearTrend(_CurrentDevice.N2NetworkDevice) != true)
                                    {
                                        // this set the mainProcedure as "Error Deleting recordset of the buffer"
                                        TransferResult = eUploadingResult.ErrorDuringBufferErasing;
                                    }
                                }
                            }
                        }
                        else
                        {
                            TransferResult = eUploadingResult.NotHandledError;
                        }
                    }
                    catch
                    {
                        // Any exception in the upload path becomes NotHandledError; the file is
                        // closed here and again after the finally block.
                        TransferResult = eUploadingResult.NotHandledError;
                        TrendFile.Close();
                    }
                }
                finally
                {
                    // Restores the device's original timeout and retry count, even when the upload
                    // threw.
                    _CurrentDevice.N2NetworkDevice.SetNetworkParameters(_oldTimer, _oldNRetries);
                }
                TrendFile.Close(); // close the file
            }
            else
            {
                TransferResult = eUploadingResult.NotHandledError;
            }

            // A cancel request replaces every other outcome, success included, with UploadStopped.
            if (_e.Cancel)
                TransferResult = eUploadingResult.UploadStopped;

            switch (TransferResult)
            {
                // Only a successful upload returns true; every other path reports its status and
                // returns false.
                case eUploadingResult.UploadOperationOK:
                    {
                        SendOperationStatusEvent(TransferResult);

                        return true;
                    }
                case eUploadingResult.DeviceHasNoReplied:
                    {
                        DeviceOfflineEvent(this);

                        SendOperationStatusEvent(TransferResult);
                        break;
                    }
                default:
                    {
                        SendOperationStatusEvent(TransferResult);
                        break;
                    }
            }

            return false;
        }

        /// <summary>
        /// Sets the flag checked by _ClearTrend's polling loop and at the end of Begin, then tells
        /// FTP_Helper to end the upload in progress.
        /// </summary>
        public void Cancel()
        {
            _e.Cancel = true;
            if(_SeqUpload != null)
                _SeqUpload.ForceUploadComplete(eFTPFileType.TrendArea, _CurrentDevice.N2NetworkDevice);
        }
        #endregion
        #region PRIVATE METHODS
        /// <summary>
        /// Appends one trend record: sample count, sample size, factor byte, unit tag, name tag,
        /// and the raw samples as received.
        /// </summary>
        private void _AddTrendVariableToFile(FileStream trendFile, ref TrendVariableInfo varInfo, ref Byte[] TrendValues)
        {
            byte VarType = 0;
            if (varInfo.VariableType == TrendVariableInfo.eTrendVariableType.Analog)
            {
                // VarType written to the file is the byte size of a sample value, not the enum
                // value.
                VarType = 4;    // Every sample is expressed in FS_Real format; so its dimension is 4.
            }
            else if (varInfo.VariableType == TrendVariableInfo.eTrendVariableType.Digital)
            {
                VarType = 1;   // Every sample is expressed as a digital value; so its dimension is 1.
            }
            // Recomputes the count from the buffer: 800 bytes of analog data give 800 / (4 + 4) =
            // 100 samples. An unrecognised type leaves VarType at 0, so every 4 bytes count as one
            // sample.
            UInt32 NSamples = (UInt32)TrendValues.Length / (UInt32)(4 + VarType);

            /* N samples of the recordset */
            Utils.WriteUInt32ToFileStream(trendFile, NSamples);

            /* Output the Type of Variable */
            trendFile.WriteByte(VarType);

            /* Output the divisor factor */
            trendFile.WriteByte(varInfo.Factor);

            /* Output the tag of the UOM (16 char) followed by the tag of variable name (32 char) */
            Utils.WriteByteArrayToFileStreamAsString(trendFile, varInfo.UomTag);
            Utils.WriteByteArrayToFileStreamAsString(trendFile, varInfo.VarNameTag);

            /* Output the values */
            if (TrendValues != null && TrendValues.Length != 0)
                trendFile.Write(TrendValues, 0, TrendValues.Length);
        }

        /// <summary>
        /// Each reported value is divided by the trend count before being added, so with 4 trends a
        /// report of 20 moves overall progress by 5.
        /// </summary>
        private void ProgressBarStatusCallback(float fValue)
        {
            _fProgressValue += (fValue / _NTrends);
            int percent = (int)_fProgressValue;

            // Caps the reported value at 100, however much the reports add up to.
            if (percent > 100)
                percent = 100;

            // Progress is dropped once cancellation is pending.
            if (!_ReferencedWorker.CancellationPending)
                _ReferencedWorker.ReportProgress(percent);
        }

        #region Send Events To GUI
        private void SendOperationStatusEvent(eUploadingResult UploadResult)
        {
            // With no subscriber, the status is dropped.
            if (DataReceivedEvent != null)
            {
                OperationStatusEventArgs statusEventArg = new OperationStatusEventArgs(ProcedureType.TrendUpload, UploadResult);
                DataReceivedEvent(this, statusEventArg);
            }
        }
        #endregion
        #endregion
        #region FXDEVICE FUNCTIONS

        /*
         * This functions returns the number of trends present on the device
        */
        private byte _GetTrendInfo(IN2NetworkDevice NetDev, out byte UsedBufferPerc, out byte BufferFullLimitPerc)
        {
            bool ProtocolOk;
            byte NTrends = 0;
            UsedBufferPerc = 0;
            BufferFullLimitPerc = 0;

            try
            {
                // Any exception is swallowed, so an unreadable record yields 0 trends and zero
                // percentages.
                byte[] DeviceResponse = NetDev.UploadRecord(REC_NUM_TREND_INFO, out ProtocolOk);
                if (DeviceResponse != null)
                {
                    NTrends = DeviceResponse[0];
                    UsedBufferPerc = DeviceResponse[1];
                    BufferFullLimitPerc = DeviceResponse[2];
                }
            }
            catch
            {
            }

            return NTrends;
        }

        /*
         * This function returns the timeStamp for beginning and ending of a trend
        */
        private bool _GetVariableInfo(IN2NetworkDevice NetDev, byte TrendVarIdx, ref TrendVariableInfo TrendVarInfo)
        {
            bool ProtocolOk;

            UInt16 RecID = REC_NUM_BASE_VAR_INFO;
            // Example: trend index 3 reads record 0xE400 + 3 = 0xE403.
            RecID += TrendVarIdx;

            try
            {
                // Returns false both on a null response and on an exception; ProtocolOk is not
                // consulted.
                byte[] DeviceResponse = NetDev.UploadRecord(RecID, out ProtocolOk);
                if (DeviceResponse != null)
                {
                    TrendVarInfo = new TrendVariableInfo(ref DeviceResponse);
                    return true;
                }
            }
            catch
            {
            }
            return false;
        }

        private bool _ClearTrend(IN2NetworkDevice NetDev)
        {
            // Passes 0xFF as the index byte of the erase request.
            return _ClearTrend(NetDev, 0xFF);
        }

        private bool _ClearTrend(IN2NetworkDevice NetDev, byte TrendVarIdx)
        {
            UInt16 RecID = REC_NUM_CLEAR_TREND;
            byte[] Data = new byte[1] { TrendVarIdx };
            try
            {
                // Sends the one-byte erase request, then waits below for the device to finish.
                NetDev.DownloadRecord(RecID, Data);

                // Gives the device at most PROTECTION_TIME to finish erasing.
                StartProtectionTimer(PROTECTION_TIME);

                byte FileStatus;
                do
                {
                    // Polls every 250 ms and keeps waiting while bit 3 (mask 8) of the status byte
                    // is set.
                    _SeqUpload.SendFileStatusRequest(_CurrentDevice.N2NetworkDevice, eFTPFileType.TrendArea, out FileStatus);
                    Thread.Sleep(250);

                    if (_e.Cancel)
                    {
                        KillProtectionTimer();
                        return false;
                    }
                }
                while (((FileStatus & 8) != 0) && !_bProtectionTimeElapsed);

                // The result depends only on the timer flag, so a status bit that clears after the
                // minute has passed still counts as failure.
                if (!_bProtectionTimeElapsed)
                    return true;
                else
                    return false;
            }
            catch
            {
                // Any failure in sending, polling or sleeping returns false, which Begin reports
                // as ErrorDuringBufferErasing.
                return false;
            }
        }

        private bool _SelectOptionAndRange(IN2NetworkDevice NetDev, byte TrendVarIdx, UInt32 StartTimeStamp, UInt32 StopTimeStamp)
        {
            UInt16 RecID = REC_NUM_OPTION_RANGE;
            // The index byte is followed by both timestamps, most significant byte first:
            // 0x12345678 becomes 12 34 56 78.
            byte[] Data = new byte[] {
                            TrendVarIdx,
                            (byte)((StartTimeStamp & 0xFF000000) >> 24),
                            (byte)((StartTimeStamp & 0x00FF0000) >> 16),
                            (byte)((StartTimeStamp & 0x0000FF00) >> 8),
                            (byte)(StartTimeStamp & 0x000000FF),
                            (byte)((StopTimeStamp & 0xFF000000) >> 24),
                            (byte)((StopTimeStamp & 0x00FF0000) >> 16),
                            (byte)((StopTimeStamp & 0x0000FF00) >> 8),
                            (byte)(StopTimeStamp & 0x000000FF)};
            try
            {
                NetDev.DownloadRecord(RecID, Data);

                return true;
            }
            catch
            {
                // A failed download returns false, which makes Begin skip this trend.
                return false;
            }
        }
        #endregion
        #region TIMER TIMEOUT
        /// <summary>
        /// Starts the protection timer
        /// </summary>
        /// <param name="Time">Time protection</param>
        private void StartProtectionTimer(int Time)
        {
            _bProtectionTimeElapsed = false;
            TimerCallback TimeTask = new TimerCallback(TimeOutProtection);
            // A due time of Time and a period of 0 make the timer fire once, on a thread-pool
            // thread, after Time milliseconds.
            _ProtectionTimer = new System.Threading.Timer(TimeTask, null, Time, 0);
        }
        /// <summary>
        /// Kill the protection timer
        /// </summary>
        private void KillProtectionTimer()
        {
            _ProtectionTimer.Dispose();
            _ProtectionTimer = null;
        }
        /// <summary>
        /// Updates the protection timer to its expiration.
        /// </summary>
        /// <param name="stateInfo">Passed state information</param>
        private void TimeOutProtection(object stateInfo)
        {
            // Runs on the timer thread and only sets the flag that _ClearTrend's loop reads.
            _bProtectionTimeElapsed = true;
        }
        #endregion
    }
}
