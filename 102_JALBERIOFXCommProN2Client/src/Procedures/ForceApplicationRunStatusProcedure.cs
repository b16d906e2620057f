/*
 * A background-worker procedure that starts or stops the application on an N2 network device by
 * changing its operation mode. Start sends Initialize and Stop sends Idle, both through
 * NetworkUtils.SendChangeOperationMode. Begin returns that call's result, or false when
 * cancellation is pending. Cancel does nothing.
 */
using System.ComponentModel;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Network.N2;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
	//**********************************************************************************************
	public class ForceApplicationRunStatusProcedure : IForceApplicationRunStatusProcedure
	{
		#region Declarations
		// DataReceived event declaration
		private OperationStatusHandler m_OperationStatusHandler;
		// Device offline event declaration
		private NetworkStatusHandler m_NetworkStatusHandler;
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
			// Stays false if cancellation is pending or Status is neither Start nor Stop, since
			// then no mode change is sent.
			bool result = false;

			if (worker.CancellationPending)
			{
				e.Cancel = true;
			}
			else
			{
				// Get the procedure parameters from the DoWorkEventArgs
				ForceApplicationRunStatusParms param = (ForceApplicationRunStatusParms)e.Argument;

                // Start maps to the Initialize mode, the same mode the subnet-close procedure uses
                // to force the application to run.
                if (param.Status == eForceApplicationStatus.Start)
                {
                    result = NetworkUtils.SendChangeOperationMode(param.Device.N2NetworkDevice, eOperationMode.Initialize);
                }
                else if (param.Status == eForceApplicationStatus.Stop)
                {
                    // Stop maps to the Idle mode.
                    result = NetworkUtils.SendChangeOperationMode(param.Device.N2NetworkDevice, eOperationMode.Idle);
                }
			}
            return result;
		}
		
		public  void Cancel()
		{
		}

		#endregion
	}
}
