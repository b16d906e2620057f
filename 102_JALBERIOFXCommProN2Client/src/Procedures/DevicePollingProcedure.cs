/*
 * Runs one status poll of a device inside a BackgroundWorker and reports the result through
 * events. The device, timeout and retry count come from DevicePollingProcedureParams passed as
 * DoWorkEventArgs.Argument. Devices implementing IFxDevice must return a family ID that matches
 * the cached one before a status request is sent, while other devices are only pinged.
 * DeviceOfflineEvent fires when such a check fails, DataReceivedEvent carries a new status, and
 * Begin's return value tells whether the poll succeeded.
 */
using System;
using System.Threading;
using System.ComponentModel;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Runtime.Serialization.Formatters.Binary;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
	public class DevicePollingProcedure : IDevicePollingProcedure
	{
		private int _timeout;
		private int _retries;
		private N2Device _device;
		public event OperationStatusHandler DataReceivedEvent;
		public event NetworkStatusHandler DeviceOfflineEvent;
		public event DeviceRestartedHandler DeviceRestartedEvent;

		/// <summary>
		/// The FamilyID local starts empty and is filled by GetFamilyIDfromDevice; only a true
		/// return from that call makes it comparable with the cached value.
		/// </summary>
		public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
		{
			string FamilyID = String.Empty;
			bool returnValue = true;

			DevicePollingProcedureParams tempParams = (DevicePollingProcedureParams)e.Argument;
			_timeout = tempParams.Timeout;
			_retries = tempParams.NumberOfRetries;
			_device = tempParams.N2Device;

			// Cancellation is checked once, before any network traffic; after that the poll runs
			// to the end.
			if (worker.CancellationPending)
			{
				e.Cancel = true;
				return false;
			}

			if (_device is IFxDevice)
			{
				// A device cached as online raises DeviceOfflineEvent when the family ID cannot be
				// read, does not match, or the status request fails.
				if (_device.NetworkStatus == NetworkStatus.Online)
				{
					if (NetworkUtils.GetFamilyIDfromDevice(_device.N2NetworkDevice, ref FamilyID))
					{
						returnValue = true;
						if (((IFxDevice)_device).FamilyID == FamilyID)
						{
							if (!SendAndManageStatusRequest())
							{
								DeviceOfflineEvent(this);
								returnValue = false;
							}
						}
						else
						{
                            DeviceOfflineEvent(this);
							returnValue = false;
						}
					}
					else
					{
						DeviceOfflineEvent(this);
						returnValue = false;
					}
				}
				else
				{
					// A device cached as offline stays silent when the ping or the family ID read
					// fails; only a family ID mismatch raises DeviceOfflineEvent, and a matching
					// ID returns true whatever the status request returns.
					returnValue = false;
					if (_device.N2NetworkDevice.Ping(_timeout))
					{
						// try to read the family ID
						if (NetworkUtils.GetFamilyIDfromDevice(_device.N2NetworkDevice, ref FamilyID))
						{
							returnValue = true;
							// does the family ID match my cached value?
							if (((IFxDevice)_device).FamilyID == FamilyID)
							{
								// reply, invoke the Receive event handler
								SendAndManageStatusRequest();
							}
							else
							{
								DeviceOfflineEvent(this);
								returnValue = false;
							}
						}
					}
				}
			}
			else	// not a FX!
			{
				// Online and reachable, or offline and unreachable, raises nothing and returns
				// true; only the offline-to-reachable case reports Online.
				bool connected= _device.N2NetworkDevice.Ping(_timeout);
				// if cache says ONLINE and the device cannot be pinged, notify the user
				if (_device.NetworkStatus == NetworkStatus.Online && !connected)
				{
					DeviceOfflineEvent(this);
					returnValue = false;
				}
				else
				{
					if (_device.NetworkStatus == NetworkStatus.Offline)
					{
						if(connected)
						{
							// reply, invoke the Receive event handler
							OperationStatusEventArgs args = new OperationStatusEventArgs(ProcedureType.DevicePolling, NetworkStatus.Online);
							DataReceivedEvent(this, args);
						}
					}
				}
			}
			return returnValue;
		}

		public void Cancel()
		{
		}

		/// <summary>
		/// Reports a status only when the cached status is not Online or the device says its status
		/// changed, reading the file system first when that service is supported; it returns false
		/// on any failure except InvalidOperationException for a device cached as online.
		/// </summary>
		private bool SendAndManageStatusRequest()
		{
			try
			{
				if ((_device.NetworkStatus != NetworkStatus.Online) || (_device.N2NetworkDevice.ChangedStatus() == true))
				{
					// add the file system reading
					if (Utils.IsServiceSupported(_device.N2NetworkDevice.SupportedOperation, eServicesList.FileSystem))
					{
						JalberioFileSystemInfo JalberioFs = null;
						NetworkUtils.GetFileSystem(_device.N2NetworkDevice, ref JalberioFs);
						((FxDevice)_device).SetFileSystem(JalberioFs);
					}
                    OperationStatusEventArgs args = new OperationStatusEventArgs(ProcedureType.DevicePolling, _device.N2NetworkDevice.Status);
                    DataReceivedEvent(this, args);
                }
				return true;
			}
			catch (InvalidOperationException)
			{
				if (_device.NetworkStatus == NetworkStatus.Online)
				{
					// the device is simply down, and it's status not updated
					// will be updated by the supervisor
					return true;
				}
				else
				{
					return false;
				}
			}
			catch (Exception)
			{
				return false;
			}
		}
	}

	class DevicePollingProcedureParams : ProcedureParams
	{
		private N2Device _device;

		/// <summary>
		/// Leaves timeout and retry count to the ProcedureParams parameterless constructor.
		/// </summary>
		public DevicePollingProcedureParams(N2Device device)
		{
			_device = device;
		}

		public DevicePollingProcedureParams(N2Device device, int timeout, int numberOfRetries)
			:base(timeout, numberOfRetries)
		{
			_device = device;
		}

		public N2Device N2Device
		{
			get { return _device; }
		}
	}
}
