using System.ComponentModel;
using System.Threading;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;


namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Runs one download on a BackgroundWorker thread. The argument type picks the older or the
    /// standard transfer. Returns true only when the transfer reported DownloadOperationOK; every
    /// other outcome is reported through events and returns false.
    /// </summary>
    public class ApplicationDownloadProcedure : IApplicationDownloadProcedure
    {
        // Constants used to control the wait cycles and the parameter of the download helper class to consider
        // the progress as ended and the download as stopped.
        const int WAIT_TIME = 250;
        /// <summary>
        /// Milliseconds. 180000 ms is 3 minutes of blocking wait after a transfer over the
        /// direct-connect port.
        /// </summary>
        const int DIRECT_CONN_WAIT_TIME = 180000;

        /// <summary>
        /// Set to true once the transfer call has returned, so Cancel only asks the helper to stop
        /// while a transfer is still in progress.
        /// </summary>
        private bool           _OperationCompleted;

        private N2Device       _CurrentDevice;
        
        private BackgroundWorker WorkerReference;
        private float          _ProgressValue;
        private DownloadHelper _DwnHelper;

        /// <summary>
        /// Kept so that Cancel can set the Cancel flag on the same event arguments the worker was
        /// started with.
        /// </summary>
        private DoWorkEventArgs _e;
        private Timer _ProtectionTimer;
        /// <summary>
        /// Written by the timer callback on a thread-pool thread and polled by the wait loops on
        /// the worker thread.
        /// </summary>
        private bool _bProtectionTimerExpired = false;

        public event OperationStatusHandler    DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;

        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            _e = e;

            if (worker.CancellationPending == true)
            {
                // Set the e.Cancel flag so that the WorkerCompleted event  
                // knows that the process was cancelled.
                _e.Cancel = true;
            }
            else
            {
                // Reset the operation status flag
                _OperationCompleted = false;
              
                // Save the started BackgroundWorker object
                // to be able to invoke some method later on
                WorkerReference = worker;

                // Initiallizes the download handler object
                _DwnHelper = new DownloadHelper();

                // Reset this procedure exit code
                eDownloadingResult ExitCode = eDownloadingResult.DeviceHasNoReplied;

                // Define some local variables to keep the timeout 
                // to consider an operation possible. 
                int OperationTimeOutForDevice = 0;

                // Resets the progress to 0
                _ProgressValue = 0.0f;

                // Checks the passed argument
                if (e.Argument is LowDeviceApplicationDownloadProcedureParams)
                {
                    // This is a low versión device (C4 or older)

                    // Cast the passed object to the expected one
                    LowDeviceApplicationDownloadProcedureParams Params = (LowDeviceApplicationDownloadProcedureParams)e.Argument;

                    // Keep the current device
                    _CurrentDevice = Params.Device;

                    // A device that is not on the network is never contacted. ExitCode then stays
                    // DeviceHasNoReplied, which raises the offline event below.
                    if (_CurrentDevice.NetworkStatus == NetworkStatus.Online)
                    {
                        // Notify the process start
                        SendOperationStatusEvent(eDownloadingResult.DownloadAppByteStreamRequest);

                        // Run the download procedure for a low device
                        ExitCode = _DwnHelper.LowDeviceDownload(_CurrentDevice.N2NetworkDevice,
                                                                Params.AppDwnDeviceInfo.AppByteStream, (ushort)Params.AppDwnDeviceInfo.StartRecord, 
                                                                Params.AppDwnDeviceInfo.OperationCompleteTimeOut,
                                                                Params.DpyDwnDeviceInfo.DpyByteStream, (ushort)Params.DpyDwnDeviceInfo.StartRecord, 
                                                                Params.DpyDwnDeviceInfo.OperationCompleteTimeOut,
                                                                UpdateProgressBar, SendOperationStatusEvent);

                        // Later passed to StartProtectionTimer, which treats it as seconds. It
                        // limits how long the restart is awaited.
                        OperationTimeOutForDevice = Params.AppDwnDeviceInfo.OperationCompleteTimeOut;
                    }
                }
                else if (e.Argument is StdDeviceApplicationDownloadProcedureParams)
                {
                    // This is a standard device (C4 or newer)

                    // Cast the passed object to the expected one
                    StdDeviceApplicationDownloadProcedureParams Params = (StdDeviceApplicationDownloadProcedureParams)e.Argument;

                    // Keep the current device
                    _CurrentDevice = Params.Device;

                    // Same rule as the older path: when the device is off the network, nothing is
                    // sent and the result is DeviceHasNoReplied.
                    if (_CurrentDevice.NetworkStatus == NetworkStatus.Online)
                    {
                        // Notify the process start
                        SendOperationStatusEvent(eDownloadingResult.DownloadAppByteStreamRequest);
                        
                        // Run the download procedure for a standard device
                        ExitCode = _DwnHelper.StandardDeviceDownload(_CurrentDevice.N2NetworkDevice,
                                                                     Params.AppDwnDeviceInfo.AppByteStream, (ushort)Params.AppDwnDeviceInfo.StartRecord, 
                                                                     Params.AppDwnDeviceInfo.OperationCompleteTimeOut,
                                                                     Params.AppDwnDeviceInfo.InterBlockTimeOut,
                                                                     UpdateProgressBar);

                        // Only the application time-out is known on this path, so it also limits
                        // the wait for the restart.
                        OperationTimeOutForDevice = Params.AppDwnDeviceInfo.OperationCompleteTimeOut;
                    }
                }
                else
                {
                    // We cannot handle the passed argument
                    ExitCode = eDownloadingResult.NotHandledError;
                }
                
                // Set before the restart wait, so a Cancel arriving during that wait does not call
                // StopCurrentOperation.
                _OperationCompleted = true;

                // Cases to be handled:
                //    1. DeviceOfflineEvent        <-- if we do not get any reply we force this via the 
                //                                     DownloadHelper class.
                //    2. DataReceivedEvent         <-- the download process will inform that any failure has occured
                //    3. DataReceivedEvent         <-- The process will inform that everything ran as expected
                //
                // The download process has ended.... 
                // Positions the bargraph at 100%
                ProgressBarAt100Percent();

                // Informs the result
                if (ExitCode == eDownloadingResult.DownloadOperationOK)
                {
                    // Reported before the wait, so the caller knows the device is rebooting and
                    // may go silent for a while.
                    SendOperationStatusEvent(eDownloadingResult.DeviceRestarting);

                    switch (_CurrentDevice.N2NetworkDevice.PhysicalMedium)
                    {
                        case N2PhysicalMedium.N2oRS485:
                            // Nothing special are needed for this physical medium.
                            break;
                        
                        // This wait loop runs only for SinglePort. It ends when the device runs
                        // again, when it restarted with an error, or when the protection timer
                        // fires.
                        case N2PhysicalMedium.N2oNullModem:
                            // Give the device some time to start restarting
                            System.Threading.Thread.Sleep(500);

                            // Keep the method entering time. So we will be able to avoid a forever
                            // loop waiting the device to restart.
                            StartProtectionTimer(OperationTimeOutForDevice);

                            // Keep in a loop until the device is running again, reports an error after
                            // restarting or the OperationTimeOutForDevice expires...
                            do
                            {
                                // If reading fails, this falls back to the default status. That
                                // default is not RUN, so the loop keeps waiting.
                                N2DeviceStatus Status;

                                try
                                {
                                    // The ReadStatus() method does the trick of getting us the point status from the 
                                    // remote device. Why? Because this method execute an fxInitCommunication()
                                    // in background (when the physical medium is SinglePort).
                                    Status = _CurrentDevice.N2NetworkDevice.ReadStatus();

                                    // If the device reports an error, give it some more chances to recover
                                    if (Status.ErrorFlag)
                                    {
                                        // An error flag right after a restart can be transient. Up
                                        // to three more reads, 1 s apart, add about 3 s before the
                                        // flag is accepted.
                                        for (int Retry = 0; Retry < 3; Retry++)
                                        {
                                            System.Threading.Thread.Sleep(1000);
                                            Status = _CurrentDevice.N2NetworkDevice.ReadStatus();

                                            if (!Status.ErrorFlag)
                                            {
                                                break;
                                            }
                                        }
                                    }
                                }
                                catch 
                                {
                                    // No status could be read, wait a little bit before retrying
                                    Status = default(N2DeviceStatus);
                                    // Pause after a failed read, so an unreachable device is not
                                    // polled back to back.
                                    System.Threading.Thread.Sleep(1000);
                                }

                                // The device is alive again when it is running, or when it has restarted
                                // reporting an error...
                                if ((Status.RunMode == N2DeviceStatus.eRunMode.WORKING) ||
                                    ((Status.RunMode == N2DeviceStatus.eRunMode.INIT) && Status.ErrorFlag))
                                {
                                    // Stopping the timer also resets the expired flag to false
                                    // before the status event starts its own timer.
                                    KillProtectionTimer();
                                    break;
                                }

                                // Gap of 250 ms between polls while the device is still
                                // restarting.
                                System.Threading.Thread.Sleep(WAIT_TIME);
                            }
                            while (!_bProtectionTimerExpired);
                            break;

                        // On this port, no status read or device-update event follows. Only the
                        // fixed wait and the final result are sent.
                        case N2PhysicalMedium.DirectConnectPort:
                            // This physical port only supports the download of standard devices, but even more this is the same
                            // phyisical port uses by us to downloading the data... so after or download it should be connected to
                            // a real network.
                            //
                            // Anyway, lets wait about 3 minutes before informing that the download has ended.
                            System.Threading.Thread.Sleep(DIRECT_CONN_WAIT_TIME);
                            break;
                    }

                    // Reading the status again over the direct-connect port is skipped, matching
                    // the case above.
                    if (_CurrentDevice.N2NetworkDevice.PhysicalMedium != N2PhysicalMedium.DirectConnectPort)
                    {
                        SendDeviceUpdateStatusEvent();
                    }

                    // The final OK result is sent only after the restart wait and the status
                    // refresh.
                    SendOperationStatusEvent(ExitCode);

                    return (true);
                }

                // Informs the result
                if (ExitCode == eDownloadingResult.DeviceHasNoReplied)
                {
                    // The caller gets the result code first, then the offline notice.
                    SendOperationStatusEvent(ExitCode);

                    if (DeviceOfflineEvent != null)
                    {
                        DeviceOfflineEvent(this);
                    }
                }
                else
                {
                    // It must have been some error...
                    switch (ExitCode)
                    {
                        // Only these failure codes are forwarded. Any other code reaching this
                        // point raises no event.
                        case eDownloadingResult.DownloadRequestFailed:
                        case eDownloadingResult.DownloadRecordSequenceFailed:
                        case eDownloadingResult.DownloadCompleteFailed:
                        case eDownloadingResult.DeviceHasNacked:
                        case eDownloadingResult.NotHandledError:
                        case eDownloadingResult.DownloadStopped:
                            SendOperationStatusEvent(ExitCode);
                            break;
                    }
                }
            }

            return (false);
        }

        /// <summary>
        /// May be called from another thread while Begin is running.
        /// </summary>
        public void Cancel()
        {
            // Set the e.Cancel flag so that the WorkerCompleted event  
            // knows that the process was cancelled.
            _e.Cancel = true;
            // Clearing the worker stops any further progress reports from UpdateProgressBar.
            WorkerReference = null;

            if (_OperationCompleted == false)
            {
                _DwnHelper.StopCurrentOperation();
            }
        }

        /// <summary>
        /// secToWait is in seconds. For example, 60 gives a one-shot timer of 60000 ms.
        /// Timeout.Infinite means it never repeats.
        /// </summary>
        void StartProtectionTimer(int secToWait)
        {
            _bProtectionTimerExpired = false;
            TimerCallback fxc = new TimerCallback(TimerExpired);
            _ProtectionTimer = new Timer(fxc, null, secToWait * 1000, Timeout.Infinite);
        }

        void KillProtectionTimer()
        {
            _ProtectionTimer.Dispose();
            _ProtectionTimer = null;
            _bProtectionTimerExpired = false;
        }

        /// <summary>
        /// Runs on a thread-pool thread and only sets the flag. The polling loops do the actual
        /// stopping.
        /// </summary>
        void TimerExpired(object stateInfo)
        {
            _bProtectionTimerExpired = true;
        }

        void SendOperationStatusEvent(eDownloadingResult DownloadResult)
        {
            // Check if some one is interested in our signal...
            if (DataReceivedEvent != null)
            {
                // Encapsulate the parameter in a OperationStatusEventArgs object
                OperationStatusEventArgs e = new OperationStatusEventArgs(ProcedureType.ApplicationDownload, DownloadResult);

                // Raise the event informing that we got a reply
                DataReceivedEvent(this, e);
            }
        }

        /// <summary>
        /// Rereads the device after the restart and sends its status as a DevicePolling event.
        /// Nothing is sent when there are no subscribers.
        /// </summary>
        void SendDeviceUpdateStatusEvent()
        {
           // Check if some one is interested in our signal...
            if (DataReceivedEvent != null)
            {
                N2DeviceStatus Status;

                try
                {
                    // The ReadStatus() method does the trick of getting us the point status from the 
                    // remote device.
                    Status = _CurrentDevice.N2NetworkDevice.ReadStatus();

                    // Newer controllers does not respond with an specific ACK and apart from the ACK, we can 
                    // request the point status. Now the point must be in RUNNING state for us, 
                    // and we must wait a little bit to avoid to handle erratic states...
                    StartProtectionTimer(60);

                    // When the first read already shows RUN, no waiting is needed and the timer
                    // started above is left running.
                    if (Status.RunMode != N2DeviceStatus.eRunMode.WORKING)
                    {
                        // Polls with no delay between reads, for up to 60 s.
                        do
                        {
                            Status = _CurrentDevice.N2NetworkDevice.ReadStatus();
                        }
                        while ((Status.RunMode != N2DeviceStatus.eRunMode.WORKING) && !_bProtectionTimerExpired);

                        KillProtectionTimer();
                    }
                }
                catch
                {
                    // Nothing to do...
                }

                // Runs even when reading failed, so the event always carries whatever status the
                // device object holds.
                _CurrentDevice.N2NetworkDevice.ChangedStatus();

                // Encapsulate the parameter in a OperationStatusEventArgs object
                OperationStatusEventArgs e = new OperationStatusEventArgs(ProcedureType.DevicePolling, _CurrentDevice.N2NetworkDevice.Status);

                // Raise the event informing that we got a reply
                DataReceivedEvent(this, e);
            }
        }

        /// <summary>
        /// Steps accumulate as a float and are capped at 100. The cast to int truncates, so 99.9 is
        /// reported as 99. That is why a separate 100 is sent at the end.
        /// </summary>
        private void UpdateProgressBar(float fProgressStep)
        {
            _ProgressValue += (float)fProgressStep;

            if (_ProgressValue > 100.0f)
            {
                _ProgressValue = 100.0f;
            }

            // Informs the refult to the calling code
            if (WorkerReference != null)
            {
                WorkerReference.ReportProgress((int)_ProgressValue);
            }
        }

        private void ProgressBarAt100Percent()
        {
            // Informs the refult to the calling code
            if (WorkerReference != null)
            {
                WorkerReference.ReportProgress(100);
            }
        }
    }
}
