using System;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.ComponentModel;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
	//**********************************************************************************************
	public class PointWriteProcedure : IPointWriteProcedure
	{
		#region Declarations
		private GenericN2Point _point;
		private IValue _newValue;

		private int _timeout;
		private int _retries;
		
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

		/// <summary>
		/// Runs on a BackgroundWorker thread. A pending cancellation is checked only once, before
		/// any device traffic, so a write that has started always runs through its read-back.
		/// </summary>
		public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
		{
			// Get the procedure parameters from the DoWorkEventArgs
			PointWithValueProcedureParams param = (PointWithValueProcedureParams)e.Argument;

			// The timeout and retry count are stored here, but this method never uses them.
			_timeout = param.Timeout;
			_retries = param.NumberOfRetries;

			if (worker.CancellationPending)
			{
				e.Cancel = true;
				return false;
			}
			else
			{
				try
				{
					// Assign point and value to be written
					_point = param.N2Point;

					// This value is sent to the device. The value reported afterwards is the one
					// read back, which may differ from it.
					_newValue = param.NewValue;

					// Initialize objects needed to create output object
					byte devAddress = Convert.ToByte(_point.DeviceAddress);
					byte writeResult;
					IValue valueToBeWritten;

					// Write value to point
					if (_point is ICommProCustomPoint)
					{
						// Write value to custom point
						_point.ValueProvider.WriteCustomPointValue(devAddress, (_point as ICommProCustomPoint).RecordID, _newValue);
						// The custom point write returns no status here, so the status sent with
						// the event is always 0.
						writeResult = (byte)0;

						// Assigns values to be read to verify the value in the custom point (software object)
						// Give time to update the custom point object
						System.Threading.Thread.Sleep(50);

						// Read back custom point value
						valueToBeWritten = _point.ValueProvider.ReadCustomPointValue(devAddress, (_point as ICommProCustomPoint).RecordID);
						
						if (m_OperationStatusHandler != null)
						{
							// Creates the output and sends the message
							OperationStatusAndValueEventArgs message = new OperationStatusAndValueEventArgs(ProcedureType.PointWrite, writeResult, valueToBeWritten);
							m_OperationStatusHandler(this, message);
						}
						return true;
					}
					else
					{
						// Other objects require a different set of parameters to write it
						byte regionIndex = Convert.ToByte(_point.RegionIndex);
						// Convert.ToByte throws when the region index or object number is not
						// numeric or is outside 0..255. The catch below then reports the device as
						// offline.
						byte pointIndex = Convert.ToByte(_point.ObjectNumber);
						
						// Write value based on both Device Address
						_point.ValueProvider.WritePointValue(devAddress, regionIndex, pointIndex, _newValue);
						// Give time to update FX Server's object. This way read back should 
						// return the correct value
						System.Threading.Thread.Sleep(50);
						// Read back point's value
						valueToBeWritten = _point.ValueProvider.ReadPointValue(devAddress, regionIndex, pointIndex, out writeResult);
						
						if (m_OperationStatusHandler != null)
						{
							// Creates the output and sends the message
							OperationStatusAndValueEventArgs message = null;

							message = new OperationStatusAndValueEventArgs(ProcedureType.PointWrite, writeResult, valueToBeWritten);
							m_OperationStatusHandler(this, message);
						}
						return true;
					}

				}
				catch
				{
					// Any exception in a write or read-back is handled as the device going
					// offline. Begin then returns false, and the event carries no status code.
					e.Cancel = true;
					if (m_NetworkStatusHandler != null)
					{
						m_NetworkStatusHandler(this);
					}
					return false;
				}
			}
		}

		public void Cancel()
		{
		}

		#endregion
	}
}
