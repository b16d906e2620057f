/*
 * Models the master device of a passthrough subnet: it keeps a list of the slave entries found on
 * it and builds worker requests to open or close the subnet and to attach or detach a slave. Each
 * Create method finds the matching procedure in the inherited procedure list and makes it the
 * current procedure. It then rewires that procedure's data-received and device-offline events to
 * this device's handlers. Finally it packages the procedure, with parameters carrying this device,
 * its timeout and its retry count, into a WorkerRequest at the given priority. The slave list and
 * the scanned flag change together: adding an entry sets the flag, and emptying the list clears
 * it.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.Common.Types;

namespace JALBERIO.FXCommProN2.Client
{
    internal class FxMasterDevice : FxDevice, IFxMasterDevice
    {
        #region Property Variables

        /// <summary>
        /// Slave entries recorded for this master. The field is internal, so other classes in the
        /// assembly can read and change it directly without going through the methods below.
        /// </summary>
        internal List<IPassthruDeviceInfo> _deviceInfos;
        /// <summary>
        /// True once an entry has been added; reset whenever the list becomes empty.
        /// </summary>
        internal bool _isPassthruScanned = false;
        internal bool _passthruEnabled = false;
        internal bool _hexModeEnabled = false;

        #endregion

        #region Constructor

        public FxMasterDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList,  List<eKeyDeviceOperation> supportedOperations)
            : base(netDev, valueProvider, proceduresList, supportedOperations)
        {
            _deviceInfos = new List<IPassthruDeviceInfo>();
        }

        public FxMasterDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, 
            List<IProcedure> proceduresList, List<eKeyDeviceOperation> supportedOperations, 
            List<KeyValuePair<byte, eDeviceErrors>> ErrorList, 
            int Timeout, int NumberOfRetries)
            : base(netDev, valueProvider, proceduresList, supportedOperations, ErrorList, Timeout, NumberOfRetries)
        {
            _deviceInfos = new List<IPassthruDeviceInfo>();
        }

        #endregion

        #region Propeties

        /// <summary>
        /// Returns the stored flag. Nothing in this class sets it, so it stays false unless other
        /// assembly code writes the internal field.
        /// </summary>
        public bool HexModeEnabled
        {
            get { return _hexModeEnabled; }
        }

        /// <summary>
        /// Read live from the wrapped network device's status rather than from a field kept here.
        /// </summary>
        public bool IsPassThroughEnabled
        {
            get { return _networkDevice.Status.IsPassThroughActive; }
        }

        /// <summary>
        /// Returns the list itself, not a copy, so changes a caller makes show up here.
        /// </summary>
        public List<IPassthruDeviceInfo> DeviceInfos
        {
            get
            {
                return _deviceInfos;
            }
        }

        public bool IsPassthruScanned
        {
            get { return _isPassthruScanned; }
        }

        #endregion

        #region Internal methods

        /// <summary>
        /// Appends without checking for an entry already present, so the same device can be listed
        /// twice.
        /// </summary>
        internal void AddSlaveDeviceEntry(IPassthruDeviceInfo DeviceInfo)
        {
            _deviceInfos.Add(DeviceInfo);
            _isPassthruScanned = true;
        }

        internal void RemoveSlaveDeviceEntry(byte Address)
        {
            // Iterates over a snapshot array because removing from a List while enumerating it
            // directly throws InvalidOperationException. Every entry with the address is removed,
            // not only the first.
            foreach (IPassthruDeviceInfo di in _deviceInfos.ToArray())
            {
                if (di.Address == Address)
                    _deviceInfos.Remove(di);
            }

            // Checked after every removal, so an address that matches nothing still clears the
            // flag when the list is empty.
            if (_deviceInfos.Count == 0)
                _isPassthruScanned = false;
        }

        internal void RemoveSlaveDeviceEntry(IPassthruDeviceInfo DeviceInfo)
        {
            foreach (IPassthruDeviceInfo di in _deviceInfos.ToArray())
            {
                // Matching uses the entry's Equals, which is reference equality unless the entry
                // type overrides it.
                if (di.Equals(DeviceInfo))
                    _deviceInfos.Remove(di);
            }

            if (_deviceInfos.Count == 0)
                _isPassthruScanned = false;
        }

        internal void ClearSlaveDevicesDictionary()
        {
            _deviceInfos.Clear();
            _isPassthruScanned = false;
        }

        /// <summary>
        /// Returns null when the procedure list holds no open-subnet procedure; the interface and
        /// IsPhysical go unchanged into the procedure parameters.
        /// </summary>
        internal WorkerRequest CreateOpenSubNetRequest(int priority, IN2NetworkInterface iFace, bool IsPhysical)
        {
            // Disposal is checked first, so a disposed device throws ObjectDisposedException even
            // when no procedure would have been found.
            if (_disposed)
                throw new ObjectDisposedException("N2Device");

            _currentProcedure = GetOpenSubNetProcedure();
            if (null != _currentProcedure)
            {
                // Removing before adding keeps each handler subscribed once, even when the same
                // procedure instance is reused for several requests. Removing a handler that was
                // never added does nothing.
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent += new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                ProcedureParams parms = new OpenSubNetProcedureParms(iFace,this,IsPhysical,_timeout,_numRetries);

                return new WorkerRequest(_currentProcedure, ProcedureType.OpenSubNet, parms, priority);
            }
            return null;
        }

        /// <summary>
        /// Same pattern as the open request; ForceApplicationToRun is handed to the close-subnet
        /// parameters unchanged.
        /// </summary>
        internal WorkerRequest CreateCloseSubNetRequest(int priority, bool ForceApplicationToRun)
        {
            if (_disposed)
                throw new ObjectDisposedException("N2Device");

            _currentProcedure = GetCloseSubNetProcedure();
            if (null != _currentProcedure)
            {
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent += new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                ProcedureParams parms = new CloseSubNetProcedureParms(this,ForceApplicationToRun, _timeout, _numRetries);

                return new WorkerRequest(_currentProcedure, ProcedureType.CloseSubNet, parms, priority);
            }
            return null;
        }

        /// <summary>
        /// Builds an attach request for the given passthrough device, or returns null when no
        /// attach procedure is configured.
        /// </summary>
        internal WorkerRequest CreateAttachDeviceRequest(int priority, IPassThroughDevice DeviceToAttach)
        {
            if (_disposed)
                throw new ObjectDisposedException("N2Device");

            _currentProcedure = GetAttachDeviceProcedure();
            if (null != _currentProcedure)
            {
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent += new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                ProcedureParams parms = new AttachDeviceProcedureParms(this,DeviceToAttach, _timeout, _numRetries);

                return new WorkerRequest(_currentProcedure, ProcedureType.AttachDevice, parms, priority);
            }
            return null;
        }

        internal WorkerRequest CreateDetachDeviceRequest(int priority, IPassThroughDevice DeviceToDetach)
        {
            if (_disposed)
                throw new ObjectDisposedException("N2Device");

            // Only the detach request locks on this device. Its procedure lookup and event
            // rewiring therefore cannot interleave with another thread holding the same lock,
            // while the other Create methods run without locking.
            lock (this)
            {
                _currentProcedure = GetDetachDeviceProcedure();
                if (null != _currentProcedure)
                {
                    _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                    _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                    _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                    _currentProcedure.DeviceOfflineEvent += new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                    ProcedureParams parms = new DetachDeviceProcedureParms(this, DeviceToDetach, _timeout, _numRetries);

                    return new WorkerRequest(_currentProcedure, ProcedureType.DetachDevice, parms, priority);
                }
                return null;
            }
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// get the procedure for opening the sub network
        /// </summary>
        /// <returns>an IOpenSubNetProcedure</returns>
        private IOpenSubNetProcedure GetOpenSubNetProcedure()
        {
            // The first procedure implementing the interface wins, so the order of the list given
            // to the constructor decides which one is used when several match.
            foreach (IProcedure ip in _proceduresList)
            {
                if (ip is IOpenSubNetProcedure)
                    return ip as IOpenSubNetProcedure;
            }
            return null;
        }

        /// <summary>
        /// get the procedure for closing the sub network
        /// </summary>
        /// <returns>an ICloseSubNetProcedure</returns>
        private ICloseSubNetProcedure GetCloseSubNetProcedure()
        {
            foreach (IProcedure ip in _proceduresList)
            {
                if (ip is ICloseSubNetProcedure)
                    return ip as ICloseSubNetProcedure;
            }
            return null;
        }

        private IAttachDeviceProcedure GetAttachDeviceProcedure()
        {
            foreach (IProcedure ip in _proceduresList)
            {
                if (ip is IAttachDeviceProcedure)
                    return ip as IAttachDeviceProcedure;
            }
            return null;
        }

        private IDetachDeviceProcedure GetDetachDeviceProcedure()
        {
            foreach (IProcedure ip in _proceduresList)
            {
                if (ip is IDetachDeviceProcedure)
                    return ip as IDetachDeviceProcedure;
            }
            return null;
        }
        #endregion
    }
}
