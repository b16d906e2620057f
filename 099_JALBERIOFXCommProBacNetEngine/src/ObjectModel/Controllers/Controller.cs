/*
 * Represents one BACnet device, identified by its device instance, MAC and network number. Each
 * controller owns a repository of its BACnet objects and a separate device object, and builds
 * worker requests from a caller-supplied procedure map keyed by ProcedureType. Each
 * Create...Request method looks up its procedure, hooks that procedure's events back to this
 * controller, and wraps parameters that point at this controller. Profile-explore data comes back
 * through proc_DataReceivedEvent into _buildObjectsProfile, which fills the repository. Offline
 * notifications and SetNetworkStatus both go through _changeAndfireNetworkStatus, which updates
 * the status under a lock and raises NetworkStatusChangedEvent.
 */
using System;
using System.Xml.Serialization;
using System.Xml.XPath;
using System.Collections.Generic;
using System.Net.Sockets;
using JALBERIO.BACnet.Core;
using JALBERIO.CommPro.VMA;
using JALBERIO.Common.Utilities;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker;
using JALBERIO.FXCommProBacNet.Engine.Core;
using JALBERIO.CommPro;
using System.Security.Permissions;
namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers
{
    #region Controller
    /// <summary>
    /// Base class for all the controller classes.
    /// </summary>
    public abstract class Controller : MarshalByRefObject
                                        , IController
    {
        #region Data Members
        /// <summary>
        /// Softtware capabilities supported by this controller.
        /// </summary>
        protected List<eControllerCapability> _supportedCapability;
        /// <summary>
        /// Flag used to indicate whether the controller is a FX controller.
        /// </summary>
        protected bool _isFx;
        /// <summary>
        /// Flag to indicate whether point to point information is availabe.
        /// </summary>
        protected bool _isP2PInfoAvailable;
        private int _deviceId;
        private int _macAddress;
        private int _networkNumber;
        /// <summary>
        /// Held by reference as passed to the constructor; a procedure type with no entry here
        /// makes the matching Create...Request method return null.
        /// </summary>
        private Dictionary<ProcedureType, IProcedure> _procedureMap;
        /// <summary>
        /// Filled by LoadProfile or _buildObjectsProfile and emptied by UnloadProfile; Objects()
        /// hands out this same instance, so callers see later changes.
        /// </summary>
        private ObjectRepository _repository;
        /// <summary>
        /// Kept outside the repository; _buildObjectsProfile skips Device identifiers so the
        /// controller's own device is not duplicated there.
        /// </summary>
        private FxDevice _deviceObject;
        private bool _isProfileExplored;
        /// <summary>
        /// The constructor overwrites this with Online, so a new controller starts Online and a
        /// first SetNetworkStatus(Online) raises no event.
        /// </summary>
        private NetworkStatus _networkStatus = NetworkStatus.Offline;
        private string _name = string.Empty;
        #endregion

        #region Constructor

        /// <summary>
        /// Controller ctor
        /// </summary>
        /// <param name="deviceId">BACnet device instance Number </param>
        /// <param name="mac">MAC or Device Id of the controller</param>
        /// <param name="networkNum">BACnet Network number</param>
        public Controller(int deviceId, int mac, int networkNum, Dictionary<ProcedureType, IProcedure> procMap)
        {
            // Starting Online means only a later Offline-to-Online transition resets the device
            // object's IsExplored flag in _changeAndfireNetworkStatus.
            _networkStatus = NetworkStatus.Online;
            _deviceId = deviceId;
            _macAddress = mac;			
            // Default name is the MAC in decimal, e.g. mac 12 gives "12"; the derived controller
            // constructors overwrite it afterwards.
            _name = _macAddress.ToString();
            _networkNumber = networkNum;
            _procedureMap = procMap;
            _isProfileExplored = false;
            _isP2PInfoAvailable = false;
            _supportedCapability = new List<eControllerCapability>();
            _repository = new ObjectRepository();
            // The cast requires ObjectMaker to return an FxDevice for the Device type; any other
            // type throws InvalidCastException here.
            _deviceObject = (FxDevice)ObjectMaker.Instance().MakeObject(eBACnetObjectTypes.Device);
            // The identifier combines the Device object type with this controller's device
            // instance and is stored as a string value.
            _deviceObject.ObjectIdentifier.Value = BACnetUtility.MakeObjIdentifier((int)eBACnetObjectTypes.Device, _deviceId).ToString();
            _deviceObject.Owner = this;
        }
        #endregion

        #region IController Members

        /// <summary>
        /// Get FXController or 3rd Party controller
        /// </summary>
        /// <returns>Contains True if FX controller otherwise false</returns>
        public bool IsFx()
        {
            return _isFx;

        }

        /// <summary>
        /// To get the BacNet Object held inside that controller
        /// </summary>
        /// <returns>BACnet objects supported in controller</returns>
        public IObjectRepository Objects()
        {
            // Returns the live repository rather than a snapshot.
            return _repository;
        }

        /// <summary>
        /// To get the Controller's Device ID
        /// </summary>
        public int DeviceId
        {
            get { return _deviceId; }
        }

        /// <summary>
        /// To get the network Mac address
        /// </summary>
        public int MacAddress
        {
            get { return _macAddress; }
        }

        /// <summary>
        /// To get the Controller's Network Number
        /// </summary>
        public int NetworkNumber
        {
            get { return _networkNumber; }
        }

        /// <summary>
        /// To get or Set controller name.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// Indicates whether the profile explore is completed for this controller or not.
        /// </summary>
        public bool IsProfileExplored
        {
            get { return _isProfileExplored; }
        }

        /// <summary>
        /// Indicates that the point to point information are available
        /// </summary>
        public bool IsP2PInfoAvailable
        {
            get { return _isP2PInfoAvailable; }
        }

        /// <summary>
        /// return true if the controller is in operational state.
        /// </summary>
        /// <returns>Controller Operational state</returns>
        public bool IsOperational()
        {        
                bool isOperational = false;
                // Defaults to non-operational so a failed property read below reports false.
                eBACnetSystemStatus systemstatus = eBACnetSystemStatus.NonOperational;
                try
                {
                    // Reads the SystemStatus property of the device object; only
                    // ApplicationException is caught and turned into false, so other exceptions
                    // reach the caller.
                    systemstatus = CommProConverter.ToBACnetSystemStatus(_deviceObject[eBACnetPropertyIdentifier.SystemStatus].Value);
                    isOperational = (systemstatus == eBACnetSystemStatus.Operational);
                }
                catch (ApplicationException)
                {
                    isOperational = false;
                }
                return isOperational;
        }

        /// <summary>
        /// To get the current status of the controller
        /// </summary>
        public NetworkStatus NetworkStatus
        {
            get { return _networkStatus; }
        }

        /// <summary>
        /// To get controller device object
        /// </summary>
        /// <returns>device object of this controller</returns>
        public FxDevice DeviceObject()
        {
            return _deviceObject;
        }

        /// <summary>
        /// public Broadcast event to get the controller network status.
        /// </summary>
        public event NetworkStatusHandler NetworkStatusChangedEvent;

        /// <summary>
        /// To set controller network status.
        /// </summary>
        /// <param name="status">Network Status for this controller</param>
        public void SetNetworkStatus(NetworkStatus status)
        {
            // Routed through the same change check as procedure offline events, so setting the
            // status it already has raises nothing.
            _changeAndfireNetworkStatus(new NetworkStatusEvent(this, status));
        }

        /// <summary>
        /// Get a collection of capabilities supported by the software on the controller.
        /// </summary>
        public List<eControllerCapability> SupportedCapability
        {
            get { return _supportedCapability; }
        }

        /// <summary>
        /// Adds a software run time capability to the controller.
        /// </summary>
        /// <param name="capability">run time capability</param>
        public void AddRuntimeCapability(eControllerCapability capability)
        {
            // No duplicate check; adding a capability twice leaves two entries in the list.
            _supportedCapability.Add(capability);
        }

        /// <summary>
        /// Unloads profile of the controller.
        /// </summary>
        public void UnloadProfile()
        {
			// Resets both availability flags and empties the repository, but the device object and
			// network status are kept.
			_isProfileExplored = false;
			_isP2PInfoAvailable = false;
            _repository.Clear();
        }

        #endregion
        #region Internal Functions
       /// <summary>
       /// Returns null when no ApplicationDownload procedure is mapped or when any step throws, so
       /// callers cannot tell these two cases apart.
       /// </summary>
       internal virtual WorkerRequest CreateDownloadApplicationRequest(int priority)
        {
            WorkerRequest req = null;
            try
            {
            IProcedure proc = null;

            // TryGetValue leaves proc null when the key is absent, which the null check below
            // relies on.
            _procedureMap.TryGetValue(ProcedureType.ApplicationDownload,out proc);
            if (null != proc)
            {
                // Removing before adding keeps one subscription per procedure instance; without it
                // every request built from the same procedure would add another handler.
                proc.DeviceOfflineEvent -= new NetworkStatusHandler(proc_DeviceOfflineEvent);
                proc.DeviceOfflineEvent += new NetworkStatusHandler(proc_DeviceOfflineEvent);
                // The parameters carry this controller, so the procedure works on this device when
                // the request runs.
                DownloadAppProcedureParams pars = new DownloadAppProcedureParams(this);
                req = new WorkerRequest(proc, ProcedureType.ApplicationDownload, pars, priority);
            }
            }
            catch (Exception)
            {
                // Every exception is swallowed here and reported only as a null request.
                req = null;
            }
            return req;
        }

       /// <summary>
       /// Same lookup, subscription and null-on-failure pattern as the download request, but for
       /// ApplicationUpload.
       /// </summary>
       internal virtual WorkerRequest CreateUploadApplicationRequest(int priority)
       {
           WorkerRequest req = null;
           try
           {
               IProcedure proc = null;

               _procedureMap.TryGetValue(ProcedureType.ApplicationUpload, out proc);
               if (null != proc)
               {
                   proc.DeviceOfflineEvent -= new NetworkStatusHandler(proc_DeviceOfflineEvent);
                   proc.DeviceOfflineEvent += new NetworkStatusHandler(proc_DeviceOfflineEvent);
                   UploadApplicationFileProcedureParams pars = new UploadApplicationFileProcedureParams(this);                   
                   req = new WorkerRequest(proc, ProcedureType.ApplicationUpload, pars, priority);
               }
           }
           catch (Exception)
           {
               req = null;
           }
           return req;
       }

        /// <summary>
        /// Uses plain FileProcedureParams and the FirmwareDownload procedure; otherwise follows the
        /// same pattern as the other request builders.
        /// </summary>
        internal virtual WorkerRequest CreatefirmwareDownloadRequest(int priority)
        {
            WorkerRequest req = null;
            try
            {

                IProcedure proc = null;

                _procedureMap.TryGetValue(ProcedureType.FirmwareDownload, out proc);
                if (null != proc)
                {
                    proc.DeviceOfflineEvent -= new NetworkStatusHandler(proc_DeviceOfflineEvent);
                    proc.DeviceOfflineEvent += new NetworkStatusHandler(proc_DeviceOfflineEvent);
                    FileProcedureParams pars = new FileProcedureParams(this);
                    req = new WorkerRequest(proc, ProcedureType.FirmwareDownload, pars, priority);
                }
            }
            catch (Exception)
            {
                req = null;
            }
            return req;
        }

        /// <summary>
        /// Unlike the other builders this one subscribes to DataReceivedEvent, not
        /// DeviceOfflineEvent, so explore results are routed into _buildObjectsProfile.
        /// </summary>
        internal virtual WorkerRequest CreateExploreDeviceProfileRequest(int priority)
        {
            WorkerRequest req = null;
            try
            {
                IProcedure proc = null;

                _procedureMap.TryGetValue(ProcedureType.ProfileExplore, out proc);
                if (null != proc)
                {
                    // The remove-then-add pair keeps a single handler, so repeated explores do not
                    // add each object more than once per event.
                    proc.DataReceivedEvent -= new OperationStatusHandler(proc_DataReceivedEvent);
                    proc.DataReceivedEvent += new OperationStatusHandler(proc_DataReceivedEvent);
                    ExploreProfileProcedureParams pars = new ExploreProfileProcedureParams(this as IController);
                    req = new WorkerRequest(proc, ProcedureType.ProfileExplore, pars, priority);
                }
            }
            catch (Exception)
            {
                req = null;
            }
            return req;
        }

        internal virtual WorkerRequest CreateDownloadP2PTableRequest(int priority)
        {
            WorkerRequest req = null;
            try
            {
                IProcedure proc = null;

                _procedureMap.TryGetValue(ProcedureType.P2PTableDownload, out proc);
                if (null != proc)
                {
                    proc.DeviceOfflineEvent -= new NetworkStatusHandler(proc_DeviceOfflineEvent);
                    proc.DeviceOfflineEvent += new NetworkStatusHandler(proc_DeviceOfflineEvent);
                    P2PProcedureParams pars = new P2PProcedureParams(this);
                    req = new WorkerRequest(proc, ProcedureType.P2PTableDownload, pars, priority);
                }
            }
            catch (Exception)
            {
                req = null;
            }
            return req;
        }

        /// <summary>
        /// uploadDiagnostics selects the parameter type passed to the same P2PTableUpload
        /// procedure.
        /// </summary>
        internal virtual WorkerRequest CreateUploadP2PTableRequest(int priority,bool uploadDiagnostics)
        {
            WorkerRequest req = null;
            try
            {
                IProcedure proc = null;

                _procedureMap.TryGetValue(ProcedureType.P2PTableUpload, out proc);
                if (null != proc)
                {
                    proc.DeviceOfflineEvent -= new NetworkStatusHandler(proc_DeviceOfflineEvent);
                    proc.DeviceOfflineEvent += new NetworkStatusHandler(proc_DeviceOfflineEvent);
                    // Declared as the base parameter type so either the diagnostic or the plain
                    // variant can be assigned below.
                    P2PProcedureParams pars = null;
                    if (uploadDiagnostics)
                    {
                       pars = new P2PDiagnosticParams(this);
                    }
                    else
                    {
                        pars = new P2PProcedureParams(this);
                    }
                   
                    req = new WorkerRequest(proc, ProcedureType.P2PTableUpload, pars, priority);
                }
            }
            catch (Exception)
            {
                req = null;
            }
            return req;
        }

        /// <summary>
        /// The timeout is passed unchanged into PingProcedureParams together with this controller.
        /// </summary>
        internal virtual WorkerRequest CreatePingRequest(int priority,int timeout)
        {
            WorkerRequest req = null;
            try
            {
                IProcedure proc = null;

                _procedureMap.TryGetValue(ProcedureType.PingDevice, out proc);
                if (null != proc)
                {
                    proc.DeviceOfflineEvent -= new NetworkStatusHandler(proc_DeviceOfflineEvent);
                    proc.DeviceOfflineEvent += new NetworkStatusHandler(proc_DeviceOfflineEvent);
                    PingProcedureParams pars = new PingProcedureParams(this,timeout);
                    req = new WorkerRequest(proc, ProcedureType.PingDevice, pars, priority);
                }
            }
            catch (Exception)
            {
                req = null;
            }
            return req;
        }

        /// <summary>
        /// Appends without clearing, so calling it twice without UnloadProfile in between leaves
        /// each object twice; the explored flag is set even for an empty list.
        /// </summary>
        internal void LoadProfile(List<ICommProObject> listObjs)
        {
            foreach (ICommProObject o in listObjs)
            {
                _repository.Add(o);
            }
            _isProfileExplored = true;
        }

        internal void SetP2PInfosUnavailable()
        {
            _isP2PInfoAvailable = false;
        }

        internal void SetP2PInfosAvailabe()
        {
            _isP2PInfoAvailable = true;
        }

        /// <summary>
        /// Sets the flag without touching the repository, unlike LoadProfile.
        /// </summary>
        internal void SetProfileExplored()
        {
            _isProfileExplored = true;
        }
        #endregion
        #region Protected Function

        /// <summary>
        /// Creates the object profile.
        /// </summary>
        protected virtual void _buildObjectsProfile(ExploreOperationEventArgs ev)
        {
            int count = 1;    
            // Each entry is a packed BACnet object identifier holding both the object type and the
            // instance.
            foreach (int objId in ev.ObjectIdentifierList)
            {
                
                int objType = BACnetUtility.GetObjTypeFromObjIdentifier(objId);
                int objInstance = BACnetUtility.GetObjInstanceFromObjIdentifier(objId);
                count++;
                
                eBACnetObjectTypes bacObjType = (eBACnetObjectTypes)objType;
            
                bool bsupported = true;
                bool bIsObjSupported = ObjectMaker.Instance().IsObjectSupported(bacObjType);
                
                if(bsupported)
                {
                    // Object types that ObjectMaker does not support are dropped without notice,
                    // and Device identifiers are skipped because the controller keeps its device
                    // object separately.
                    if (bIsObjSupported && bacObjType != eBACnetObjectTypes.Device)
                    {
                        ICommProObject obj = ObjectMaker.Instance().MakeObject(bacObjType);
                        // Ownership is set before the object is stored, so each repository entry
                        // can refer back to this controller.
                        obj.Owner = this;
                        (obj as BACnetObject).ObjectIdentifier.Value = Convert.ToString(objId);
                        // The repository is not cleared first, so a repeated explore adds new
                        // instances next to the existing ones.
                        _repository.Add(obj);
                    }            
                }
            }
        }

        #endregion
        #region event handler
        private void proc_DeviceOfflineEvent(object sender, NetworkStatusEvent e)
        {
             _changeAndfireNetworkStatus(e);
        }

        void proc_DataReceivedEvent(object sender, OperationEventArgs e)
        {
            // Only ProfileExplore results are handled; data events of other operation types are
            // ignored.
            if (e.OperationType == ProcedureType.ProfileExplore)
            {
                ExploreOperationEventArgs ea = e as ExploreOperationEventArgs;

                _buildObjectsProfile(ea);
            }
        }

        private void _changeAndfireNetworkStatus(NetworkStatusEvent ev)
        {
            // The lock serializes status changes from procedures and SetNetworkStatus; subscribers
            // are called while it is still held.
            lock (this)
            {
                // An unchanged status is ignored, so repeated Offline reports from several
                // procedures raise the event only once.
                if (_networkStatus != ev.NetworkStatus)
                {
                     //controller came online
                    if (_networkStatus == NetworkStatus.Offline && 
                        ev.NetworkStatus == NetworkStatus.Online)
                    {
                        // Only the Offline-to-Online transition clears IsExplored;
                        // Online-to-Offline and other changes leave the device object untouched.
                        DeviceObject().IsExplored = false;
                    }
                   
                    // The new status is stored before the event is raised, so handlers that read
                    // NetworkStatus see the new value.
                    _networkStatus = ev.NetworkStatus;
                    if (null != NetworkStatusChangedEvent)
                    {
                        // The sender is this controller, and the event arguments are the same
                        // instance the status came from.
                        NetworkStatusChangedEvent(this, ev);
                    }
                }
            }
        }
        #endregion
		#region MarshalByRefObject Members

	    /// <summary>
	    /// Override this method to return a null lease because infinite lifetime is needed when running remotely.
	    /// </summary>
	    /// <returns></returns>
	    public override object InitializeLifetimeService()
	    {
		    // A null lease keeps this object alive for the whole process when it is reached
		    // through .NET Remoting.
		    return null;
	    }

	    #endregion
    }
    #endregion
}
