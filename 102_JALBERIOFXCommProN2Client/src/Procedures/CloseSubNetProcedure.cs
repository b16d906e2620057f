/*
 * A background-worker procedure that turns off pass-through mode on an N2 network device and, when
 * asked, sets its operation mode to Initialize. Begin turns the outcome into an
 * eCloseSubNetResult. It then raises DataReceivedEvent with that result as a CloseSubNet message,
 * and follows it with a DevicePolling message carrying the device's status. Only SubNetClosed
 * gives a true return value. _CurrentDevice links Begin to the status message.
 */
using System.ComponentModel;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Network.N2;
using JALBERIO.FXCommProN2.Client;



namespace JALBERIO.FXCommProN2.Client.Procedures
{
	//**********************************************************************************************
	public class CloseSubNetProcedure : ICloseSubNetProcedure
	{
		#region Declarations
		// DataReceived event declaration
		private OperationStatusHandler m_OperationStatusHandler;
		// Device offline event declaration
		private NetworkStatusHandler m_NetworkStatusHandler;

        /// <summary>
        /// Set in Begin once past the cancellation check. It stays null until then and keeps the
        /// last device between calls.
        /// </summary>
        N2Device _CurrentDevice;
        #endregion Declarations
        //*********************************************
        #region Constructors and Destructors
        #endregion Constructors and Destructors
        #region Properties
        #endregion Properties
        //*********************************************
        #region Methods
        #endregion Methods
        //*********************************************
        #region IProcedure Members

        public event OperationStatusHandler DataReceivedEvent
		{
			add { m_OperationStatusHandler += value; }
			remove { m_OperationStatusHandler -= value; }
		}
		public event NetworkStatusHandler DeviceOfflineEvent
		{
			add { m_NetworkStatusHandler += value; }
			remove { m_NetworkStatusHandler -= value; }
		}

		public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
		{
            // Starts as the error value, so a pending cancellation or a failed pass-through change
            // both report SubNetClosingError.
            eCloseSubNetResult result = eCloseSubNetResult.SubNetClosingError;

			if (worker.CancellationPending)
			{
				e.Cancel = true;
			}
			else
			{
				// Get the procedure parameters from the DoWorkEventArgs
				CloseSubNetProcedureParms param = (CloseSubNetProcedureParms)e.Argument;

                _CurrentDevice = param.Device;

				// The mode change is tried only once pass-through has been turned off.
				if (NetworkUtils.SetPassThroughMode(_CurrentDevice.N2NetworkDevice, false))
				{
					if (param.ForceApplicationToRun)
					{
						if (NetworkUtils.SendChangeOperationMode(param.Device.N2NetworkDevice, eOperationMode.Initialize ))
						{
							result = eCloseSubNetResult.SubNetClosed;
						}
						else
						{
							// Pass-through is already off here; only the switch to Initialize
							// failed.
							result = eCloseSubNetResult.SubNetClosingErrorForcingToRun;
						}
					}
					else
					{
						// No mode change was requested, so turning off pass-through alone counts
						// as closed.
						result = eCloseSubNetResult.SubNetClosed;
					}
				}
                
			}

            // Sent even when cancellation was pending, in which case the result is
            // SubNetClosingError.
            if (m_OperationStatusHandler != null)
            {
                // Creates the output and sends the message
                OperationStatusEventArgs message = new OperationStatusEventArgs(ProcedureType.CloseSubNet, (object)result);
                m_OperationStatusHandler(this, message);
            }
            // Runs after the result message, so listeners get the close result before the status
            // update.
            _SendDeviceUpdateStatusEvent();

			if (result != eCloseSubNetResult.SubNetClosed)
			{
				return false;
			}
			else
			{
				return true;
			}
		}

		public  void Cancel()
		{

		}

        /// <summary>
        /// Does nothing unless a handler is attached and a device was set. If Begin was cancelled
        /// on its first call, no status message is sent.
        /// </summary>
        private void _SendDeviceUpdateStatusEvent()
        {
            if (m_OperationStatusHandler != null && _CurrentDevice != null)
            {
                try
                {
                    // Any exception from the status refresh is ignored, and the status property is
                    // still sent.
                    _CurrentDevice.N2NetworkDevice.ChangedStatus();
                }
                catch { }
                // Creates the output and sends the message
                OperationStatusEventArgs message = new OperationStatusEventArgs(ProcedureType.DevicePolling, (object)_CurrentDevice.N2NetworkDevice.Status);
                m_OperationStatusHandler(this, message);
            }
        }
		#endregion
	}
}
