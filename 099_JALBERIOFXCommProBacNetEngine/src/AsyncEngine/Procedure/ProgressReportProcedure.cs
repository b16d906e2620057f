/*
 * Gives procedures a shared progress counter and event raisers. Begin stores the worker and its
 * arguments, resets progress, and marks the work cancelled until a derived class changes that.
 * Derived classes call _updateProgressBar to accumulate and report progress.
 */
using System.ComponentModel;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	// Summary:
	//     ProgressReportProcedure defines the procedure that need progress report.

	internal abstract class ProgressReportProcedure : IProcedure
	{
		// Summary:
		//     The event will be generated when data is received.

		public event JALBERIO.FXCommProBacNet.Engine.ObjectModel.OperationStatusHandler DataReceivedEvent;
		//
		// Summary:
		//     The event will be generated when device goes to offline status during communication.

		public event JALBERIO.FXCommProBacNet.Engine.ObjectModel.NetworkStatusHandler DeviceOfflineEvent;
		public abstract void Cancel();
		//
		// Summary:
		//     Start the process.

		public virtual bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
		{
			bool bret = true;

			_worker = worker;
			_eDoWorkEventArgs = e;
			// Cancel is set to true here, so a derived Begin that calls this base must clear it to
			// report a normal finish.
			_eDoWorkEventArgs.Cancel = true;
			_progressValue = 0.0f;

			return bret;
		}
		protected void _fireDataReceivedEvent(object sender, JALBERIO.FXCommProBacNet.Engine.ObjectModel.OperationEventArgs e)
		{
			if (DataReceivedEvent != null)
			{
				DataReceivedEvent(sender, e);
			}
		}
		protected void _fireDeviceOfflineEvent(object sender, JALBERIO.FXCommProBacNet.Engine.ObjectModel.NetworkStatusEvent e)
		{
			if (DeviceOfflineEvent != null)
			{
				DeviceOfflineEvent(sender, e);
			}
		}
		protected float ProgressValue
		{
			get
			{
				return _progressValue;
			}
			set
			{
				_progressValue = value;
			}
		}
		/// <summary>
		/// The step is added, and the total is clamped to the range 0 to 100 before reporting. For
		/// example, 95 plus a step of 10 gives 105, which is clamped to 100; 33.7 is reported as 33
		/// because the cast truncates.
		/// </summary>
		protected virtual void _updateProgressBar(float fProgressStep, object state)
		{
			_progressValue += fProgressStep;
			if (_progressValue > 100)
				_progressValue = 100;
			if (_progressValue < 0)
				_progressValue = 0;
			if (_worker != null)
			{
				if (_worker.WorkerReportsProgress)
				{
					this._worker.ReportProgress((int)_progressValue, state);
				}
			}
		}
		/// <summary>
		/// Reports the current value without changing it and without checking
		/// WorkerReportsProgress.
		/// </summary>
		protected virtual void _updateProgressBar(ProcedureProgressState state)
		{
			if (_worker != null)
			{
				_worker.ReportProgress((int)_progressValue, state);
			}
		}
		float _progressValue = 0.0f;
		protected DoWorkEventArgs _eDoWorkEventArgs = null;
		protected BackgroundWorker _worker = null;
	}
}
