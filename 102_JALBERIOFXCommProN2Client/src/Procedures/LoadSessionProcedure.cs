/*
 * Re-checks each device of a loaded session against the network and reports one result per device
 * to the background worker. Begin copies the timeout, retry count and device list out of
 * LoadSessionProcedureParams. For FX devices it reads the family and profile IDs back and compares
 * them with the stored ones; other devices are only pinged. A mismatch either marks the device
 * offline or adopts the new profile ID, and in both cases asks the params' callback to drop the
 * device's watches. FX devices still online then get their firmware version and supported
 * operations refreshed, and each device's result codes go out as the ReportProgress user state.
 */
using System;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Class for cheking the new session file.
    /// </summary>
    public class LoadSessionProcedure : IProcedure
    {
        #region Publi Classes

        public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;
        public event DeviceRestartedHandler DeviceRestartedEvent;

        #endregion
        #region PRIVATE_MEMBERS

        /// <summary>
        /// Holds the timeout to be used.
        /// </summary>
        private int _timeout;

        /// <summary>
        /// Holds the number of retries to be used.
        /// </summary>
        private int _retries;

        private ReadOnlyCollection<IN2Device> _devices;

        /// <summary>
        /// Kept so Cancel can set the Cancel flag on the arguments of the running Begin call.
        /// </summary>
        protected DoWorkEventArgs _eDoWorkEventArgs;

        #endregion
        #region IProcedure Methods
        /// <summary>
        /// Starts the procedure.
        /// </summary>
        /// <param name="worker">Reference to a BackgroundWorker object.</param>
        /// <param name="e">Procedure's initial parameters object.</param>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            // These three strings are filled by GetApplicationIDfromDevice through ref and
            // declared once, so each device overwrites the previous device's values.
            string DeviceFamilyID = string.Empty;
            string DeviceApplicationName = string.Empty;
            string DeviceProfileID = string.Empty;
            bool bIsOfflineDetected = false;
            bool bIsFlagInfoGood = true;

            // -------------------------------

            LoadSessionProcedureParams EventParam = (LoadSessionProcedureParams)e.Argument;
            int percentComplete = 0;
            int increment = 0;
            IDeviceSerializationInfo deviceBuf = null;

            // -------------
            _eDoWorkEventArgs = e;
            _timeout = EventParam.Timeout;
            _retries = EventParam.NumberOfRetries;
            _devices = EventParam.N2Devices;
            // -------------
            
            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return false;
            }

            bool workResult = true;

            // Integer division: with 3 devices the increment is 33, so reports go out at 33, 66
            // and 99 percent.
            increment = 100 / _devices.Count;
            percentComplete = increment;

            foreach (N2Device device in _devices)
            {
                // Both flags are reset for every device, so one device's mismatch does not carry
                // into the next.
                bIsOfflineDetected = false;
                bIsFlagInfoGood = true;
                // Collects this device's result codes; an empty list after the checks means
                // success.
                deviceBuf = new DeviceSerializationInfo(device);

                if (device.NetworkDevice.IsFxDevice == true)
                {
                    try
                    {
                        // TRY TO PING IT
                        device.NetworkDevice.Ping(device.NetworkDevice.GetTimeout());

                        // The ping above uses the device's own timeout and its return value is not
                        // checked, so only an exception from it reaches the catch below; if the
                        // IDs can't be read, the device is reported as not found.
                        if (NetworkUtils.GetApplicationIDfromDevice(device.NetworkDevice, ref DeviceFamilyID, ref DeviceApplicationName, ref DeviceProfileID))
                        {
                            // A family mismatch is the stronger case: it marks the device offline
                            // and clears bIsFlagInfoGood, so the profile-ID branch below keeps the
                            // stored ID.
                            if (DeviceFamilyID.Equals(device.FamilyID) != true)
                            {
                                bIsOfflineDetected = true;
                                bIsFlagInfoGood = false;
                                deviceBuf.ReportCodes.Add(SerializationResult.eFamilyIdMismatch);

                                device.NetworkStatus = NetworkStatus.Offline;
                            }
                            // A profile mismatch alone leaves the network status as it was but
                            // adopts the profile ID just read from the device; the watches are
                            // still cleared.
                            if (DeviceProfileID.Equals((device as FxDevice)._applicationID) != true)
                            {
                                bIsOfflineDetected = true;
                                deviceBuf.ReportCodes.Add(SerializationResult.eApplicationIdMismatch);

                                if (bIsFlagInfoGood == true)
                                    (device as FxDevice)._applicationID = DeviceProfileID;
                            }
                            if (bIsOfflineDetected == true)
                            {
                                // Discards the stored profile and removes the device's watches
                                // through the params' callback.
                                _clearDevice(device, EventParam);
                            }
                        }
                        else
                        {
                            deviceBuf.ReportCodes.Add(SerializationResult.eDeviceNotFound);
                            device.NetworkStatus = NetworkStatus.Offline;
                        }
                    }
                    catch
                    {
                        // Any exception marks the device offline and is rethrown, which ends the
                        // whole procedure before this device's progress report is sent.
                        device.NetworkStatus = NetworkStatus.Offline;
                        deviceBuf.ReportCodes.Add(SerializationResult.eDeviceNotFound);
                        throw;
                    }

                    // Devices marked offline above skip the firmware reads; for the rest, failures
                    // in those reads throw out of Begin as ProcedureException.
                    if (device.NetworkStatus == NetworkStatus.Online)
                    {
                        // add Messages of different FW
                        _updateFxDeviceInfos(device);
                    }
                }
                else
                {
                    // it is not an FX Device...

                    if (device.NetworkDevice.Ping(_timeout) == false)
                    {
                        // Non-FX devices are only pinged, using the timeout taken from the params.
                        deviceBuf.ReportCodes.Add(SerializationResult.eDeviceNotFound);
                        device.NetworkStatus = NetworkStatus.Offline;
                    }
                }

                // No code recorded means every check passed.
                if (deviceBuf.ReportCodes.Count == 0)
                {
                    deviceBuf.ReportCodes.Add(SerializationResult.eDeviceSuccessLoaded);
                }

                // Update Labels
                worker.ReportProgress(percentComplete, deviceBuf);
                percentComplete += increment;

                // Cancel button
                if (worker.CancellationPending)
                {
                    // Cancellation stops after the current device has been reported; e.Cancel is
                    // not set here and Begin still returns true.
                    break;
                }
            }
            // workResult is only assigned once, so a completed or cancelled run returns true;
            // failures come back as exceptions or as per-device codes.
            return workResult;
        }

        public void Cancel()
        {
            // Only flags the stored arguments; Begin's loop watches worker.CancellationPending
            // instead.
            _eDoWorkEventArgs.Cancel = true;
        }
        #endregion
        #region PRIVATE METHODS

        /// <summary>
        /// Reads record 65533 into the start of the device's firmware-version buffer, then
        /// refreshes its supported operations. An N2Exception from UpdateNewFwVersion is only
        /// logged; any other failure of either step becomes a ProcedureException.
        /// </summary>
        private void _updateFxDeviceInfos(N2Device deviceBuf)
        {
            // This part is fixed.
            // Is not based on fmt file.
            // Now read the Application Version of the device
            byte[] RawData = null;
            try
            {
                RawData = deviceBuf.N2NetworkDevice.UploadRecord(65533);
                // A response longer than FwVersionStream makes CopyTo throw, which the outer catch
                // turns into a ProcedureException.
                RawData.CopyTo(deviceBuf.N2NetworkDevice.FwVersionStream, 0);
                
                try
                {
                    deviceBuf.N2NetworkDevice.UpdateNewFwVersion();
                }
                catch(N2Exception ex)
                {
                    Console.WriteLine("_updateFxDeviceInfos::UploadRecord FW_BUILD_NUMBER_VERSION error code:" + ex.ErrorCode);
                }
            }
            catch
            {
                throw new ProcedureException("LoadSessionProcedure", "Impossible update Fw Version");
            }
            try
            {
                deviceBuf.N2NetworkDevice.UpdateSupportedOperation();
            }
            catch
            {
                throw new ProcedureException("LoadSessionProcedure", "Impossible update supported operation");
            }
        }

        /// <summary>
        /// Casts to FxDevice, which holds because Begin calls it only from its FX branch.
        /// </summary>
        private void _clearDevice(N2Device deviceBuf, LoadSessionProcedureParams pars)
        {
            (deviceBuf as FxDevice).DiscardProfile();
 			//Remove multistate watch items associated with the device, which also removes any associated tabs and watches
            pars.RemoveWatchesByDevice(deviceBuf);
        }
        #endregion
    }
}
