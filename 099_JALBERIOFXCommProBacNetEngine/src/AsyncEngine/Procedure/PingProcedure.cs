/*
 * Holds the procedures that decide whether controllers are online. PingDeviceProcedure reads a
 * fixed set of device properties from the one controller in PingProcedureParams and sets it Online
 * or Offline from the outcome; PollingDeviceProcedure runs the same check with its own cancel
 * message. PollingDeviceWhoHasProcedure works across calls on a PollingDevicesParams list. Each
 * Begin first judges the masters by the IHAVE replies to the previous call's WhoHas requests, then
 * sends fresh WhoHas requests in batches and reads each slave directly. The state shared between
 * calls is a first-loop flag, cleared by ResetPollingLoop.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Threading;

using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.Collections.Generics;


namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Ping procedure params specification for Ping a single controller (from Online Widget)
    /// </summary>
    internal class PingProcedureParams : ControllerProcedureParams
    {
        /// <summary>
        /// Timeout is later passed as the per-read timeout of the single-property fallback reads.
        /// </summary>
        public PingProcedureParams(IController c, int timeout) : base(c) 
        {
            this.Timeout = timeout;
        }
    }

    /// <summary>
    /// Begin expects a PingProcedureParams in e.Argument whose controller is a Controller.
    /// </summary>
    internal class PingDeviceProcedure : IProcedure
    {
        //Protected members

        protected IObjectAccessService _objectAccessService = null;
        /// <summary>
        /// Stored by Begin; Cancel relies on it being set.
        /// </summary>
        protected DoWorkEventArgs _eDoWorkEventArgs;
        protected BackgroundWorker _worker;

        /// <summary>
        /// Backing fields for the events; their add and remove accessors are synchronized on this
        /// instance, so concurrent subscribers cannot lose handlers.
        /// </summary>
        private OperationStatusHandler eventDataReceived;
        private NetworkStatusHandler eventDeviceOffline;

        //Contruction
        public PingDeviceProcedure(IObjectAccessService oa)
        {
            this._objectAccessService = oa;
        }

        public event OperationStatusHandler DataReceivedEvent
        {
            [System.Runtime.CompilerServices.MethodImpl(
                            System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.eventDataReceived += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(
                System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.eventDataReceived -= value;
            }
        }

        public event NetworkStatusHandler DeviceOfflineEvent
        {
            [System.Runtime.CompilerServices.MethodImpl(
                            System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.eventDeviceOffline += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(
                System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.eventDeviceOffline -= value;
            }
        }

        #region IProcedure interface

        /// <summary>
        /// Returns true when the service is disconnected or a cancel is pending, without touching
        /// the controller; returns false only when an exception is caught.
        /// </summary>
        public virtual bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            bool bRes = true;
            bool bFound = false;
            List<IPropertyData> _listProp = null;
            Controller c = null;
            int ctrlObjID = -1;
            // These index into the five-entry list built below: 0 holds ObjectName, 1 FamilyID and
            // 2 SystemStatus.
            int indexModel = 0;
            int indexVersion = 1;
            int indexAppID = 2;
            int foundPropID = -1;
            string foundPropValue = string.Empty;

            this._worker = worker;
            this._eDoWorkEventArgs = e;

            if (this._objectAccessService.IsConnected && !worker.CancellationPending)
            {
                try
                {
                    this._eDoWorkEventArgs.Cancel = false;
                    PingProcedureParams p = (PingProcedureParams)e.Argument;
                    c = p.Controller as Controller;
                    // Every read addresses this device object identifier.
                    ctrlObjID = c.DeviceObject().BACnetObjectIdentifier();

                    _listProp = new List<IPropertyData>();
                    //Object Name
                    IPropertyData prop = new PropertyData(ctrlObjID, (int)BACnetPropertyIdentifier.ObjectName);
                    _listProp.Add(prop);
                    //Model ID
                    prop = new PropertyData(ctrlObjID, (int)BACnetPropertyIdentifier.FamilyID);
                    _listProp.Add(prop);
                    //System status
                    prop = new PropertyData(ctrlObjID, (int)BACnetPropertyIdentifier.SystemStatus);
                    _listProp.Add(prop);
                    //Application Version
                    prop = new PropertyData(ctrlObjID, (int)BACnetPropertyIdentifier.ApplicationSoftwareVersion);
                    _listProp.Add(prop);
                    //Firmware revision
                    prop = new PropertyData(ctrlObjID, (int)BACnetPropertyIdentifier.FirmwareRevision);
                    _listProp.Add(prop);
                    // One multi-property request by device instance; its result code picks one of
                    // the three paths below.
                    int iErrCode = this._objectAccessService.ReadPropertyMultiple(p.Controller.DeviceId, ref _listProp);


                    if (iErrCode == 0)
                    {
                        //Firstly check model ID to verify if the device is the same
                        if (((IFxController)p.Controller).FamilyID.ToString() == _listProp[indexVersion].Value)
                        {
                            bFound = true;
                            foundPropID = _listProp[indexAppID].PropertyId;
                            foundPropValue = _listProp[indexAppID].Value;
                        }
                    }
                    else if (iErrCode == 51 &&
                        !c.IsFx())
                    {
                        if (_listProp[indexModel].IsValid() && _listProp[indexAppID].IsValid())
                        {
                            bFound = true;
                            foundPropID = _listProp[indexAppID].PropertyId;
                            foundPropValue = _listProp[indexAppID].Value;
                        }
                    }
                    else if (iErrCode != 0 &&
                        !c.IsFx()) 
                    {
                        //Test 1 : Blind read of Object_Name, if successful, progress to Test 2
                        prop = _listProp[indexModel];
                        iErrCode = Procedure.ReadPropertySingle.ReadProperty(this._objectAccessService,
                            c, ref prop, p.Timeout);
                        if (iErrCode == 0)
                        {
                            //Test 2 : Blind read of System_Status, then consider device Online
                            prop = _listProp[indexAppID];
                            iErrCode = Procedure.ReadPropertySingle.ReadProperty(this._objectAccessService,
                                c, ref prop, p.Timeout);
                            // Being found rests on the ObjectName read alone; the SystemStatus
                            // read's code is not examined, and its value is stored as it came
                            // back.
                            bFound = true;
                            foundPropID = prop.PropertyId;
                            foundPropValue = prop.Value;
                        }
                    }
                    

                    // A found controller gets the read value stored and moves to Online only if it
                    // was Offline; a controller that was not found is set Offline on every ping.
                    if (bFound)
                    {
                        c.DeviceObject().SetData(foundPropID, foundPropValue);
                        if (c.NetworkStatus == NetworkStatus.Offline)
                        {
                            c.SetNetworkStatus(NetworkStatus.Online);
                        }
                        
                    }
                    else
                    {
                        //The device is not found during ping
                        c.SetNetworkStatus(NetworkStatus.Offline);
                    }
                }
                catch (Exception e1)
                {
                    // Failures, including failed casts of the argument or controller, are logged
                    // and make Begin return false.
                    LogTracer.WriteException("PingDeviceProcedure", e1);
                    bRes = false;
                }
            }

            return bRes;
        }

        public virtual void Cancel()
        {
            // Requires a prior Begin, which stores the event args.
            this._eDoWorkEventArgs.Cancel = true;
            LogTracer.WriteWarning("PingDeviceProcedure::Cancel");
        }

        #endregion
    }


    /// <summary>
    /// Reuses the ping check unchanged; only the cancel log message differs.
    /// </summary>
    internal class PollingDeviceProcedure : PingDeviceProcedure
    {
        //Constructor
        internal PollingDeviceProcedure(IObjectAccessService objectAccessService) :
            base(objectAccessService)
        { }

        #region IProcedure interface

        public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            return base.Begin(worker, e);
        }

        public override void Cancel()
        {
            this._eDoWorkEventArgs.Cancel = true;
            LogTracer.WriteWarning("PollingDeviceProcedure::Cancel");
        }

        #endregion
    }

    /// <summary>
    /// Polling procedure parameters specification
    /// </summary>
    internal class PollingDevicesParams : ProcedureParams
    {
        #region DATA MEMBERS

        /// <summary>
        /// Conrollers list
        /// </summary>
        private Utilities.Collections.Generics.VisitableList<IController> _controllerList;

        /// <summary>
        /// Per-read timeout for the slave ReadProperty calls in the WhoHas polling.
        /// </summary>
        private int _waitTimeForSlaveResponse = 3;

        /// <summary>
        /// Pause passed to Thread.Sleep, so in milliseconds, between batches of 20 WhoHas requests.
        /// </summary>
        private int _sequentialWhoHasTimeOut = 3000;

        #endregion

        #region CONSTRUCTION

        /// <summary>
        /// Keeps the default slave timeout of 3 and the batch pause of 3000.
        /// </summary>
        public PollingDevicesParams(IEnumerable<IController> list)
        {
            this._controllerList = new Utilities.Collections.Generics.VisitableList<IController>(list);
        }

        public PollingDevicesParams(IEnumerable<IController> list,
            int waitTimeForSlaveResponse,
            int sequentialWhoHasTimeOut)
        {
            this._controllerList = new Utilities.Collections.Generics.VisitableList<IController>(list);
            this._waitTimeForSlaveResponse = waitTimeForSlaveResponse;
            this._sequentialWhoHasTimeOut = sequentialWhoHasTimeOut;
        }
        #endregion

        #region PROPERTIES
        #region PUBLIC PROPERTIES

        public Utilities.Collections.Generics.VisitableList<IController> ControllerList
        {
            get
            {
                return this._controllerList;
            }
        }

        public int WaitTimeForSlaveResponse
        {
            get
            {
                return this._waitTimeForSlaveResponse;
            }
        }

        public int SequentialWhoHasTimeOut
        {
            get
            {
                return this._sequentialWhoHasTimeOut;
            }
        }

        #endregion
        #endregion

        /// <summary>
        /// Uses the first controller's DeviceId, so the list needs at least one controller.
        /// </summary>
        public override int UniqueID()
        {
            return this._controllerList[0].DeviceId;
        }
    }

    /// <summary>
    /// Procedure implementation for detect devices state (Online/Offline) using a whohas
    /// </summary>
    public class PollingDeviceWhoHasProcedure : IProcedure
    {
        #region DATA MEMBERS
        #region PRIVATE DATA MEMBERS

        /// <summary>
        /// VMA data access service
        /// </summary>
        private IObjectAccessService _objectAccessService;

        /// <summary>
        /// Network service
        /// </summary>
        private IRemoteDeviceManagementService _remoteDeviceService;

        
        /// <summary>
        /// To avoid to obtain the presence status for devices twice, this variable control the
        /// polling process.
        /// </summary>
        private bool _notFirstPollingLoop;

        /// <summary>
        /// Backing fields for the synchronized event accessors below.
        /// </summary>
        private OperationStatusHandler eventDataReceived;

        private NetworkStatusHandler eventDeviceOffline;

        #endregion

        #region PROTECTED DATA MEMBERS

        /// <summary>
        /// Procedure argument
        /// </summary>
        protected DoWorkEventArgs _eDoWorkEventArgs;

        #endregion
        #endregion

        #region EVENTS

        public event OperationStatusHandler DataReceivedEvent
        {
            [System.Runtime.CompilerServices.MethodImpl(
                            System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.eventDataReceived += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(
                System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.eventDataReceived -= value;
            }
        }

        public event NetworkStatusHandler DeviceOfflineEvent
        {
            [System.Runtime.CompilerServices.MethodImpl(
                            System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.eventDeviceOffline += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(
                System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.eventDeviceOffline -= value;
            }
        }
        #endregion

        #region CONSTRUCTION
        public PollingDeviceWhoHasProcedure(IObjectAccessService objectAccessService,
            IRemoteDeviceManagementService remoteDeviceService)
        {
            this._objectAccessService = objectAccessService;
            this._remoteDeviceService = remoteDeviceService;
        }
        #endregion

        #region PUBLIC METHODS

        /// <summary>
        /// Makes the next Begin skip judging IHAVE replies, as on the very first call, so masters
        /// are judged only after a fresh round of WhoHas.
        /// </summary>
        public void ResetPollingLoop()
        {
            this._notFirstPollingLoop = false;
        }

        #endregion

        #region IProcedure interface

        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            // Returns false when disconnected or a cancel is pending; otherwise true once all
            // requests and slave reads are done.
            bool bRes = false;

            this._eDoWorkEventArgs = e;
            this._eDoWorkEventArgs.Cancel = false;
            if (this._objectAccessService.IsConnected && !worker.CancellationPending)
            {
                this._eDoWorkEventArgs.Cancel = false;
                PollingDevicesParams pdp = (PollingDevicesParams)e.Argument;

                //To avoid to obtain the presence status for devices twice, this variable control the
                //polling process.
                if (this._notFirstPollingLoop)
                {
                    // Judged before new requests go out, so a master's status reflects replies to
                    // the previous call's WhoHas; the first call has nothing to judge.
                    this._checkControllersStatus(pdp.ControllerList);
                }

                //Slave and Contollers devices are separated because slaves need a presence request
                //unlike the mastes that is detected with an IHAVE response to a previous sent WhoHas
                int deviceId = -1;
                int bacnetIdentifier = 0;
                List<IController> masterCntrls = new List<IController>();
                List<ISlaveController> slaveCntrls = new List<ISlaveController>();

                foreach (IController c in pdp.ControllerList)
                {
                    if (!(c is ISlaveController))
                    {
                        masterCntrls.Add(c);
                    }
                    else
                    {
                        slaveCntrls.Add(c as ISlaveController);
                    }
                }
                // Holds by construction, since each controller lands in exactly one of the two
                // lists.
                Utilities.DesignByContract.Check.Ensure(slaveCntrls.Count + masterCntrls.Count == pdp.ControllerList.Count);


                //Requests for master controllers.
                //Slaves are sent in a different loop cycle. This is because some controllers
                //like NS3 have a router capacity limit that sent too much messages from this procedure
                //can overflow the router and can't switch the NS3 from Offline to Online status
                for (int index = 0; index < masterCntrls.Count; index++)
                {
                    //Because IPC2 and NS3 have router restrictions, is necessary sleep some time between sequence of 20 whoHas
                    //to avoid the saturate the router and interrupt the communication with all devices
                    if (index > 0 && index % 20 == 0)
                    {
                        // Pauses before indexes 20, 40 and so on, e.g. 45 masters give two pauses,
                        // before the 21st and the 41st request.
                        Thread.Sleep(pdp.SequentialWhoHasTimeOut);
                        Utilities.Tracer.LogTracer.WriteMessage("Polling procedure: Slept " + pdp.SequentialWhoHasTimeOut +
                            " (ms) to avoid router overload");
                    }
                    deviceId = masterCntrls[index].DeviceId;
                    bacnetIdentifier = BACnetUtility.MakeObjIdentifier((int)masterCntrls[index].DeviceObject().Type(), deviceId);
                    // The WhoHas limits the device range to this one instance and asks for its
                    // device object identifier, built from the object type and DeviceId.
                    this._remoteDeviceService.WhoHas(deviceId, deviceId, bacnetIdentifier);
                }


                //In this loop, IPC2 slaves are checked with a readProperty (the model is not encoded like an identifier).
                foreach (ISlaveController slave in slaveCntrls)
                {
                    Controller c = slave as Controller;
                    int deviceName = BACnetUtility.MakeObjIdentifier(slave.DeviceObject().BACnetObjectIdentifier(),
                        (int)BACnetPropertyIdentifier.ObjectName);
                    IPropertyData pName = new PropertyData(
                        slave.DeviceObject().BACnetObjectIdentifier());
                    pName.PropertyId = (int)BACnetPropertyIdentifier.ObjectName;
                    // Reads ObjectName at the slave's direct address with WaitTimeForSlaveResponse
                    // as timeout; any nonzero code sets it Offline, and success moves it Online
                    // only from Offline.
                    int iErrCode = this._objectAccessService.ReadProperty(
                        slave.DirectAddressPars, ref pName, pdp.WaitTimeForSlaveResponse);
                    if (iErrCode != 0)
                    {
                        LogTracer.WriteMessage("Slave device with mac " + slave.MacAddress + " is OFFLINE");
                        c.SetNetworkStatus(NetworkStatus.Offline);
                    }
                    else if (c.NetworkStatus == NetworkStatus.Offline)
                    {
                        LogTracer.WriteMessage("Slave device with mac " + slave.MacAddress + " is ONLINE");
                        c.SetNetworkStatus(NetworkStatus.Online);
                    }
                }

                // From here on every Begin judges replies before sending new requests, until
                // ResetPollingLoop.
                this._notFirstPollingLoop = true;
                bRes = true;
            }

            return bRes;
        }

        public void Cancel()
        {
            // Requires a prior Begin, which stores the event args.
            this._eDoWorkEventArgs.Cancel = true;
            LogTracer.WriteWarning("PollingDeviceWhoHasProcedure::Cancel");
        }

        /// <summary>
        /// Overridable. Only masters are judged, and only transitions change status: an Online
        /// master with no matching IHAVE goes Offline, and an Offline master with one goes Online.
        /// An empty reply list turns every Online master Offline.
        /// </summary>
        protected virtual void _checkControllersStatus(VisitableList<IController> controllerList)
        {
            List<IBACnetIHAVEInfo> controllerIHAVEList = this._remoteDeviceService.GetReceivedIHAVE();

            //Check if Offline(from Online) devices are found by the listening
            //if not is the  procedure, the device becomes Offline
            bool bFound = false;

            foreach (IController item in controllerList)
            {
                //Slaves don't answer to a whohas, they are polled with a readProperty in the 
                //respective GetPresence function
                if (!(item is ISlaveController))
                {
                    bFound = this._searchReceivedIHAVE(item.DeviceId, controllerIHAVEList);

                    if (!bFound && item.NetworkStatus == NetworkStatus.Online)
                    {
                        ((Controller)item).SetNetworkStatus(NetworkStatus.Offline);
                        LogTracer.WriteMessage("Controller " + ((Controller)item).DeviceId + " is OFFLINE ");
                    }
                    else if (bFound && item.NetworkStatus == NetworkStatus.Offline)
                    {
                        ((Controller)item).SetNetworkStatus(NetworkStatus.Online);
                        LogTracer.WriteMessage("Controller " + ((Controller)item).DeviceId + " is ONLINE ");
                    }
                }
            }
        }

        /// <summary>
        /// Linear scan comparing device ids; true on the first match and false for an empty list.
        /// </summary>
        private bool _searchReceivedIHAVE(int deviceId, List<IBACnetIHAVEInfo> controllerIHAVEList)
        {
            bool bFound = false;
            foreach (IBACnetIHAVEInfo item in controllerIHAVEList)
            {
                if (item.DeviceId == deviceId)
                {
                    bFound = true;
                    break;
                }
            }

            return bFound;
        }
        #endregion
    }
}
