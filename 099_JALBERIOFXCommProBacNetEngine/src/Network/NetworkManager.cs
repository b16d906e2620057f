/*
 * Manages the controllers of one site: scanning for them, removing and selecting them, and keeping
 * the polling manager in step. Scans and pings are queued on a shared Worker and are refused when
 * its queue is full. Results come back through the worker's ResultEvent and ProgressBarEvent,
 * which the constructor subscribes to. A queued scan keeps its request and progress callback until
 * its result arrives or it is aborted. Each removal, scan result and loaded session is followed by
 * _updatePolledDevices, which rewires the status handlers and gives the polling manager a fresh
 * copy of the controller list.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.FXCommProBacNet.Engine.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.Services;
using ISite = JALBERIO.FXCommProBacNet.Engine.Core.ISite;

namespace JALBERIO.FXCommProBacNet.Engine.Network
{
    /// <summary>
    /// Scans the network for controllers into the current site, keeps the selected controller and
    /// hands the site's controllers to the device polling.
    /// </summary>
    public class NetworkManager : MarshalByRefObject, INetworkManager
    {
        /// <summary>
        /// What a scan looks for: masters answer Who-Is, slaves are probed address by address.
        /// </summary>
        public enum NetworkScanType
        {
            eMasterOnly = 0,
            eSlaveOnly = 1,
            eMasterAndSlave = 3
        }

        public event ScanCompletedHandler ScanCompletedEvent;
        public event SelectedControllerHandler SelectedControllerEvent;
        public event RemoveControllerHandler RemoveControllerEvent;
        public event ControllerStatusHandler ControllerStatusEvent;

        private Worker _worker;
        private PollingManager _pollingManager;
        private ISite _site;
        private NetworkParameters _networkParams;
        private ScanDeviceProcedure _scanProcedure;
        /// <summary>
        /// The scan in progress. Only _scan sets it; pings do not.
        /// </summary>
        private WorkerRequest _currentRequest;
        private IController _currentController;
        /// <summary>
        /// Progress callback of the running scan; progress from other procedures is never
        /// forwarded.
        /// </summary>
        private OperationServiceProgressCallBack _operationProgressCallBack;

        internal NetworkManager(Worker w, IBACnetDriver d, PollingManager m, ISite site)
        {
            _worker = w;
            _pollingManager = m;
            _site = site;
            _networkParams = new NetworkParameters();
            // One scan procedure is built here and shared by every scan request.
            _scanProcedure = new ScanDeviceProcedure(d, site);

            _worker.ResultEvent += new Worker.ResultEventHandler(_worker_ResultEvent);
            _worker.ProgressBarEvent += new Worker.ProgressBarEventHandler(_worker_ProgressBarEvent);
        }

        public override object InitializeLifetimeService()
        {
            // Returning null gives this remoted object an unlimited lease, so it stays alive while
            // clients hold a proxy to it.
            return null;
        }

        #region INetworkManager

        public bool ScanNetwork(int macBegin, int macEnd, OperationServiceProgressCallBack pCallBack)
        {
            DirectAddressParameter directAddressPars = new DirectAddressParameter();
            directAddressPars.IPAddress = _networkParams.IPAddress;
            directAddressPars.UDPPort = _networkParams.UDPPort;
            directAddressPars.Network = _networkParams.NetworkNumber;
            // Scans for both masters and slaves. The slave probes use the IP address, UDP port and
            // network number from the current parameters.
            return _scan(macBegin, macEnd, eScanFor.Both, directAddressPars, pCallBack);
        }

        public bool ScanNetworkForMaster(int macBegin, int macEnd, OperationServiceProgressCallBack pCallBack)
        {
            // Masters answer Who-Is, so no direct address is given.
            return _scan(macBegin, macEnd, eScanFor.Master, null, pCallBack);
        }

        public bool ScanNetworkForSlave(int macBegin, int macEnd, IDirectAddressParameter directAddressPars, OperationServiceProgressCallBack pCallBack)
        {
            return _scan(macBegin, macEnd, eScanFor.Slave, directAddressPars, pCallBack);
        }

        public bool IdentifyDevice(int macDevice)
        {
            // Scans a range of one MAC, e.g. 5 to 5, with no callback. Like any queued scan, it
            // replaces the current request and clears any earlier progress callback.
            return _scan(macDevice, macDevice, eScanFor.Master, null, null);
        }

        public bool PingDevice(IController c)
        {
            bool ret = false;
            Controller controller = c as Controller;
            if (controller != null)
            {
                // The ping is queued but not kept as the current request, and this manager's
                // result handler has no branch for it.
                WorkerRequest request = controller.CreatePingRequest((int)WorkerRequestPriority.eDefault, _networkParams.PingWaitTimeOut);
                ret = _enqueueRequest(request);
            }
            // False when c is not a Controller or the worker queue is full.
            return ret;
        }

        public void RemoveController(IController c)
        {
            _removeController(c);
            _updatePolledDevices();
            _fireRemoveController(new NetworkEventArgs(c, NetworkOperation.eControllerRemove, OperationStatus.eSuccess));
        }

        /// <summary>
        /// Removes each controller, then updates polling once and raises a single event for the
        /// whole list, even when the list is empty.
        /// </summary>
        public void RemoveControllers(List<IController> controllerList)
        {
            foreach (IController c in controllerList)
            {
                _removeController(c);
            }
            _updatePolledDevices();
            _fireRemoveController(new NetworkEventArgs(controllerList, NetworkOperation.eControllerRemove, OperationStatus.eSuccess));
        }

        public void RemoveAllControllers()
        {
            // A copy is walked because _removeController removes each controller from the site's
            // own list.
            List<IController> controllerList = new List<IController>(_site.Controllers());
            foreach (IController c in controllerList)
            {
                _removeController(c);
            }
            _updatePolledDevices();
            // No event is raised when the site had no controllers.
            if (controllerList.Count > 0)
                _fireRemoveController(new NetworkEventArgs(controllerList, NetworkOperation.eControllerRemoveAll, OperationStatus.eSuccess));
        }

        public void SelectController(IController c)
        {
            _currentController = c;
            if (SelectedControllerEvent != null)
            {
                SelectedControllerEvent(this, new NetworkEventArgs(c, NetworkOperation.eControllerSelection, OperationStatus.eSuccess));
            }
        }

        public void SelectControllers(List<IController> controllerList)
        {
            if (controllerList.Count > 0)
            {
                // The last controller in the list becomes the current one. An empty list keeps the
                // previous one, but the event is still raised.
                _currentController = controllerList[controllerList.Count - 1];
            }
            if (SelectedControllerEvent != null)
            {
                SelectedControllerEvent(this, new NetworkEventArgs(controllerList, NetworkOperation.eControllerSelection, OperationStatus.eSuccess));
            }
        }

        public IController CurrentController()
        {
            return _currentController;
        }

        public INetworkParameters NetworkParams
        {
            get { return _networkParams; }
        }

        public IEnumerable<IController> ControllerList()
        {
            return _site.Controllers();
        }

        public void AbortCurrentRequest()
        {
            // The worker is told to abort only while a scan is recorded; the scan state is cleared
            // either way.
            if (_currentRequest != null)
            {
                _worker.AbortCurrentRequest();
            }
            _currentRequest = null;
            _operationProgressCallBack = null;
        }

        #endregion

        #region private methods

        private bool _scan(int macBegin, int macEnd, eScanFor scanType, IDirectAddressParameter directAddressPars, OperationServiceProgressCallBack pCallBack)
        {
            ScanDeviceProcedureParams pars = new ScanDeviceProcedureParams(macBegin, macEnd, _networkParams);
            pars.ScanType = scanType;
            pars.DirectAddressPars = directAddressPars;
            WorkerRequest request = new WorkerRequest(_scanProcedure, ProcedureType.Scan, pars, (int)WorkerRequestPriority.eDefault);
            bool ret = _enqueueRequest(request);
            // Only a queued scan replaces the current request and callback, so a full queue leaves
            // a running scan's state in place.
            if (ret)
            {
                _currentRequest = request;
                _operationProgressCallBack = pCallBack;
            }
            return ret;
        }

        private bool _enqueueRequest(WorkerRequest request)
        {
            bool ret = false;
            // A null request or a full worker queue gives false without queuing anything.
            if (request != null && !_worker.IsFull)
            {
                _worker.Enqueue(request);
                ret = true;
            }
            return ret;
        }

        private void _removeController(IController c)
        {
            // Removing a new delegate instance works because delegates compare equal by target and
            // method.
            c.NetworkStatusChangedEvent -= new NetworkStatusHandler(_controllerNetworkStatusChanged);
            _site.Controllers().Remove(c);
            if (_currentController == c)
            {
                _currentController = null;
            }
        }

        /// <summary>
        /// The polling manager gets its own copy: it empties the list it holds when it stops.
        /// </summary>
        private void _updatePolledDevices()
        {
            foreach (IController c in _site.Controllers())
            {
                // Removing before adding keeps exactly one subscription per controller, however
                // often this runs; removing a handler that is absent does nothing.
                c.NetworkStatusChangedEvent -= new NetworkStatusHandler(_controllerNetworkStatusChanged);
                c.NetworkStatusChangedEvent += new NetworkStatusHandler(_controllerNetworkStatusChanged);
            }
            _pollingManager.SetPolledDevicesList(new List<IController>(_site.Controllers()));
        }

        private void _fireRemoveController(NetworkEventArgs e)
        {
            if (RemoveControllerEvent != null)
            {
                RemoveControllerEvent(this, e);
            }
        }

        private void _controllerNetworkStatusChanged(object sender, NetworkStatusEvent e)
        {
            if (ControllerStatusEvent != null)
            {
                ControllerStatusEvent(this, new NetworkEventArgs(e.Controller, NetworkOperation.eControllerStatusChange, OperationStatus.eSuccess));
            }
        }

        private void _worker_ResultEvent(object sender, WorkerEventArgs wea)
        {
            // Only scan and session-load results are handled here; other procedure types are
            // ignored.
            if (wea.ProcedureType == ProcedureType.Scan)
            {
                ScanDeviceProcedureParams pars = (ScanDeviceProcedureParams)wea.ProcedureParam;
                // Cancelled gives abort, a success result gives success, and anything else gives
                // error.
                OperationStatus status = OperationStatus.eError;
                if (wea.Status == ProcedureStatus.Cancelled)
                {
                    status = OperationStatus.eAbort;
                }
                else if (wea.Result == ProcedureResult.Success)
                {
                    status = OperationStatus.eSuccess;
                }
                // Chosen from FoundControllers apart from the status, so a cancelled or failed
                // scan can still report devices found.
                NetworkOperation operation = pars.FoundControllers ? NetworkOperation.eControllerScanCompletedDevicesFound
                                                                   : NetworkOperation.eControllerScanCompletedNoDeviceFound;
                // Polling is updated before the scan state is cleared and the event raised, so
                // handlers already see the new list being polled.
                _updatePolledDevices();
                _currentRequest = null;
                _operationProgressCallBack = null;
                if (ScanCompletedEvent != null)
                {
                    ScanCompletedEvent(this, new NetworkEventArgs(pars.DiscoveredController, operation, status));
                }
            }
            else if (wea.ProcedureType == ProcedureType.LoadSession)
            {
                // A loaded session fills the site directly; its controllers are polled from now on.
                _updatePolledDevices();
            }
        }

        private void _worker_ProgressBarEvent(object sender, ProgressBarEventArgs pbea)
        {
            // Progress of other procedures, or of a scan whose callback was cleared, is dropped.
            if (pbea.ProcedureType == ProcedureType.Scan && _operationProgressCallBack != null)
            {
                _operationProgressCallBack(new ServiceProgressEventArgs((ProcedureProgressState)pbea.UserState, pbea.ProgressBarValue));
            }
        }

        #endregion
    }
}
