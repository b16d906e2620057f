namespace JALBERIO.FXCommProN2.Client.Firmware
{
	using JALBERIO.FXCommProN2.Client.Procedures;
    using JALBERIO.FXCommProN2.Server.Interfaces;
    using System;
    using JALBERIO.FXCommProN2.Server;
    using System.ComponentModel;
    using System.Threading;

    /// <summary>
    /// Struct use for create the file list
    /// </summary>
    public struct sSelectedFile
    {
        /// <summary>
        /// File to send to the controller, paired with whether boot protection applies to it.
        /// </summary>
        public string fileName;
        public bool bootProtected;

        public sSelectedFile(string fileName, bool bootProtected)
        {
            this.fileName = fileName;
            this.bootProtected = bootProtected;
        }
    }

	public class FirmwareDownloadProcedure : IFirmwareDownloadProcedure
	{
		/// <summary>
		/// Milliseconds; long enough for the three-minute direct connection limit below to equal
		/// 720 waits.
		/// </summary>
		private const int WAIT_TIME = 250;
		/// <summary>
		/// Milliseconds: 180000 / 1000 = 180 seconds.
		/// </summary>
		private const int DIRECT_CONN_WAIT_TIME = 180000;  //3 minutes

		private bool                        _OperationCompleted = false;
		private N2Device                    _CurrentDevice      = null;
		private BackgroundWorker            WorkerReference     = null;
		private float                       _ProgressValue      = 0F;
		private FxFwDownloadHelper          _DwnHelper          = null;
		private DoWorkEventArgs             _e                  = null;
		private System.Threading.Timer      _ProtectionTimer    = null;
		private bool                        _bProtectionTimerExpired;

		#region [Public Interface X1]
		public event OperationStatusHandler DataReceivedEvent;
		public event NetworkStatusHandler DeviceOfflineEvent;

        /// <summary>
        /// Runs on the BackgroundWorker thread. Returns true only when the download reports
        /// DownloadOperationOK; every other path, including cancellation, returns false.
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            _e = e;

            // Verifying if there's a cancelation request
            if (worker.CancellationPending)
            {
                // Cancelling here skips all progress and status events, since nothing has been
                // sent yet.
                _e.Cancel = true;
                return false;
            }

			_OperationCompleted = false;
			WorkerReference = worker;
			_DwnHelper = new FxFwDownloadHelper();
			// Stays DeviceHasNoReplied when the device is not Idle, so a busy device is reported
			// as not replying and raises DeviceOfflineEvent.
			eFirmwareDownloadingResult result = eFirmwareDownloadingResult.DeviceHasNoReplied;
			_ProgressValue = 0;

            if ((e.Argument is FirmwareDownloadProcedureParams) == false)
            { 
				result = eFirmwareDownloadingResult.NotHandledError;
			}
            else
			{
				FirmwareDownloadProcedureParams Params = (FirmwareDownloadProcedureParams)e.Argument;
				_CurrentDevice = Params.Device;

                // The download is attempted only while the device is not being polled, to avoid
                // two conversations on the serial bus at once.
                if (_CurrentDevice.NetworkStatus == NetworkStatus.Online)
                {
			        SendOperationStatusEvent(eFirmwareDownloadingResult.DownloadFirmwareFileRequest);
                    result = _DwnHelper.FirmwareDownload(_CurrentDevice.N2NetworkDevice, Params.FwDwnDeviceInfo.FileFirmware, Params.FwDwnDeviceInfo.BootProtected,
                                                 new FxFwDownloadDelegatePercent(UpdateProgressBar),
                                                 new FxFwDownloadDelegateStatus(SendOperationStatusEvent));
                }
            }
			// Set before the final reports so anything checking it sees the operation as finished
			// when the bar reaches 100.
			_OperationCompleted = true;

			// Indicates to the ProgressBasForm that the operation has ended.
			ProgressBarAt100Percent();

			switch (result)
			{
				case eFirmwareDownloadingResult.DownloadOperationOK:
					SendOperationStatusEvent(result);
					// Refreshes the device status after a good download so the UI shows the new
					// firmware state.
					SendDeviceUpdateStatusEvent();
					return true;

				case eFirmwareDownloadingResult.DeviceHasNoReplied:
					SendOperationStatusEvent(result);
					// Called without a null check; a listener must be attached before Begin
					// reaches this branch.
					DeviceOfflineEvent(this);           // This is to either update the device's status (when direct) or change active mds (when on mds).
					break;

				default:
					SendOperationStatusEvent(result);
					break;
			}
            return false;

		}
		public void Cancel()
		{
			// Indicate Cancel to BackgroundWork
			_e.Cancel = true;
			// Dropping the worker stops later progress reports, which keeps ReportProgress from
			// being called on a worker whose form has closed.
			WorkerReference = null;
		}
		#endregion

		#region [ProtectionTimer X1]
		private void StartProtectionTimer(int secToWait)
		{
			TimerCallback TimerDelegate = new TimerCallback(TimerExpired);

			_bProtectionTimerExpired = false;

			// Argument is seconds but Timer takes milliseconds, hence times 1000; a period of 0
			// makes it fire once.
			_ProtectionTimer = new Timer(TimerDelegate, null, secToWait * 1000, 0);
		}

		private void KillProtectionTimer()
		{
			// Must be called only after StartProtectionTimer, otherwise _ProtectionTimer is null.
			_ProtectionTimer.Dispose();
			_ProtectionTimer = null;
			_bProtectionTimerExpired = false;
		}

		/// <summary>
		/// This method called when the _ProtectionTimer expired.
		/// </summary>
		/// <param name="stateInfo"></param>
		private void TimerExpired(Object stateInfo)
		{
			// Runs on a thread-pool thread; the flag is only read elsewhere, never reset here.
			_bProtectionTimerExpired = true;
		}
		#endregion

		#region [Event Notification X1]

		/// <summary>
		/// Prepares the event to notify the opertation status
		/// </summary>
		private void SendOperationStatusEvent(eFirmwareDownloadingResult DownloadResult)
		{
			if (DataReceivedEvent != null)
			{
				OperationStatusEventArgs oArgs = new OperationStatusEventArgs(ProcedureType.FirmwareDownload, DownloadResult);
				DataReceivedEvent(this, oArgs);
			}
		}

		/// <summary>
		/// Prepares the event to notify the device status
		/// </summary>
		private void SendDeviceUpdateStatusEvent()
		{
			if (DataReceivedEvent != null)
			{
				try
				{
					// A failure here is swallowed so the status event below is still raised with
					// whatever Status holds.
					_CurrentDevice.N2NetworkDevice.ChangedStatus();
				}
				catch
				{
					// Consume the exception thrown while the device status is being updated
				}
				OperationStatusEventArgs oArgs = new OperationStatusEventArgs(ProcedureType.DevicePolling, _CurrentDevice.N2NetworkDevice.Status);
				DataReceivedEvent(this, oArgs);
			}
		}


		#endregion

		#region [FirmwareDownload Delegates]
		/// <summary>
		/// This method is to update the progress bar
		/// </summary>
		private void UpdateProgressBar(float fProgressStep)
		{
			// Steps are added up and clamped to 0..100, so overshooting steps do not push
			// ReportProgress out of range; e.g. 98 + 5 gives 100.
			_ProgressValue += fProgressStep;
			if (_ProgressValue > 100) _ProgressValue = 100;
			else if (_ProgressValue < 0) _ProgressValue = 0;

			// Check in case ProgressForm has closed, this means no more reference to BackgroundWorker
			if (WorkerReference != null)
			{
				WorkerReference.ReportProgress((int)_ProgressValue);
			}
		}

		/// <summary>
		/// This method is to update make progress bar closed.
		/// </summary>
		private void ProgressBarAt100Percent()
		{
			// Check in case ProgressForm has closed, this means no more reference to BackgroundWorker
			if (WorkerReference != null)
			{
				WorkerReference.ReportProgress(100);
			}
		}
		#endregion
	}
}
