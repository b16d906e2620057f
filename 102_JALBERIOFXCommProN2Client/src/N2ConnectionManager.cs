/*
 * Manages the client side of one network link: it keeps the server's interface list sorted, opens
 * and closes the chosen interface, dials or connects directly, and turns scan requests into queued
 * worker jobs. Open and Close store the current interface, and Open and Connect set the connection
 * type that later calls read. Connect and Disconnect act on whatever interface Open or Close last
 * stored, so one of those must run first. Scan and ScanSubNet build a procedure with its
 * parameters and enqueue it at standard priority, and drop the request when the worker queue is
 * full.
 */
using System;
using System.IO.Ports;
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    #region Connection Manager - CLIENT SIDE

    internal class N2ConnectionManager
    {
        /// <summary>
        /// The scan timeout is in seconds and the general timeout in milliseconds, as the
        /// constructor's comments state; SetNetworkParameters scales both.
        /// </summary>
        private const int DEFAULT_SCAN_TIMEOUT = 30;
        private const int DEFAULT_TIMEOUT = 300;

        private const int DEFAULT_RETRIES = 3;

        private const int DEFAULT_BAUD_RATE = 9600;

        private IN2NetworkInterface _interface;
        private List<IN2NetworkInterface> _interfaces;
        private int _numComPorts;
        private Worker _worker;
        private int _ScanTimeout;
        private int _timeout;
        private int _numRetries;
        private ConnectionType _connType;

        public N2ConnectionManager(IN2NetworkServer server, Worker worker)
        {
            _worker = worker;
            // Serial ports are counted once here, so ports added later are not reflected in
            // COMPortsNumber.
            _numComPorts = SerialPort.GetPortNames().Length;
            _interfaces = server.NetworkInterfaces;
            // Sorting here sets the order that Interfaces returns: by Name, then by UserName
            // length.
            _interfaces.Sort(new Comparison<IN2NetworkInterface>(ComCompare));
            // Default timeout in seconds     
            _ScanTimeout = DEFAULT_SCAN_TIMEOUT;
            // Default timeout in milliseconds.
            _timeout = DEFAULT_TIMEOUT;
            // Default number of retries.
            _numRetries = DEFAULT_RETRIES;
        }

        public List<IN2NetworkInterface> Interfaces()
        {
            return _interfaces;
        }

        public IN2NetworkInterface CurrentN2NetworkInterface
        {
            get 
            {
                return _interface; 
            }
        }

        /// <summary>
        /// Orders interfaces by Name. When the names are equal, the UserName lengths are compared
        /// as decimal text with string.Compare.
        /// </summary>
        public int ComCompare(INetworkInterface x, INetworkInterface y)
        {
            int returnVal = 0;
            returnVal = string.Compare(x.Name, y.Name);
            if (returnVal == 0)
            {
              int xLen =  x.UserName.Length;
              returnVal = string.Compare(xLen.ToString(), y.UserName.Length.ToString());
            }
            return returnVal;
        }

        public int COMPortsNumber
        {
            get
            {
                return _numComPorts;
            }
        }

        public ConnectionType ConnectionType
        {
            get
            {
                return _connType;
            } 
        }

        /// <summary>
        /// Stores COMPort as the current interface first, so it stays current even if opening
        /// fails. The port is opened only when it is not already open; result is then the port's
        /// Open code, and any non-zero code throws. A port that was already open skips that step
        /// and leaves result at -1. For DirectConnection a modem init string is sent through
        /// Connect, and a failure throws. On success the type becomes DirectConnection; otherwise
        /// it becomes N2Connection only when this call opened the port.
        /// </summary>
        public int Open(IN2NetworkInterface COMPort, ConnectionType connType, int baudRate)
        {
            int result = -1;
            _interface = COMPort;

            if (!_interface.IsOpened)
            {
                result = _interface.Open(baudRate);
                if (0 != result)
                {
                    throw new NetworkException(eNetworkError.KEY_NET_ERROR_FAIL_OPEN_PORT);
                }

                _connType = ConnectionType.N2Connection;
            }

             if (connType == ConnectionType.DirectConnection)
             {
                if (!_interface.Connect("initmodem=>HELO JALBERIO"))
                {
                    result = -1;
                    throw new NetworkException(eNetworkError.KEY_NET_ERROR_FAIL_DIR_CONN);
                }
                _connType = ConnectionType.DirectConnection;
             }
            return result;
        }

        /// <summary>
        /// A null interface counts as already closed and returns 0. Otherwise the link is
        /// disconnected before the port is closed, and the worker queue is cleared so no queued job
        /// runs on the closed port. The result is the port's Close code, or 0 when the port was not
        /// open.
        /// </summary>
        public int Close(IN2NetworkInterface COMPort, ConnectionType connType)
        {
            int result = -1;
            if (COMPort == null)
            {
                result = 0;
            }
            else
            {
                _interface = COMPort;

                if (_interface.IsConnected)
                {
                    _interface.Disconnect();
                }
                if (_interface.IsOpened)
                {
                    result = _interface.Close();
                }
                else
                {
                    result = 0;
                }
                _worker.ClearQueue();
            }
            return result;
        }

        /// <summary>
        /// Dials through the current interface set by Open or Close, sending the number as a phone=
        /// parameter. Only a successful dial switches the connection type to DialUpConnection.
        /// </summary>
        public bool Connect(string connectionNumber)
        {
            bool result = _interface.Connect("phone=" + connectionNumber.ToString());
            if (result)
            {
                _connType = ConnectionType.DialUpConnection;
            }
            return result;
        }

        public bool Disconnect(IN2NetworkInterface COMPort)
        {
            return _interface.Disconnect();
        }

        /// <summary>
        /// Uses the manager's current scan timeout. When the worker reports full, the request is
        /// dropped and the caller gets no notice.
        /// </summary>
        public void Scan(List<int> addresses2scan, IN2NetworkInterface iface)
        {
            if (!_worker.IsFull)
            {
                WorkerRequest req = _createRequest(addresses2scan, iface);
                _worker.Enqueue(req);
            }
        }

        public void Scan(List<int> addresses2scan, IN2NetworkInterface iface, int timeout, int numberOfRetries)
        {
            if (!_worker.IsFull)
            {
                WorkerRequest req = _createRequest(addresses2scan, iface, timeout, numberOfRetries);
                _worker.Enqueue(req);
            }
        }

        public void ScanSubNet(IFxMasterDevice masterDev, List<KeyValuePair<int, bool>> AdressesList, IN2NetworkInterface iface)
        {
            if (!_worker.IsFull)
            {
                WorkerRequest req = _createScanSubNetRequest(masterDev, AdressesList, iface);
                _worker.Enqueue(req);
            }
        }

        public void ScanSubNet(IFxMasterDevice masterDev, List<KeyValuePair<int, bool>> AddressesList, IN2NetworkInterface iface, int timeout, int numberOfRetries)
        {
            if (!_worker.IsFull)
            {
                WorkerRequest req = _createScanSubNetRequest(masterDev, AddressesList, iface, timeout, numberOfRetries);
                _worker.Enqueue(req);
            }
        }

        /// <summary>
        /// A multiplier of 1 restores the defaults; any other value also doubles the product. For
        /// example, 2 gives a scan timeout of 2*30*2 = 120 and a timeout of 2*300*2 = 1200, while 1
        /// gives 30 and 300.
        /// </summary>
        public void SetNetworkParameters(int TimeoutMultiplier, int NumberOfRetries)
        {
            if (TimeoutMultiplier != 1)
            {
                _ScanTimeout = 2 * DEFAULT_SCAN_TIMEOUT * TimeoutMultiplier;
                _timeout = 2 * DEFAULT_TIMEOUT * TimeoutMultiplier; 
            }
            else
            {
                _ScanTimeout = DEFAULT_SCAN_TIMEOUT * TimeoutMultiplier;
                _timeout = DEFAULT_TIMEOUT * TimeoutMultiplier;
            }

            _numRetries = NumberOfRetries;

            // Only devices already on the current interface get the new values now; later
            // default-overload scans read them from the stored fields.
            if ((null != _interface) && (_interface.Devices.Count > 0))
            {
                // Set timeout and number of retries to already opened devices
                foreach (IN2NetworkDevice dev in _interface.Devices)
                {
                    dev.SetNetworkParameters(_timeout, _numRetries);
                }
            }
        }

        #region Helper Methods 
        /// <summary>
        /// Builds a standard-priority scan job that carries the address list, the interface and the
        /// current scan timeout.
        /// </summary>
        private WorkerRequest _createRequest(List<int> addresses2scan, IN2NetworkInterface iface)
        {
            IProcedure procedure = new ScanDeviceProcedure();
            ScanDeviceProcedureParams parms = new ScanDeviceProcedureParams(addresses2scan, iface, _ScanTimeout);
            int workerPriority = (int)eWorkerPriority.WORKER_STD_PRIORITY;
            WorkerRequest req = new WorkerRequest(procedure, ProcedureType.Scan, parms, workerPriority);

            return req;
        }

        private WorkerRequest _createRequest(List<int> addresses2scan, IN2NetworkInterface iface, int timeout, int numberOfRetries)
        {
            IProcedure procedure = new ScanDeviceProcedure();
            ScanDeviceProcedureParams parms = new ScanDeviceProcedureParams(addresses2scan, iface, timeout, numberOfRetries);
            int workerPriority = (int)eWorkerPriority.WORKER_STD_PRIORITY;
            WorkerRequest req = new WorkerRequest(procedure, ProcedureType.Scan, parms, workerPriority);

            return req;
        }

        /// <summary>
        /// Sub-network scan job that takes its timing values from the manager's stored fields
        /// rather than from the caller.
        /// </summary>
        private WorkerRequest _createScanSubNetRequest(IFxMasterDevice masterDev, List<KeyValuePair<int, bool>> AdressesList, IN2NetworkInterface iface)
        {
            IProcedure procedure = new ScanSubNetDeviceProcedure();
            ScanSubNetDeviceProcedureParams parms = new ScanSubNetDeviceProcedureParams(masterDev, AdressesList, iface, _timeout, _ScanTimeout);
            int workerPriority = (int)eWorkerPriority.WORKER_STD_PRIORITY;
            WorkerRequest req = new WorkerRequest(procedure, ProcedureType.ScanSubNet, parms, workerPriority);
            return req;
        }

        private WorkerRequest _createScanSubNetRequest(IFxMasterDevice masterDev, List<KeyValuePair<int, bool>> AddressesList, IN2NetworkInterface iface, int timeout, int numberOfRetries)
        {
            IProcedure procedure = new ScanSubNetDeviceProcedure();
            ScanSubNetDeviceProcedureParams parms = new ScanSubNetDeviceProcedureParams(masterDev, AddressesList, iface, timeout, numberOfRetries);
            int workerPriority = (int)eWorkerPriority.WORKER_STD_PRIORITY;
            WorkerRequest req = new WorkerRequest(procedure, ProcedureType.ScanSubNet, parms, workerPriority);
            return req;
        }
        #endregion
    }
    #endregion
}
