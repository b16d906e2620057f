/*
 * Scans or releases devices behind an FX master device, again as a BackgroundWorker job. First it
 * puts the master's N2 device into pass-through mode. Then it walks a list of address and flag
 * pairs. A true flag means the interface should try to add the device at that address through
 * pass-through, then name the matching FX device and signal its status change. A false flag means
 * that address is disconnected through the master.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System.ComponentModel;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public class ScanSubNetDeviceProcedure : IScanSubNetDeviceProcedure,IProcedure
    {
        private int _timeout;
        private int _ScanTimeout;
        private List<KeyValuePair<int, bool>> _addresses2scan;
        private IN2NetworkInterface _n2Interface;
        

        #region IProcedure Members

        public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;

        /// <summary>
        /// Returns true only when pass-through mode was set. It returns false when cancelled before
        /// starting or when that mode could not be set. It reports no progress and checks
        /// cancellation only once, at the start.
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            bool Result = false;

            if (worker.CancellationPending)
            {
                e.Cancel = true;
            } 
            else
            {
                // The parameters are read only after the cancellation check, so a cancelled run
                // never casts e.Argument.
                ScanSubNetDeviceProcedureParams param = (ScanSubNetDeviceProcedureParams)e.Argument;

                _timeout = param.Timeout;
                _ScanTimeout = param.ScanTimeOut;
                _n2Interface = param.N2Interface;
                _addresses2scan = param.AddressesList;

                // MasterDevice is cast to the concrete FxMasterDevice, so any other
                // IFxMasterDevice implementation throws InvalidCastException here.
                if (NetworkUtils.SetPassThroughMode(((FxMasterDevice)(param.MasterDevice)).N2NetworkDevice, true))
                {
                    for (int i = 0; i < _addresses2scan.Count; i++)
                    {
                        KeyValuePair<int, bool> kp = _addresses2scan[i];

                        if (kp.Value)
                        {
                            // Both the scan timeout and the general timeout are passed. When a
                            // params constructor without ScanTimeOut is used, the scan timeout is
                            // 0.
                            if (_n2Interface.AddPassThroughDeviceByAddress(Convert.ToByte(_addresses2scan[i].Key), _ScanTimeout, _timeout))
                            {
                                foreach (INetworkDevice dev in _n2Interface.Devices)
                                {
                                    if ((Convert.ToInt32(dev.LogicalAddress) == _addresses2scan[i].Key) &&
                                        ((IN2NetworkDevice)dev).IsFxDevice)
                                    {
                                        try
                                        {
                                            dev.Name = Utils.GetResxDeviceName("0x" + ((IN2NetworkDevice)dev).FamilyID.ToString("X4"));
                                            dev.Name = dev.Name + " (" + _addresses2scan[i].Key.ToString() + ")";
                                            ((IN2NetworkDevice)dev).ChangedStatus();
                                            // The search stops at the first matching FX device, or
                                            // at the first exception while naming it. The loop
                                            // then continues with the next pair.
                                            break;
                                        }
                                        catch
                                        {
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            // An address outside 0 to 255 makes Convert.ToByte throw, which ends
                            // the scan uncaught.
                            NetworkUtils.DisconnectDevice(((FxMasterDevice)(param.MasterDevice)).N2NetworkDevice, Convert.ToByte(_addresses2scan[i].Key));
                        }
                    }
                    Result = true;
                }
            }
            return Result;
        }


        public void Cancel()
        {
        }

        #endregion
    }
}
