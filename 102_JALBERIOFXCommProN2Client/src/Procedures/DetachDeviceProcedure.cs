/*
 * A background-worker procedure that detaches one N2 device from a network device. Begin unpacks
 * DetachDeviceProcedureParms from the worker argument and calls NetworkUtils.DetachDevice with the
 * target's address as a byte. It then sets the target's IsAttached flag to the opposite of the
 * result. There is no attachable check here, unlike the attach procedure. Begin returns false when
 * cancellation is pending, and Cancel does nothing.
 */
using System;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Network.N2;
using System.ComponentModel;
using JALBERIO.FXCommProN2.Client;


namespace JALBERIO.FXCommProN2.Client.Procedures
{
	//**********************************************************************************************
	public class DetachDeviceProcedure : IDetachDeviceProcedure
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
			bool result = false;

			// A pending cancellation is reported through e.Cancel, with no network call.
			if (worker.CancellationPending)
			{
				e.Cancel = true;
			}
			else
			{
				// Get the procedure parameters from the DoWorkEventArgs
				DetachDeviceProcedureParms param = (DetachDeviceProcedureParms)e.Argument;

                // Convert.ToByte throws OverflowException for an address outside 0–255.
                result = NetworkUtils.DetachDevice(param.Device.N2NetworkDevice, Convert.ToByte(param.DeviceToDetach.N2Address));

                // A failed detach leaves the device marked as attached.
                if (result)
                {
                    (param.DeviceToDetach as N2Device).IsAttached = false;
                }
                else
                {
                    (param.DeviceToDetach as N2Device).IsAttached = true;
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
