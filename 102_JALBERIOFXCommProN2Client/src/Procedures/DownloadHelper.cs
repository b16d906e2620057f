/*
 * Downloads byte streams into an N2 network device block by block and reports progress through a
 * callback. LowDeviceDownload sends an application stream and, after success, an optional display
 * stream once the device has left its busy run mode; StandardDeviceDownload sends only the
 * application stream. Both set the current device and a per-block progress step, then call
 * DownloadArea. DownloadArea patches the customer ID into the board ID record, retries
 * BeginDownload under a one-shot timer, sends records with retries on certain NACKs, and finishes
 * with EndDownload. StopCurrentOperation clears a shared running flag that every loop checks.
 */
using System;
using System.Threading;

using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public class DownloadHelper
    {
        #region ProgressBarUpdateCallBack
        ///<Summary>
        /// Definition of the ProgressBarUpdateCallBack delegate. It is used to inform the caller
        /// of the evolution of the downloading
        ///</Summary>
        public delegate void ProgressBarUpdateCallBack(float Percentage);
        #endregion ProgressBarUpdateCallBack

        #region OperationStatusCallBack
        ///<Summary>
        /// Definition of the OperationStatusCallBack delegate. It is used to inform the client
        /// of some informations about the various steps of the downloading
        ///</Summary>
        public delegate void NotifyOperationStatusCallBack(eDownloadingResult Status);
        #endregion OperationStatusCallBack

        #region Defines

        private const int NUM_RETRIES = 150;
        /// <summary>
        /// In milliseconds: the ping timeout during block retries and the pause between status
        /// polls.
        /// </summary>
        private const int RETRY_TIMEOUT = 250;
        //time to wait for first step of downloading in Standard Mode
        private const int DOWNLOAD_REQUEST_WAIT_TIME = 60000;
        //time to wait after an N15 has been detected before restarting a downloading
        private const int N15_WAIT_TIME = 30000;

        /// <summary>
        /// Record holding the device's customer ID at bytes 8 and 9.
        /// </summary>
        private const ushort RECNUM_BOARD_ID = (ushort)65534;
      
        private const int CUSTOMER_ID_STARTPOS = 8;

        #endregion Defines

        #region Attributes

        /// <summary>
        /// Set by the one-shot timer callback on a pool thread and polled by the loops;
        /// StartProtectionTimer clears it before each new timer.
        /// </summary>
        private bool                           _TimerProtectionElapsed;
        /// <summary>
        /// Percentage added per accepted block, not a running total; the callback receives the same
        /// step every time.
        /// </summary>
        private float                          _ProgressQuote;
        /// <summary>
        /// Milliseconds allowed for a fresh BeginDownload after NACK 21.
        /// </summary>
        private int                            _InterBlockTimeOut;
        private ProgressBarUpdateCallBack      _NotifyProgressBarUpdate;
        private IN2NetworkDevice               _CurrentDevice;
        /// <summary>
        /// Starts true and is cleared only by StopCurrentOperation. Nothing here sets it back, so
        /// after a stop every later download on this instance returns DownloadStopped.
        /// </summary>
        private bool                           _bOperationRunning;
        private Timer                          _N15ProtectionTimer;

        #endregion Attributes

        #region Constructor

        public DownloadHelper()
        {
            _bOperationRunning = true;
            _InterBlockTimeOut = N15_WAIT_TIME;
        }
        #endregion Constructor

        #region Methods

        /// <summary>
        /// The application area is sent with the customer ID update and the display area without
        /// it. The display area is sent only after DownloadOperationOK and only when its stream is
        /// non-empty. AppOperationCompleteTimeout is in seconds.
        /// </summary>
        public eDownloadingResult LowDeviceDownload(IN2NetworkDevice Device, byte[] AppByteStream, ushort AppBaseRecord, int AppOperationCompleteTimeout, 
                                                    byte[] DpyByteStream, ushort DpyBaseRecord, int DpyOperationCompleteTimeout,
                                                    ProgressBarUpdateCallBack UpdateProgressBar, NotifyOperationStatusCallBack UpdateOperationStatus)
        {
            eDownloadingResult eRes;

            _CurrentDevice = Device;

            int BufferLen = Utils.GetBufferLenFromEnumeration(_CurrentDevice.CurrentBufferLength);
            float TotalSize = AppByteStream.Length;
            if (DpyByteStream != null)
            {
                TotalSize += DpyByteStream.Length;
            }
            // The step is 100 divided by the block count over both streams; for example, 9000 plus
            // 1000 bytes with a 100-byte buffer gives 100 blocks and a step of 1.0.
            _ProgressQuote = (float)100 / ((float)TotalSize /(float) BufferLen);
            _NotifyProgressBarUpdate = UpdateProgressBar;

            //start downloading of Application
            eRes = DownloadArea(AppByteStream, AppBaseRecord, true);

            //start downloading of DPY if needed
            if ((eRes == eDownloadingResult.DownloadOperationOK) 
                && (DpyByteStream != null) && (DpyByteStream.Length != 0))
            {
                //signal operation completed, now we will start the DPY downloading
                if (UpdateOperationStatus != null)
                    UpdateOperationStatus.Invoke(eDownloadingResult.DownloadDpyByteStreamRequest);

                //wait for the device restart
               if (!WaitForDeviceReady(Device,(AppOperationCompleteTimeout*1000)))
                   return eDownloadingResult.DeviceHasNoReplied;

               // start downloading
               eRes = DownloadArea(DpyByteStream,DpyBaseRecord, false);
            }
            return eRes;
        }

        public eDownloadingResult StandardDeviceDownload(IN2NetworkDevice Device, byte[] AppByteStream, ushort AppBaseRecord, int OperationCompleteTimeout,
                                                        int InterBlockTimeout,
                                                        ProgressBarUpdateCallBack UpdateProgressBar)
        {
            // Zero keeps the current value (30000 ms by default); any other value is taken as
            // seconds, so 45 becomes 45000 ms and stays in effect for later downloads on this
            // instance.
            if (InterBlockTimeout != 0)
                _InterBlockTimeOut = InterBlockTimeout * 1000;

            return StandardDeviceDownload(Device, AppByteStream, AppBaseRecord, OperationCompleteTimeout, UpdateProgressBar);
        }

        public eDownloadingResult StandardDeviceDownload(IN2NetworkDevice Device, byte[] AppByteStream, ushort AppBaseRecord, int OperationCompleteTimeout,
                                                         ProgressBarUpdateCallBack UpdateProgressBar)
        {
            _CurrentDevice = Device;

            int BufferLen = Utils.GetBufferLenFromEnumeration(_CurrentDevice.CurrentBufferLength);
            // Uses the application stream alone: 5000 bytes with a 250-byte buffer is 20 blocks,
            // so each block adds 5 percent.
            _ProgressQuote = (float)100 / ((float)AppByteStream.Length / (float)BufferLen);
            _NotifyProgressBarUpdate = UpdateProgressBar;

            eDownloadingResult res = DownloadArea(AppByteStream, AppBaseRecord, true);
            return res;
        }

        /// <summary>
        /// EndDownload is sent a second time only if the first call returns false.
        /// </summary>
        public void StopCurrentOperation()
        {
            _bOperationRunning = false;
            // try twice to kill the operation
            if (!_CurrentDevice.EndDownload())
                _CurrentDevice.EndDownload();
        }
        #endregion Methods

        #region Implementation

        private eDownloadingResult DownloadArea(byte[] StreamToDownload, ushort BaseRecord, bool UpdateCustomerID)
        {
            try
            {
                byte[] BoardIDRecValue=null;
                ushort CustomerID;
                if (UpdateCustomerID)
                {
                    UpdateCustomerID = false;
                    // read the board ID record and put the customer ID of the stream in it
                    BoardIDRecValue = _CurrentDevice.UploadRecord(RECNUM_BOARD_ID);
                    // The stream holds the customer ID big-endian in bytes 6 and 7; bytes 0x01 and
                    // 0x2C give 1*256+44 = 300, which is written back big-endian at positions 8
                    // and 9.
                    CustomerID = (ushort)(((ushort)(StreamToDownload[6]))*256 + StreamToDownload[7]);
                    BoardIDRecValue[CUSTOMER_ID_STARTPOS] = (byte)((CustomerID & 0xFF00) >> 8);
                    BoardIDRecValue[CUSTOMER_ID_STARTPOS+1] = (byte)(CustomerID & 0x00FF);
                    // The patched record is sent after BeginDownload only when this ID differs
                    // from the device's current one.
                    if (CustomerID != _CurrentDevice.CustomerID)
                        UpdateCustomerID = true;
                }

                //Wait for the BeginDownload to answer : Ping Without answer wait much more time than IDTimeOut...Hich tell us that 
                //Begin Download  Need Much More Time 
                bool BeginDownloadAnswered = false;
                // BeginDownload is retried for up to 60 seconds. A NACK exception ends the retries
                // at once, while any other exception is swallowed and the loop tries again.
                StartProtectionTimer(DOWNLOAD_REQUEST_WAIT_TIME);
                while (!BeginDownloadAnswered && !_TimerProtectionElapsed)
                {
                    if (!_bOperationRunning)
                        return eDownloadingResult.DownloadStopped;

                    try
                    {
                        BeginDownloadAnswered = _CurrentDevice.BeginDownload();
                    }
                    catch (Exception e)
                    {
                        if ((e is N2Exception) && (((N2Exception)e).IS_NackCode))
                        {
                            BeginDownloadAnswered = false;
                            break;
                        }
                    }
                }

                KillProtectionTimer();

                if (BeginDownloadAnswered)
                {
                    if (UpdateCustomerID)
                    {
                        _CurrentDevice.DownloadRecord(RECNUM_BOARD_ID,BoardIDRecValue);
                    }

                    int BufLen = Utils.GetBufferLenFromEnumeration(_CurrentDevice.CurrentBufferLength);
                    // Rounds up: 1050 bytes with 100-byte buffers gives 10 full blocks plus one of
                    // 50 bytes, so 11 records from BaseRecord to BaseRecord+10, with the last one
                    // flagged. An empty stream sends no record and goes straight to EndDownload.
                    int NumBuffers = StreamToDownload.Length/BufLen;
                    int Remaining = StreamToDownload.Length%BufLen;
                    if (Remaining != 0)
                        NumBuffers++;

                    int StartPos = 0;
                    bool bLastRecord = false;

                    for (int i=0; i < NumBuffers; i++)
                    {
                        // A resent last block takes this branch again and gets the same shortened
                        // size.
                        if (i == (NumBuffers-1))
                        {
                            bLastRecord = true;
                            if (Remaining != 0)
                                BufLen = Remaining;
                        }

                        byte[] BufToDownload = new byte[BufLen];
                        Array.Copy(StreamToDownload, StartPos, BufToDownload, 0,BufLen);
                        if (!_bOperationRunning)
                            return eDownloadingResult.DownloadStopped;

                        try
                        {
                            _CurrentDevice.DownloadRecord((ushort)(BaseRecord + i), BufToDownload, bLastRecord);
                        }
                        catch (N2Exception e)
                        {
                            if (e.IS_NackCode)
                            {
                                // NACK code 21 means the device wants a fresh BeginDownload,
                                // retried within the inter-block timeout. The failed block is then
                                // resent.
                                if (e.ErrorCode == ((byte)21))
                                {
                                    // start a new BeginDownload
                                    bool bDownloadRequestDone = false;
                                    // On NACK 21, BeginDownload is retried under the inter-block
                                    // timeout; if the timer runs out first, the download ends as
                                    // DeviceHasNacked.
                                    StartProtectionTimer(_InterBlockTimeOut);
                                    while(!bDownloadRequestDone && !_TimerProtectionElapsed)
                                    {
                                        bDownloadRequestDone = _CurrentDevice.BeginDownload();
                                    }
                                    if (_TimerProtectionElapsed && !bDownloadRequestDone)
                                        return eDownloadingResult.DeviceHasNacked;
                                }
                                else if (e.ErrorCode == ((byte)0))
                                {
                                    //Verify the device is alive
                                    if (!_CurrentDevice.Ping(RETRY_TIMEOUT))
                                    {
                                        // On NACK code 0 the device is pinged; a device that
                                        // answers gets the same block again.
                                        return eDownloadingResult.DeviceHasNacked;
                                    }
                                }
                                else
                                {
                                    // other NACK
                                    return eDownloadingResult.DeviceHasNacked;
                                }
                                // resend the failed block
                                i--;
                                // Decrementing i makes the loop increment land on the same block.
                                // StartPos has not advanced yet, so the identical bytes are
                                // resent.
                                continue;
                            }
                            else
                            {
                                // no answer
                                return eDownloadingResult.DeviceHasNoReplied;
                            }
                        }

                        NotifyProgress();

                        //next buffer
                        StartPos += BufLen;
                    }

                    if (_CurrentDevice.EndDownload())
                        return eDownloadingResult.DownloadOperationOK;
                    else
                        return eDownloadingResult.DownloadCompleteFailed;
                }
                else
                {
                    // Begin download request failed
                    return eDownloadingResult.DownloadRequestFailed;
                }
            }
            catch (N2Exception e)
            {
                // Catches N2Exceptions from the board ID upload and download and from EndDownload;
                // a NACK maps to DeviceHasNacked and anything else to DeviceHasNoReplied.
                if (e.IS_NackCode)
                {
                    // got a Nack, kill operation
                    return eDownloadingResult.DeviceHasNacked;
                }
                else
                {
                    return eDownloadingResult.DeviceHasNoReplied;
                }
                
            }
            catch
            {
                // Any other exception, such as an index error from a stream shorter than eight
                // bytes when the customer ID is read, is reported as DeviceHasNoReplied.
                return eDownloadingResult.DeviceHasNoReplied;
            }
        }

        private void TimeOutProtection(Object stateInfo)
        {
            _TimerProtectionElapsed = true;
        }

        private void StartProtectionTimer(int Time)
        {
            _TimerProtectionElapsed = false;
            TimerCallback timerDelegate = new TimerCallback(TimeOutProtection);

            // A due time of Time milliseconds and a period of 0 make the timer fire once.
            _N15ProtectionTimer = new Timer(timerDelegate, null, Time, 0);
        }

        private void KillProtectionTimer()
        {
            if (_N15ProtectionTimer != null)
            {
                _N15ProtectionTimer.Dispose();
                _N15ProtectionTimer = null;
            }
        }

        /// <summary>
        /// Sleeps a fixed 30 seconds before the timer starts, so the total wait can reach 30000 ms
        /// plus WaitTimeOut. It then polls the status every RETRY_TIMEOUT until the run mode is not
        /// BUSY.
        /// </summary>
        private bool WaitForDeviceReady(IN2NetworkDevice Device, int WaitTimeOut)
        {
            //wait for device to restart before retry read status
            Thread.Sleep(N15_WAIT_TIME);
            StartProtectionTimer(WaitTimeOut);

            N2DeviceStatus Status;
            bool bReadStatusDone = false;
            do
            {
                // Errors while reading the status are ignored, so a device still restarting simply
                // counts as not ready yet.
                try
                {
                    Status = Device.ReadStatus();
                    if ((Status.RunMode != N2DeviceStatus.eRunMode.BUSY)
                        && (Status.RunMode != N2DeviceStatus.eRunMode.BUSY))
                        bReadStatusDone = true;
                }
                catch
                { }

                Thread.Sleep(RETRY_TIMEOUT);

                // A stop request disposes the timer and reports not ready, which LowDeviceDownload
                // turns into DeviceHasNoReplied.
                if (!_bOperationRunning)
                {
                    KillProtectionTimer();
                    return false;
                }
            } while (!bReadStatusDone && !_TimerProtectionElapsed);

            KillProtectionTimer();
            return bReadStatusDone;
        }

        private void NotifyProgress()
        {
            if (_NotifyProgressBarUpdate != null)
                _NotifyProgressBarUpdate.Invoke(_ProgressQuote);
        }

        #endregion Implementation
    }
}
