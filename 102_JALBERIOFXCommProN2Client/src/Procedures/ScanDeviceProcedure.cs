/*
 * Scans a list of N2 addresses for FX devices. It runs inside a BackgroundWorker's DoWork handler
 * and reads its addresses, timeout and network interface from the ScanDeviceProcedureParams passed
 * as the work argument. For each address that the interface manages to add, the matching FX device
 * is named from its family ID and address, taken out of pass-through mode where supported, and
 * told its status changed. Progress is reported as a whole percentage of addresses processed.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System.ComponentModel;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public class ScanDeviceProcedure : IProcedure
    {
        private const bool IsFX = true;
        private int _timeout;
        private List<int> _addresses2scan;
        private IN2NetworkInterface _n2Interface;

        #region IProcedure Members

        public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;

        /// <summary>
        /// Returns false only when ReportProgress throws, as BackgroundWorker does if progress
        /// reporting is not enabled. Cancellation is checked once, before the loop, so a cancel
        /// requested during the scan does not stop it.
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            ScanDeviceProcedureParams param = (ScanDeviceProcedureParams)e.Argument;

            _timeout = param.Timeout;
            _addresses2scan = param.N2AddressesToScan;
            _n2Interface = param.N2Interface;

            int lastPercent = 0;
            // An empty list skips the loop, so the division below never sees a zero count.
            int numDevsToProcess = _addresses2scan.Count;

            if (worker.CancellationPending)
            {
                e.Cancel = true;
            }
            else
            {
                int count = 0;
                foreach (int address in _addresses2scan)
                {
                    // Convert.ToByte throws for addresses outside 0 to 255, and nothing here
                    // catches it, so such an address ends the scan.
                    if (_n2Interface.AddDeviceByAddress(Convert.ToByte(address), _timeout))
                    {
                        foreach (INetworkDevice dev in _n2Interface.Devices)
                        {
                            if ((Convert.ToInt32(dev.LogicalAddress) == address) &&
                                ((IN2NetworkDevice)dev).IsFxDevice)
                            {
                                try
                                {
                                    // For example, FamilyID 26 is looked up as "0x001A", and for
                                    // address 5 the name found for it gets " (5)" appended.
                                    dev.Name = Utils.GetResxDeviceName("0x"+((IN2NetworkDevice)dev).FamilyID.ToString("X4"));
                                    dev.Name = dev.Name  + " (" + address.ToString() + ")";

                                    if (Utils.IsServiceSupported(((IN2NetworkDevice)dev).SupportedOperation, eServicesList.PassThru))
                                    {
                                        NetworkUtils.SendChangeOperationMode(((IN2NetworkDevice)dev), eOperationMode.PassThroughMode_OFF);
                                    }
                                    

                                    ((IN2NetworkDevice)dev).ChangedStatus();
                                    // Only the first matching FX device is handled. An exception
                                    // while naming it or changing its mode also ends the search,
                                    // and the address still counts toward progress.
                                    break;
                                }
                                catch
                                {
                                    break;
                                }
                            }
                        }
                    }

                    count++;

                    // With 3 addresses, the steps are 33, 66 and 100. With 200 addresses, the
                    // first step truncates to 0 and is not reported, because only rises above the
                    // last value are sent.
                    int percentComplete = (int)((float)count / (float)numDevsToProcess * 100);
                    if (percentComplete > lastPercent)
                    {
                        lastPercent = percentComplete;
                        try
                        {
                            worker.ReportProgress(percentComplete, "Scanning");
                        }
                        catch (Exception)
                        {
                            return false;
                        }
                    }
                }
            }
           
            return true;
        }


        public void Cancel()
        {
        }
        #endregion
    }
}
