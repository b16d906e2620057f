using System;
using System.Collections.Generic;
using System.ComponentModel;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System.Threading;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Open a sub network
    /// The initial run mode of the Device is restored at the end of this procedure
    /// then Read the list of Devices connected on the sub-Net of the Device.
    /// </summary>
    public class OpenSubNetProcedure : IOpenSubNetProcedure
    {
        #region Constants

        /// <summary>
        /// A physical scan gets 5 minutes (300000 ms) before the wait gives up; mode changes get 2
        /// minutes (120000 ms).
        /// </summary>
        private const int PHYSICAL_SCAN_PROTECTION_TIMEOUT = 5 * 60 * 1000;			// 5 minutes
        private const int PROTECTION_TIME = 2 * 60 * 1000;						// 2 minutes

        /// <summary>
        /// First record of the slave device list; following records are read at 0xE501, 0xE502 and
        /// so on until the device reports the last one.
        /// </summary>
        private const ushort RECNUM_SLAVE_DEVICE_LIST = 0xE500;
        private const byte MASK_DEVICE_ATTACHED = 0x80;
        private const byte SHIFT_DEVICE_ATTACHED = 7;
        /// <summary>
        /// Shifting the masked byte right by 3 gives the connection type; 0x78 keeps bits 6 to 3,
        /// which all contribute after the shift.
        /// </summary>
        private const byte MASK_CONN_TYPE = 0x78;
        private const byte SHIFT_CONN_TYPE = 3;
        private const byte MASK_DEVICE_TYPE = 0x07;
        private const byte SHIFT_DEVICE_TYPE = 0;


        private event OperationStatusHandler _OnDataReceivedEvent;
        /// <summary>
        /// OperationStatus Event 
        /// Event fired when a return or a confirmation occured in the procedure.
        /// </summary>
        public event OperationStatusHandler DataReceivedEvent { add { _OnDataReceivedEvent += value; } remove { _OnDataReceivedEvent -= value; } }
        // Event à déclencher sur état déconnecté:
        private event NetworkStatusHandler _OnDeviceOfflineEvent;
        public event NetworkStatusHandler DeviceOfflineEvent { add { _OnDeviceOfflineEvent += value; } remove { _OnDeviceOfflineEvent -= value; } }
        #endregion

        #region Privates members

        private DoWorkEventArgs _e;


        private N2Device _CurrentDevice;


        private bool _bOperationRunning = false;

        /// Is the application stopped by that procedure?
        private bool _IsApplicationStoppedByThisProc = false;

        /// A protection timer
        private bool _TimerProtectionElapsed = false;
        private System.Threading.Timer _ProtectionTimer = null;
        #endregion

        /// <summary>
        /// Begin the procedure
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            Boolean Result = false;
            // Cleared by Cancel; the wait loops poll it every 250 ms to stop early.
            _bOperationRunning = true;

            _e = e;

            if (worker.CancellationPending)
            {
                _e.Cancel = true;
            }
            else
            {
                // Recuperation de la requete.
                OpenSubNetProcedureParms Params = (OpenSubNetProcedureParms)e.Argument;

                // Get the device to communicate with.
                _CurrentDevice = Params.Device;

                // Slave devices connected on the sub-Net of the Device
                List<IPassthruDeviceInfo> SlaveDeviceTable = null;
                // Reset on every run so the run mode is restored only when this run set the device
                // to idle.
                _IsApplicationStoppedByThisProc = false;
                bool bNoProblem = true;


                // Everything below is skipped when the device does not list pass-through among its
                // supported services.
                if (Utils.IsServiceSupported(_CurrentDevice.N2NetworkDevice.SupportedOperation, eServicesList.PassThru))
                {
                    // if Device is controller, disable the pass through mode, if it is enabled.
                    if (_CurrentDevice is FxMasterDevice)
                    {
                        if (((FxMasterDevice)_CurrentDevice).IsPassThroughEnabled &&
                            (!NetworkUtils.SetPassThroughMode(((FxMasterDevice)_CurrentDevice).N2NetworkDevice, false)))
                        {
                            bNoProblem = false;
                        }
                    }
                    else // master device only
                    {
                        // Only a master device can open its sub-net; any other device type is
                        // reported as a pass-through disabling error.
                        bNoProblem = false;
                    }

                    if (bNoProblem)
                    {
                        // When no physical scan is asked for, the list is read directly from the
                        // device without changing its run mode.
                        if (!Params.PerformPhysicalScan || _PerformPhysicalScan())
                        {
                            _SendOperationStatusEvent(eOpenSubNetResult.ReadingSlaveDeviceList);

                            // Slave devices on Net
                            SlaveDeviceTable = _GetSubNetDeviceTab(_CurrentDevice.N2NetworkDevice);
                            if (SlaveDeviceTable != null)
                            {
                                // An empty list counts as failure even though the read itself
                                // succeeded.
                                if (SlaveDeviceTable.Count != 0)
                                {
                                    // Indicate the scanned devices
                                    List<byte> ScannedAddresses = new List<byte>();

                                    // Find the addresses of the devices present on the sub-net
                                    const int MAX_ADDRESS_ON_SUBNET = 255;

                                    // Probes every address from 1 to 255 with a 30 argument each,
                                    // so this step can take long on a sparse net.
                                    for (int i = 1; i <= MAX_ADDRESS_ON_SUBNET; i++)
                                    {
                                        // Checks if there is one device with this address on the sub-net
                                        if (Params.CurrentInterface.IsDeviceExistingOnTheNet((byte)i, 30))
                                        {
                                            ScannedAddresses.Add((byte)i);
                                        }
                                    }

                                    // Extract the list of Device
                                    // search if device addresses in the list are scanned on the network
                                    for (int i = 0; i < SlaveDeviceTable.Count; i++)
                                    {
                                        for (int k = 0; k < ScannedAddresses.Count; k++)
                                        {
                                            // A listed address that also answers the probe is
                                            // rebuilt with its last flag set; the entry is
                                            // replaced because the info object is read-only.
                                            if (SlaveDeviceTable[i].Address == ScannedAddresses[k])
                                            {
                                                // Build a new DeviceInfo
                                                SlaveDeviceTable[i] = new PasstrhuDeviceInfo(SlaveDeviceTable[i].Address, SlaveDeviceTable[i].DeviceType, SlaveDeviceTable[i].ConnectionType, SlaveDeviceTable[i].IsAttached, true);
                                                break;
                                            }
                                        }
                                    }

                                    Result = true;
                                }
                                else
                                {
                                    // Handle Error : not a single Slave has answered
                                    _SendOperationStatusEvent(eOpenSubNetResult.DeviceListEmpty);
                                }
                            }
                            else
                            {
                                // Handle Error : Error on reading Slave Device list
                                _SendOperationStatusEvent(eOpenSubNetResult.ReadingSlaveDeviceListError);
                            }
                        }
                        else
                        {
                            // Handle Error : Physical scan has failed
                            _SendOperationStatusEvent(eOpenSubNetResult.ReadingSlaveDeviceListError);
                        }
                    }
                    else
                    {
                        // Handle Error : Disabling the pass through mode has failed.
                        _SendOperationStatusEvent(eOpenSubNetResult.DisablingPassThroughError);
                    }
                }
                else
                {
                    // Handle Error : PassThru is not supported
                    _SendOperationStatusEvent(eOpenSubNetResult.PassThroughNotSupported);
                }

                // Clean up context
                // Set Device in last mode, if it is not already in that mode.
                if (_IsApplicationStoppedByThisProc)
                {
                    // Restoring the run mode is tried even after an earlier error, so the device
                    // is not left idle by this procedure.
                    _SendOperationStatusEvent(eOpenSubNetResult.SettingDeviceToRun);

                    if (NetworkUtils.SendChangeOperationMode(_CurrentDevice.N2NetworkDevice, eOperationMode.Initialize))
                    {
                        if (!_WaitForDeviceRunning(_CurrentDevice.N2NetworkDevice, PROTECTION_TIME))
                        {
                            // Handle Error : Setting Device to Run has failed.
                            _SendOperationStatusEvent(eOpenSubNetResult.SettingDeviceToRunError);

                            // Do not exit we want to send result 
                        }
                    }
                    else
                    {
                        // Handle Error : Set Device in Initialize Mode has failed.
                        _SendOperationStatusEvent(eOpenSubNetResult.SettingDeviceToRunError);

                        // Do not exit we want to send result 
                    }
                }

                // The table is published whether or not the procedure succeeded; on failure it may
                // be null or unmarked.
                OperationOpenSubNetProcedureEventArgs Event = new OperationOpenSubNetProcedureEventArgs(ProcedureType.OpenSubNet, SlaveDeviceTable);
                // Unlike the status helper, this call does not check for subscribers and throws if
                // none are registered.
                _OnDataReceivedEvent(this, Event);
                _SendDeviceUpdateStatusEvent();

                if (Result)
                {
                    _SendOperationStatusEvent(eOpenSubNetResult.OpenSubNetProcedureOk);
                    return true;
                }
            }
            return false;
        }

        public void Cancel()
        {
            // indicate CancellationPending
            _e.Cancel = true;
            _bOperationRunning = false;
        }

        private bool _PerformPhysicalScan()
        {
            // A non-zero status means the application is running; it must be set to idle before
            // the scan, and the flag records that the run mode must be restored later.
            if ((byte)((FxDevice)_CurrentDevice).FxStatus != 0)
            {

                _SendOperationStatusEvent(eOpenSubNetResult.SettingDeviceToIdle);

                if (NetworkUtils.SendChangeOperationMode(_CurrentDevice.N2NetworkDevice, eOperationMode.Idle))
                {
                    if (!_WaitForDeviceIdle(_CurrentDevice.N2NetworkDevice, PROTECTION_TIME))
                    {
                        // Handle Error : SettingDeviceToIdle has failed.
                        _SendOperationStatusEvent(eOpenSubNetResult.SettingDeviceToIdleError);
                        // exit.
                        return false;
                    }
                    else
                    {
                        _IsApplicationStoppedByThisProc = true;
                    }
                }
                else
                {
                    // Handle Error : SettingDeviceToIdle.
                    _SendOperationStatusEvent(eOpenSubNetResult.SettingDeviceToIdleError);
                    // exit.
                    return false;
                }

            }

            // Scanning the Local Sub-Net
            _SendOperationStatusEvent(eOpenSubNetResult.SubNetScanning);
            // The scan is started by a mode change; the wait then polls until the device leaves
            // the busy state.
            if (NetworkUtils.SendChangeOperationMode(_CurrentDevice.N2NetworkDevice, eOperationMode.PassThroughScanLocalNetwork))
            {
                if (!_WaitForDeviceReady(_CurrentDevice.N2NetworkDevice, PHYSICAL_SCAN_PROTECTION_TIMEOUT))
                {
                    _SendOperationStatusEvent(eOpenSubNetResult.SubNetScanningError);
                    return false;
                }
                else
                {
                    return true;
                }
            }
            else
            {
                _SendOperationStatusEvent(eOpenSubNetResult.SubNetScanningError);
                return false;
            }
        }

        private List<IPassthruDeviceInfo> _GetSubNetDeviceTab(IN2NetworkDevice NetDev)
        {
            byte[] RecordDataList = null;
            bool bLast = true;

            ushort Record = RECNUM_SLAVE_DEVICE_LIST;
            List<IPassthruDeviceInfo> SlaveDeviceList = new List<IPassthruDeviceInfo>();
            Int32 Offset;

            // Number of Slave
            byte NumberOfSlave = 0xFF;
            try
            {
                do
                {

                    // Each record holds byte 0 the total count, byte 1 the entries in this record,
                    // then two bytes per entry: flags and address.
                    RecordDataList = NetDev.UploadRecord(Record, out bLast);
                    if (NumberOfSlave == 0xFF)
                    {
                        NumberOfSlave = RecordDataList[0];
                    }

                    // Number of Device for this record
                    byte NbRecordDevice = RecordDataList[1];

                    Offset = 2;

                    for (int i = 0; i < NbRecordDevice; i++)
                    {
                        //	<List length> XX	
                        //  For each Device in list :
                        //      bit 7 = device attached, 
                        //	    bits 6:3 connection type, 
                        //	    bits 2:0 device type	(pas de repondeur  sur ce poste)
                        //      <device ID>	(XX)
                        ePassthruConnectionType Conn = (ePassthruConnectionType)((RecordDataList[Offset] & MASK_CONN_TYPE) >> SHIFT_CONN_TYPE);
                        bool Attached;
                        // A clear bit 7 or a NONE connection type both mean not attached.
                        if (((RecordDataList[Offset] & MASK_DEVICE_ATTACHED) != MASK_DEVICE_ATTACHED) ||
                            (Conn == ePassthruConnectionType.NotConnected))
                        {
                            Attached = false;
                        }
                        else
                        {
                            Attached = true;
                        }
                        eDeviceType Type = (eDeviceType)(RecordDataList[Offset] & MASK_DEVICE_TYPE);
                        Offset += 1;

                        byte Address = RecordDataList[Offset];
                        Offset += 1;

                        SlaveDeviceList.Add(new PasstrhuDeviceInfo(Address, Type, Conn, Attached, false));
                    }
                    // The record number keeps increasing until the device flags the last record.
                    Record += 1;

                }
                while (!bLast);
            }
            catch (Exception ex)
            {
                // Any read failure yields null; a NACK and a silent device are reported
                // separately, and the silent case also raises the offline event.
                if (ex is N2Exception)
                {
                    if (((N2Exception)ex).IS_NackCode)
                    {
                        // Handle Error : The Slave Nacked
                        _SendOperationStatusEvent(eOpenSubNetResult.DeviceHasNacked);
                    }
                    else
                    {
                        // Handle Error : The Slave didn't answered (Timeout)
                        _SendOperationStatusEvent(eOpenSubNetResult.DeviceHasNoReplied);
                    }
                }
                else
                {
                    // Handle error : Not handled
                    _SendOperationStatusEvent(eOpenSubNetResult.NotHandledError);
                }

                return null;
            }
            // test if the number of Slave is the same as the number Message
            if ((int)SlaveDeviceList.Count != NumberOfSlave)
            {
                // Handle Error : The number of Slave read in the record is not conform to the NumberOfSlave value in the sub Net Record
                _SendOperationStatusEvent(eOpenSubNetResult.ReadingSlaveDeviceListError);
                return null;
            }
            else
            {
                return SlaveDeviceList;
            }
        }

        private void _SendOperationStatusEvent(eOpenSubNetResult OpenSubNetResult)
        {
            if (_OnDataReceivedEvent != null)
            {
                OperationStatusEventArgs Event = new OperationStatusEventArgs(ProcedureType.OpenSubNet, OpenSubNetResult);
                _OnDataReceivedEvent(this, Event);
            }

            if (OpenSubNetResult == eOpenSubNetResult.DeviceHasNoReplied)
            {
                // Raised without a subscriber check, so a missing handler throws here.
                _OnDeviceOfflineEvent(this);
            }
        }

        private void _SendDeviceUpdateStatusEvent()
        {
            if (_OnDataReceivedEvent != null)
            {
                try
                {
                    // Errors from refreshing the status are ignored so the status event is still
                    // sent.
                    _CurrentDevice.N2NetworkDevice.ChangedStatus();
                }
                catch { }
                OperationStatusEventArgs Event = new OperationStatusEventArgs(ProcedureType.DevicePolling, _CurrentDevice.N2NetworkDevice.Status);
                _OnDataReceivedEvent(this, Event);
            }
        }


        /// Timer callback 
        private void _TimeOutProtectionCallBack(Object stateInfo)
        {
            _TimerProtectionElapsed = true;
        }


        /// Protection timer managing methods
        private void _StartProtectionTimer(int Time)
        {
            _TimerProtectionElapsed = false;
            TimerCallback timerDelegate =
                new TimerCallback(_TimeOutProtectionCallBack);

            // A due time in ms and a period of 0 make the timer fire once, only setting the
            // elapsed flag.
            _ProtectionTimer = new System.Threading.Timer(timerDelegate, null, Time, 0);
        }
        private void _KillProtectionTimer()
        {
            _ProtectionTimer.Dispose();
            _ProtectionTimer = null;
        }

        /// Methods managing device run mode
        private bool _WaitForDeviceReady(IN2NetworkDevice Device, int WaitTimeOut)
        {
            // The device gets 2 seconds to act on the mode change before its status is polled.
            Thread.Sleep(2000);
            _StartProtectionTimer(WaitTimeOut);
            N2DeviceStatus Status = new N2DeviceStatus();

            do
            {
                try
                {
                    // Read errors are swallowed; the previous status is kept and polling goes on
                    // until the timer elapses.
                    Status = Device.ReadStatus();
                }
                catch { }

                Thread.Sleep(250);
                // Has the user canceled the worker thread?				
                if (!_bOperationRunning)
                {
                    _KillProtectionTimer();
                    return false;
                }
            }
            while (Status.RunMode == N2DeviceStatus.eRunMode.BUSY &&
                    !_TimerProtectionElapsed);

            _KillProtectionTimer();

            // Success needs both the timer not elapsed and the busy state left; a status read just
            // as the timer fires counts as a failure.
            if (!_TimerProtectionElapsed &&
                Status.RunMode != N2DeviceStatus.eRunMode.BUSY)
            {
                return true;
            }
            return false;
        }

        private bool _WaitForDeviceIdle(IN2NetworkDevice Device, int WaitTimeOut)
        {
            Thread.Sleep(2000);
            _StartProtectionTimer(WaitTimeOut);
            N2DeviceStatus Status = new N2DeviceStatus();

            do
            {
                try
                {
                    Status = Device.ReadStatus();
                }
                catch { }

                Thread.Sleep(250);
                // Has the user canceled the worker thread?				
                if (!_bOperationRunning)
                {
                    _KillProtectionTimer();
                    return false;
                }
            }
            while (Status.RunMode != N2DeviceStatus.eRunMode.IDLE &&
                    !_TimerProtectionElapsed);

            _KillProtectionTimer();

            if (!_TimerProtectionElapsed &&
                Status.RunMode == N2DeviceStatus.eRunMode.IDLE)
            {
                return true;
            }
            return false;
        }

        private bool _WaitForDeviceRunning(IN2NetworkDevice Device, int WaitTimeOut)
        {
            Thread.Sleep(2000);
            _StartProtectionTimer(WaitTimeOut);
            N2DeviceStatus Status = new N2DeviceStatus();

            do
            {
                try
                {
                    Status = Device.ReadStatus();
                }
                catch { }

                Thread.Sleep(250);
                // Has the user canceled the worker thread?				
                if (!_bOperationRunning || Status.ErrorFlag)
                {
                    _KillProtectionTimer();
                    return false;
                }
            }
            while (Status.RunMode != N2DeviceStatus.eRunMode.WORKING &&
                    !_TimerProtectionElapsed);

            _KillProtectionTimer();

            if (!_TimerProtectionElapsed &&
                Status.RunMode == N2DeviceStatus.eRunMode.WORKING)
            {
                return true;
            }
            return false;
        }
    }
}
