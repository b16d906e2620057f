/*
 * Schedules periodic BACnet reads on two timers. The device timer queues one device-polling
 * request per tick, for the next controller in round-robin order. The one-second object timer
 * advances a counter on each watched object and queues a read request once that counter reaches
 * the object's polling rate. Neither timer talks to a device: each only enqueues WorkerRequest
 * items on the shared Worker. Watched objects sit in a dictionary keyed by UniqueIdentifier, which
 * is changed under lock(this) with the object timer stopped. Each timer turns itself off and
 * clears its list when it finds nothing to do or no connection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Linq.Expressions;
using System.Timers;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Tracer;




namespace JALBERIO.FXCommProBacNet.Engine.Core
{
    using BACnet = JALBERIO.FxCommProBACnet.Driver.BACnetServices;
    internal class PollingManager
    {
        #region private fields
        private const double DEFAULT_DEVICES_TIME_INTERVAL = 20000; // miliseconds
        /// <summary>
        /// Object timer period. One counter step therefore equals one second, and
        /// SetDevicePollingRate also uses this value to turn seconds into milliseconds.
        /// </summary>
        private const double OBJECTS_TIMER_INTERVAL = 1000; // miliseconds

        private BACnet.IObjectAccessService _objectAccessService;
        private Worker _worker;
        private System.Timers.Timer _devicesTimer;
        private System.Timers.Timer _objectsTimer;

        /// <summary>
        /// Adding a key that is already present is ignored, so an object is never polled twice.
        /// </summary>
        private Dictionary<string, ICommProObject> _polledObjectsMap; //temporary list that contains all polled objects
        //dictionary with key <string> defined in ICommpro Object like object+DeviceId
        
        private List<IController> _polledDevicesList;
        /// <summary>
        /// When its turn comes, this object is read with eAll or eOnSelect instead of eOnPoll.
        /// </summary>
        private ICommProObject _currentSelectedObject;

        // Polling state
        private Boolean _devicePollingRunning;
        /// <summary>
        /// Tracks the object timer's intended state separately from the timer itself. The add and
        /// remove methods restart the timer whatever this flag says.
        /// </summary>
        private Boolean _objectPollingRunning;

        private INetworkManager _networkManager;

        /// <summary>
        /// Used here only to reset its who-has loop each time device polling is started.
        /// </summary>
        private PollingDeviceWhoHasProcedure _proc;
        /// <summary>
        /// Procedure queued by the device timer for each controller it polls.
        /// </summary>
        private PollingDeviceProcedure _pollingDevProc;

        // CircularQueue for the _polledDevicesList
        private CircularBuffer _polledDevicesCircularBuffer;
        #endregion

        /// <summary>
        /// Both timers are created stopped, so nothing polls until StartPolling or one of the Start
        /// or Set methods runs. The services come from the driver through `as`, so a service of
        /// another type arrives as null.
        /// </summary>
        public PollingManager(Worker worker, IBACnetDriver driver, Int32 sequentialWhoHasTimeOut)
        {
            // get the necessary services to do to polling
            _worker = worker;
            _objectAccessService = driver.GetService(BACnet.ServiceTypeEnum.objectAccess) as BACnet.IObjectAccessService;

            // not activated
            _devicePollingRunning = false;
            _objectPollingRunning = false;

            _devicesTimer = new System.Timers.Timer();
            _devicesTimer.Elapsed += new ElapsedEventHandler(_deviceTimer_Elapsed);

            _objectsTimer = new System.Timers.Timer(OBJECTS_TIMER_INTERVAL);
            _objectsTimer.Elapsed += new ElapsedEventHandler(_objectsTimer_Elapsed);

            // creates a polled object hash
            _polledObjectsMap = new Dictionary<string, ICommProObject>(20);
            _polledDevicesCircularBuffer = new CircularBuffer();

            // Creates the poll procedures
            _proc = new PollingDeviceWhoHasProcedure(_objectAccessService, driver.GetService(BACnet.ServiceTypeEnum.RemoteDeviceManagement) as BACnet.IRemoteDeviceManagementService);
            _pollingDevProc = new PollingDeviceProcedure(_objectAccessService);
        }
        #region public

        public void StartPolling()
        {
            StartDevicesPolling();
            StartObjectsPolling();
        }

        public void StopPolling()
        {
            StopDevicesPolling();
            StopObjectsPolling();
        }
        #endregion

        #region Set & Get Methods
        public void SetNetworkManager(INetworkManager n)
        {
            _networkManager = n;
        }

        /// <summary>
        /// The list is shared by reference with the circular buffer and the device timer. Later
        /// changes made by the caller are seen on the next tick, and the timer's Clear also empties
        /// the caller's list.
        /// </summary>
        public void SetPolledDevicesList(List<IController> list)
        {
            _polledDevicesList = list;
            _polledDevicesCircularBuffer.SetBuffer(_polledDevicesList);

            // An empty list stops device polling at once rather than letting a tick find nothing
            // to do.
            if (_polledDevicesList.Count == 0)
            {
                // Not more controllers to process
                StopDevicesPolling();
                return;
            }

            StartDevicesPolling();
        }

        public void SetDevicePollingRate(double p)
        {
            // p is in seconds. For example, p = 20 gives 20 * 1000 = 20000 ms. A
            // System.Timers.Timer rejects an interval of zero or less.
            _devicesTimer.Interval = p * OBJECTS_TIMER_INTERVAL;
        }

        public void StartDevicesPolling()
        {
            // The who-has loop is reset on every call, even when the timer is already running.
            _proc.ResetPollingLoop();
            if (!_devicePollingRunning)
            {
                _devicesTimer.Start();
                _devicePollingRunning = true;
            }
        }

        public void StopDevicesPolling()
        {
            if (_devicePollingRunning)
            {
                _devicesTimer.Stop();
                _devicePollingRunning = false;
            }
        }

        public List<IController> GetDevicesUnderPolling()
        {
            // Returns a copy, so callers cannot change the polled list through it. The List
            // constructor throws when no list has been set yet.
            return new List<IController>(_polledDevicesList);
        }
        #endregion

        #region Poll procedures

        #region Device polling
        private void _deviceTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            bool mustStopDevicesPolling = false;

            if (_polledDevicesList != null && _polledDevicesList.Count > 0 && _objectAccessService.IsConnected)
            {
                // Set whenever there is work and a connection, so only the case with nothing to
                // poll reaches the stop branch below, even if the enqueue throws.
                mustStopDevicesPolling = true;
                try
                {
                    // Each tick polls a single controller. With 3 controllers and a 20000 ms
                    // interval, each controller is pinged every 60 seconds.
                    IController dev = _polledDevicesCircularBuffer.Get();

                    PingProcedureParams pingParams = new PingProcedureParams(dev, _networkManager.NetworkParams.PingWaitTimeOut);
                    WorkerRequest req = new WorkerRequest(_pollingDevProc, ProcedureType.DevicePolling, pingParams, 0);

                    if (req != null) _worker.Enqueue(req);
                }
                catch (ArgumentOutOfRangeException ex)
                {
                    LogTracer.WriteException("Enqueue PollingDeviceProcedure error", ex);
                    // Get throws this when the list was emptied between the check above and the
                    // call. Restarting at 0 lets a later tick continue.
                    _polledDevicesCircularBuffer.Reset();
                }


            }

            // Reached when the list is empty or the service is disconnected. Clearing the shared
            // list means any later restart stops again on its first tick, until
            // SetPolledDevicesList supplies controllers.
            if (!mustStopDevicesPolling && _polledDevicesList != null)
            {
                LogTracer.WriteMessage("_deviceTimer_Elapsed no controllers");
                _devicesTimer.Stop();
                _devicePollingRunning = false;
             
                _polledDevicesList.Clear();

            }
        }

        #endregion

        #region General polling

        public ICommProObject CurrentSelectedObject
        {
            get { return _currentSelectedObject; }
            set
            {
                _currentSelectedObject = value;
            }
        }

        public void AddObject(ICommProObject obj)
        {
            // Stopping the timer prevents new ticks, and the lock waits out a tick already
            // running. Only after both is the dictionary changed.
            _objectsTimer.Stop();
            lock (this)
            {
                string key = obj.UniqueIdentifier();
                if (!_polledObjectsMap.ContainsKey(key))
                {
                    _polledObjectsMap.Add(key, obj);
                }
                // Marks polling as active. The timer is restarted below whether or not polling was
                // running before.
                if (!_objectPollingRunning)
                {
                    _objectPollingRunning = true;
                }
            }
            _objectsTimer.Start();
        }

        /// <summary>
        /// Batch form of AddObject. The timer is stopped and the lock taken once for the whole
        /// list.
        /// </summary>
        public void AddObjects(List<ICommProObject> list)
        {
            _objectsTimer.Stop();
            lock (this)
            {
                foreach (ICommProObject obj in list)
                {
                    string key = obj.UniqueIdentifier();
                    if (!_polledObjectsMap.ContainsKey(key))
                    {
                        _polledObjectsMap.Add(key, obj);
                    }
                }

                if (!_objectPollingRunning)
                {
                    _objectPollingRunning = true;
                }
            }
            _objectsTimer.Start();
        }

        public void RemoveObject(ICommProObject obj)
        {
            _objectsTimer.Stop();
            lock (this)
            {
                string key = obj.UniqueIdentifier();

                // Besides dropping the entry, this aborts a request that is running and removes
                // queued ones for the object. The worker identifies both by key.GetHashCode().
                if (_polledObjectsMap.ContainsKey(key))
                {
                    _polledObjectsMap.Remove(key);

                    _abortCurrentWorkerProcedure(key.GetHashCode());
                    _worker.RemoveRequestByHash(key.GetHashCode());
                }

                // Removing the last object still leaves the timer running. Ticks on an empty map
                // do nothing while connected.
                if (!_objectPollingRunning)
                {
                    _objectPollingRunning = true;
                }
            }
            _objectsTimer.Start();
        }

        public void RemoveAllObjects()
        {
            _objectsTimer.Stop();
            lock (this)
            {
                // Only the watch map is cleared. Requests already queued on the worker for these
                // objects are not aborted or removed.
                _polledObjectsMap.Clear();

                if (!_objectPollingRunning)
                {
                    _objectPollingRunning = true;
                }
            }
            _objectsTimer.Start();
        }
        #endregion

        #region Controller polling
        public void RemoveController(IController controller)
        {
            // Stop the polling
            StopObjectsPolling();
            StopDevicesPolling();
            _removePolledObjectByController(controller);

            // Remove the controller from the list
            if (_polledDevicesList != null && _polledDevicesList.Contains(controller))
            {
                _polledDevicesList.Remove(controller);
            }

            // Start the polling
            StartDevicesPolling();
            // StartObjectsPolling restarts the object timer only if some objects are still
            // watched.
            StartObjectsPolling();
        }

        public void RemovePolledObjectByController(IController controller)
        {
            //Stop the polling
            StopObjectsPolling();
            StopDevicesPolling();
            _removePolledObjectByController(controller);
            //start polling
            StartDevicesPolling();
            StartObjectsPolling();
        }

        public void RemoveAllControllers()
        {
            // Stop the polling
            StopObjectsPolling();
            StopDevicesPolling();

            // Clear Lists
            if (_polledDevicesList != null)
            {
                _polledDevicesList.Clear();
            }
            // RemoveAllObjects restarts the object timer and sets the running flag itself. As a
            // result, the StartObjectsPolling call below does nothing.
            RemoveAllObjects();

            // Start the polling
            StartDevicesPolling();
            StartObjectsPolling();
        }
        #endregion

        #region Watching objects
        public VisitableList<ICommProObject> WatchedObjectsList()
        {
            // Copies the values without taking the lock, so a change made at the same moment by
            // another thread can interfere with the enumeration.
            VisitableList<ICommProObject> list = new VisitableList<ICommProObject>();

            foreach (ICommProObject obj in _polledObjectsMap.Values)
            {
                list.Add(obj);
            }

            return list;
        }

        public void StartObjectsPolling()
        {
            // The timer starts only when objects are watched, but the flag is set either way.
            // Later calls then do nothing until StopObjectsPolling clears the flag, and AddObject
            // or AddObjects restart the timer instead.
            if (!_objectPollingRunning)
            {
                if (_polledObjectsMap != null && _polledObjectsMap.Count > 0)
                {
                    _objectsTimer.Start();
                }
                _objectPollingRunning = true;
            }
        }

        public void StopObjectsPolling()
        {
            if (_objectPollingRunning)
            {
                _objectsTimer.Stop();
                _objectPollingRunning = false;
            }
        }

        private void _objectsTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            // Object polling timer is common for all objects
            lock (this)
            {
                // Becomes true only when the service is connected, so a disconnected tick falls
                // into the stop branch below.
                bool goToStop = false;

                if (_objectAccessService.IsConnected == true) // Connected?
                {
                    goToStop = true;

                    if (_polledObjectsMap.Count > 0)
                    {
                        foreach (ICommProObject obj in _polledObjectsMap.Values)
                        {
                            IController controller = _findControllerOwner(obj);
                            // An object is skipped, with its counter unchanged, when its
                            // controller is not in the polled device list or is not online.
                            if (controller != null && controller.NetworkStatus == (int)NetworkStatus.Online)
                            {
                                // check the remaining time do enqueue the procedure
                                if (obj.Counter >= obj.PollingRate)
                                {
                                    ReadProcedureType readType = ReadProcedureType.eOnPoll;
                                    // The selected object gets a full read until it has been
                                    // explored, and the on-select read after that.
                                    if (obj == CurrentSelectedObject)
                                    {
                                        if (!obj.IsExplored)
                                        {
                                            readType = ReadProcedureType.eAll;
                                        }
                                        else
                                        {
                                            readType = ReadProcedureType.eOnSelect;
                                        }
                                    }


                                    WorkerRequest wreq = (obj as IObjectRequestProvider).CreateObjectReadRequest((int)WorkerRequestPriority.eDefault,
                                                                                                    readType);
                                    // When the worker is full the request is dropped. The counter
                                    // still resets, so the object waits a full polling period
                                    // before it is tried again.
                                    if (wreq != null && !_worker.IsFull)
                                    {
                                        _worker.Enqueue(wreq);
                                    }

                                    obj.Counter = 1;
                                }
                                else
                                {
                                    obj.Counter++;
                                }

                                // Keeps the counter in range 1..100, or up to the polling rate
                                // when that is larger than 100.
                                if (obj.Counter > 100 && obj.Counter > obj.PollingRate)
                                {
                                    obj.Counter = 1;
                                }
                            }
                        }
                    }

                }

                // No connection: the timer stops and the watch map is emptied, so objects must be
                // added again. The running flag stays set, so StartObjectsPolling alone will not
                // restart the timer.
                if (goToStop == false)
                {
                    // No controllers to poll
                    _objectsTimer.Stop();
                    _polledObjectsMap.Clear();
                }

            }
        }

        /// <summary>
        /// Linear search by the owner's DeviceId, where the first match wins. Returns null when
        /// there is no device list or no match.
        /// </summary>
        private IController _findControllerOwner(ICommProObject obj)
        {
            IController foundDevice = null;
            Int32 deviceId = obj.Owner.DeviceId;

            if (_polledDevicesList != null)
            {
                foreach (IController polledDev in _polledDevicesList)
                {
                    if (polledDev.DeviceId == deviceId)
                    {
                        foundDevice = polledDev;
                        break;
                    }
                }
            }

            return foundDevice;
        }

        /// <summary>
        /// Reports only whether a controller with the owner's DeviceId is in the polled list. Its
        /// network status is not checked.
        /// </summary>
        private bool _isControllerOwnerOnline(ICommProObject obj)
        {
            bool found = false;
            Int32 deviceId = obj.Owner.DeviceId;

            if (_polledDevicesList != null)
            {
                foreach (IController polledDev in _polledDevicesList)
                {
                    if (polledDev.DeviceId == deviceId)
                    {
                        found = true;
                        break;
                    }
                }
            }

            return found;
        }

        #region Object Plling Procedures
        /// <summary>
        /// Passes the worker's result through unchanged.
        /// </summary>
        private bool _abortCurrentWorkerProcedure(Int32 objKey)
        {
            return _worker.AbortCurrentRequest(objKey);
        }
        #endregion

        private void _removePolledObjectByController(IController controller)
        {
            lock (this)
            {
                // Keys are gathered first and removed in a second loop, because a Dictionary
                // cannot be changed while its Values are being enumerated.
                List<String> _key2RemoveList = new List<string>();
                foreach (ICommProObject obj in _polledObjectsMap.Values)
                {
                    if (obj.Owner.DeviceId == controller.DeviceId)
                    {
                        _key2RemoveList.Add(obj.UniqueIdentifier());
                    }
                }

                //Remove\Abort
                foreach (string key in _key2RemoveList)
                {
                    if (_polledObjectsMap.ContainsKey(key))
                    {
                        _polledObjectsMap.Remove(key);
                        _abortCurrentWorkerProcedure(key.GetHashCode());
                        _worker.RemoveRequestByHash(key.GetHashCode());
                    }
                }
            }
        }
        #endregion
        #endregion
    }
}
