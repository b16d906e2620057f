/*
 * Wires the BACnet engine together and saves or restores a working session as XML. Init finds the
 * Types\SNVTs.xml database and loads a driver from a plug-in assembly. It then builds the polling,
 * watch, network, object, connection and services managers around one shared worker queue and one
 * driver. SaveSession writes connection, protocol and device settings. LoadSession reads them
 * back, applies parameters at once and hands the device list to an asynchronous load-session
 * procedure on the worker. Polling stops during a load and restarts when it ends, fails or is
 * aborted, and parameters are snapshotted first so an error can put them back.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;

using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.FXCommProBacNet.Engine.FxVMA;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.P2P.Compiler;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.Watch;
using JALBERIO.BACnet.Core;
using ConnectionEventArgs = JALBERIO.FXCommProBacNet.Engine.Connection.ConnectionEventArgs;
using SessionProgressEventArgs = JALBERIO.FXCommProBacNet.Engine.Services.SessionProgressEventArgs;
namespace JALBERIO.FXCommProBacNet.Engine.Core
{
    /// <summary>
    /// Central Engine component.
    /// </summary>
    class EngineManager : IEngineManager
    {
        #region PRIVATE MEMBER
        /*\
        // Attribute
        \*/
        private AsyncEngine.Worker _worker;

        /// <summary>
        /// Set only at the end of a successful Init and cleared by FreeResource; the manager
        /// accessors require it to be true.
        /// </summary>
        private bool _inizialized;

        /// <summary>
        /// Driver built by the maker found in the plug-in assembly; the same instance is handed to
        /// every manager and procedure created in Init.
        /// </summary>
        private FxCommProBACnet.Driver.IBACnetDriver _IDriver;

        private INetworkManager _networkManager;

        private IWatchManager _watchManager;

        private PollingManager _pollingManager;

        private IObjectManager _objectManager;

        private IConnectionManager _connectionManager;

        private IServicesManager _servicesManager;

        /// <summary>
        /// Passed to the PollingManager constructor in Init, so changing it after Init does not
        /// reach that manager.
        /// </summary>
        private int _sequentialWhoHasTimeOut;

        /// <summary>
        /// Built once in Init and reused for every load; each load wraps it in a fresh
        /// WorkerRequest with its own parameters.
        /// </summary>
        private AsyncEngine.IProcedure _loadSessionProcedure;

        /// <summary>
        /// The load-session request last queued; AbortCurrentService checks its type before
        /// aborting the worker, and completion or abort clears it.
        /// </summary>
        private AsyncEngine.WorkerRequest _currentRequest;

        /// <summary>
        /// Progress sink for the load in progress, set by LoadSession and cleared when the load
        /// ends; while null, progress events are dropped.
        /// </summary>
        private OperationServiceProgressCallBack _operationProgressCallBack;

        /// <summary>
        /// Shared by the NetworkManager and the LoadSessionProcedure, so both work on the same site
        /// instance.
        /// </summary>
        private Site _currentSite;
        /// <summary>
        /// Backup of outer communication's parameters.
        /// </summary>
        private IConnectionParameters _connParams;

        /// <summary>
        /// Snapshot taken by _cloneParameters and read back only by _restorePreviousParameters.
        /// </summary>
        private INetworkParameters _netParams;

        private IObjectParameters _objParams;
        #endregion

        #region CONSTANT
        /*\
        // data path
        \*/
        internal const string XMLDataPath = "Data";

        /*\
        // XML Tags
        \*/
        private const string XML_EL_SESSION_TXT = "Session";

        private const string XML_ATT_FILE_SESSION_VERSION_TXT = "Version";

        private const string XML_EL_CONNECTION_SETTINGS_TXT = "Connection";

        /// <summary>
        /// Used both as the element name for local connection settings and as the attribute name
        /// holding the router's network number.
        /// </summary>
        private const string XML_EL_NETWORK_TXT = "Network";

        private const string XML_EL_ROUTER_TXT = "Router";

        private const string XML_ATT_IP_ADDRESS_TXT = "IPAddress";

        private const string XML_ATT_SUBNET_MASK_TXT = "SubnetMask";

        private const string XML_ATT_UDP_PORT_TXT = "UDPPort";

        private const string XML_ATT_NETWORK_NUMBER_TXT = "NetworkNumber";

        /// <summary>
        /// Same text as XML_EL_NETWORK_TXT; LoadSession tells them apart only by position, because
        /// the inner one is consumed by _deserializeConnectionSettings before the loop can see it.
        /// </summary>
        private const string XML_EL_NETWORK_SETTINGS_TXT = "Network";

        private const string XML_EL_PROTOCOL_TXT = "Protocol";

        private const string XML_EL_TOOL_TXT = "Tool";

        private const string XML_ATT_REQ_TIME_OUT_TXT = "RequestTimeOut";

        private const string XML_ATT_NUM_OF_RETRY_TXT = "NumRetry";

        private const string XML_ATT_WRITE_PROP_PRIORITY_TXT = "WritePropPriority";

        private const string XML_ATT_WHO_IS_WAIT_TIME_OUT_TXT = "WhoIsWaitTimeOut";

        private const string XML_ATT_PING_WAIT_TIME_OUT_TXT = "PingWaitTimeOut";

        private const string XML_ATT_DEVICE_POLLING_RATE_TXT = "DevicePollRate";

        private const string XML_ATT_OBJECT_POLLING_RATE_TXT = "ObjectPollRate";

        private const string XML_EL_DEVICES_TXT = "Devices";

        private const string XML_EL_FX_MASTER_DEVICE_TXT = "FxMasterDevice";

        private const string XML_EL_FX_SLAVE_DEVICE_TXT = "FxSlaveDevice";

        private const string XML_EL_MASTER_DEVICE_TXT = "MasterDevice";

        private const string XML_EL_SLAVE_DEVICE_TXT = "SlaveDevice";

        private const string XML_ATT_PHYSICAL_ADDRESS_TXT = "PhysicalAddress";

        private const string XML_ATT_DEVICE_ID_TXT = "DeviceId";

        private const string XML_ATT_SEGMENTATION_SUPPORT_TXT = "SegmentationSupport";

        private const string XML_ATT_MAX_APDU_LENGTH_TXT = "MaxAPDULength";

        private const string XML_ATT_FAMILY_ID_TXT = "FamilyId";

        private const string XML_ATT_APPLICATION_ID_TXT = "ApplicationId";

        private const string XML_ATT_DEVICE_NAME_TXT = "Name";

        private const string XML_ATT_PORT_TXT = "Port";

        private const string XML_EL_PROFILE_TXT = "Profile";

        private const string XML_EL_OBJECT_TXT = "Object";

        private const string XML_EL_CUSTOM_POINT_TXT = "CustomPoint";

        private const string XML_ATT_OBJECT_ID_TXT = "Id";

        private const string XML_ATT_OBJECT_NAME_TXT = "Name";

        private const string XML_ATT_WATCHED_TXT = "Watched";

        private const string XML_ATT_WATCH_RATE_TXT = "Rate";

        private const string XML_ATT_CUSTOM_ITEM_REFERENCE_TXT = "Reference";

        /// <summary>
        /// LoadSession stops reading when it reaches a node with this name, so nothing after it is
        /// read here.
        /// </summary>
        private const string XML_EL_UI_TXT = "UI";
        #endregion

        #region CONSTRUCTORS
        public EngineManager()
        {
            // The worker exists from construction, but the managers that use it are only created
            // by Init.
            _worker = new AsyncEngine.Worker();
            _sequentialWhoHasTimeOut = 3000;
            _inizialized = false;
        }
        #endregion

        #region PUBLIC INTERFACE METHOD

        /// <summary>
        /// Initialize the EngineManager
        /// </summary>
        /// <param name="driverAssemblyPath">Driver assemby path</param>
        /// <returns>True if initialization succeeded, false otherwise</returns>
        public bool Init(string driverAssemblyPath,string snvtsPath)
        {
            bool returnValue = false;
            // Cleared first so an Init that fails or throws leaves the accessors unusable.
            _inizialized = false;
            bool snvts;
            string[] foundFile;

            //Search for Database file
            try
            {
                // First looks under Data in the current working directory; a missing Data folder
                // counts as not found rather than an error.
                string path = System.IO.Directory.GetCurrentDirectory() + @"\Data\";
                foundFile= System.IO.Directory.GetFiles(path, @"Types\SNVTs.xml");
                snvts = foundFile.Length > 0;
            }
            catch(System.IO.DirectoryNotFoundException)
            {
                snvts = false;
            }
            // Falls back to snvtsPath; this second search is not wrapped, so a missing snvtsPath
            // directory throws DirectoryNotFoundException out of Init.
            if (!snvts)
            {
                foundFile = System.IO.Directory.GetFiles(snvtsPath, @"Types\SNVTs.xml");
                snvts = foundFile.Length > 0;
            }
            if (!snvts)
                throw new InvalidEngineInizializationException("Missing database file Types\\SNVTs.xml");

            //Search and load driver
            try
            {
                // A FileNotFoundException from loading becomes an initialization exception; other
                // load errors propagate unchanged, and a false result skips all manager setup so
                // Init returns false.
                returnValue = _dynamicLoadDriverAssembly(driverAssemblyPath);
            }
            catch (System.IO.FileNotFoundException fnfe)
            {
                throw new InvalidEngineInizializationException("Error loading BACnet driver", fnfe);
            }

            if (returnValue)
            {
                JALBERIO.Utilities.DesignByContract.Check.Ensure(_IDriver != null);
                // The procedure maker singleton is given the driver before any manager is built.
                AsyncEngine.Procedure.ObjectProcedureMaker procMaker = 
                                AsyncEngine.Procedure.ObjectProcedureMaker.Instance();

                procMaker.SetDriverInterface(_IDriver);

                //Preload ItemInfo classes
                ObjectModel.Maker.FxItemMaker.Instance(snvtsPath);
                // Creates a few items ahead of use, after the item maker singleton has been
                // created with snvtsPath.
                ObjectModel.Maker.FxItemMaker.Instance().MakeItem("40070", "");
                ObjectModel.Maker.FxItemMaker.Instance().MakeItem("40060", "");
                ObjectModel.Maker.FxItemMaker.Instance().MakeItem("40061", "");
                ObjectModel.Maker.FxItemMaker.Instance().MakeItem("40050", "");
                ObjectModel.Maker.FxItemMaker.Instance().MakeItem("40051", "");

                // Makes sure the object maker singleton exists before the managers are built.
                ObjectModel.Maker.ObjectMaker.Instance();

                //Init engine managers here
                _pollingManager = new PollingManager(_worker,
                                                     _IDriver,
                                                     _sequentialWhoHasTimeOut);

                // The watch manager is built on the polling manager, so polling must exist first,
                // as it must for the network, object, connection and services managers below.
                _watchManager = new WatchManager(_pollingManager);

                _currentSite = new Site();

                _networkManager = new NetworkManager(_worker,
                                                     _IDriver,
                                                     _pollingManager,
                                                     _currentSite);

                _objectManager = new ObjectManager(_worker,
                                                     _IDriver,
                                                     _pollingManager,
                                                     _watchManager);

                _connectionManager = new ConnectionManager(_worker,
                                                     _IDriver,
                                                     _pollingManager);


                // Completes the two-way link: the network manager was built with the polling
                // manager, and only now can polling be given the network manager.
                _pollingManager.SetNetworkManager(_networkManager);


                // A lost or failed connection aborts network and service work through
                // _connectionStatusChangeEventHandler.
                _connectionManager.ConnectionStatusChangeEvent += _connectionStatusChangeEventHandler;


                // P2PManager is a singleton obtained with the network manager and passed on to the
                // services manager.
                P2PManager p2pManager = P2PManager.Instance(_networkManager);

                _servicesManager = new ServicesManager(_worker,
                                                       _IDriver,
                                                       _pollingManager,
                                                       p2pManager);

                // Hands the procedure the watch manager's RemoveWatchesBelongingToController as a
                // callback, together with the shared driver and site.
                _loadSessionProcedure = new LoadSessionProcedure(_IDriver,
                                                                 _currentSite,
                                                                 _watchManager.RemoveWatchesBelongingToController);

                // Worker events carry load-session completion and progress back here; both
                // handlers ignore other procedure types.
                _worker.ResultEvent += _worker_ResultEvent;

                _worker.ProgressBarEvent += _worker_ProgressBarEvent;

                returnValue = true;

                // Set last, so the accessors only work once every manager exists.
                _inizialized = true;
            }

            return returnValue;
        }

        /// <summary>
        /// return true if the the EngineManager was correctly inizialized
        /// </summary>
        public bool IsInizialize()
        {
            return _inizialized;
        }

        public bool SaveSession(XmlWriter xmlWriter)
        {

            bool returnValue = true;
            try
            {
                // Writes Session with Version 1, then the connection, protocol/tool and device
                // blocks, and opens the UI element without closing it; devices come last so their
                // loading can use the already applied network parameters.
                xmlWriter.WriteStartElement(XML_EL_SESSION_TXT);

                xmlWriter.WriteAttributeString(XML_ATT_FILE_SESSION_VERSION_TXT, 1.ToString());

                _serializeConnectionSettings(xmlWriter);

                _serializeNetworkSettings(xmlWriter);

                _serializeDevicesSettings(xmlWriter);

                xmlWriter.WriteStartElement(XML_EL_UI_TXT);
            }
            catch (Exception e)
            {
                returnValue = false;
                // Any failure is rethrown as FxSerializeSessionException carrying only the
                // message, so callers see true or an exception, never false.
                throw new FxSerializeSessionException(e.Message);
            }

            return returnValue;
        }

        /// <summary>
        /// Load an XML session. This is an async operation, you will get a status callback through ProgressDialogCallBack
        /// </summary>
        public bool LoadSession(XmlReader xmlReader, OperationServiceProgressCallBack pCallBack)
        {
            bool returnValue = true;
            SerializeOperationStatus opStatus = SerializeOperationStatus.eSuccess;
            bool requestSent = false;

            //Every object load into the new session will be append to the delevice list 
            List<IController> devList = new List<IController>();

            //keep devices info for UI display inside the ProgressBarDialog
            Dictionary<int, DeviceSerializationInfo> devsInfo = new Dictionary<int, DeviceSerializationInfo>();

            // Checked before anything changes, because status is reported only through this event
            // and the worker result handler raises it without a null check.
            if (SerializeSessionEvent == null) throw new ApplicationException("Serialize event has to registered");

            try
            {
                // Polling is stopped and queued work dropped so nothing runs while parameters are
                // replaced. _worker_ResultEvent or AbortCurrentService starts polling again, or
                // LoadSession itself when no request is sent or loading fails.
                _pollingManager.StopPolling();

                _worker.ClearQueue();

                // Stored so worker progress events reach the caller while the load runs.
                _operationProgressCallBack = pCallBack;

                // Snapshot taken before any settings are read, so every error path can restore the
                // old values.
                _cloneParameters();

                do
                {
                    // Advances one node per pass and dispatches on its name; nodes with other
                    // names, including end tags, fall through the switch.
                    xmlReader.Read();
                    switch (xmlReader.Name)
                    {
                        case (XML_EL_CONNECTION_SETTINGS_TXT):
                            // Reports progress in three steps: loading, settings applied, and done
                            // after connecting.
                            SerializeSessionEvent(this, new SerializeEventArgs(SerializeMode.eLoad,
                                           SerializeOperationStatus.eConnectionLoading));

                            _deserializeConnectionSettings(xmlReader);

                            SerializeSessionEvent(this, new SerializeEventArgs(SerializeMode.eLoad,
                                           SerializeOperationStatus.eConnectionSettings));

                            // Reconnects only if the new local and router addresses pass the
                            // check; otherwise the load stops with eError and parameters are
                            // rolled back below.
                            if (_checkConnectionConsistency())
                            {
                                _connectionManager.Connect();
                                SerializeSessionEvent(this, new SerializeEventArgs(SerializeMode.eLoad,
                                               SerializeOperationStatus.eOperationDone));
                            }
                            else
                                opStatus = SerializeOperationStatus.eError;
                            break;
                            

                        case (XML_EL_NETWORK_SETTINGS_TXT):
                            _deserializeNetworkSettings(xmlReader);
                            break;
                            

                        case XML_EL_DEVICES_TXT:
                            // Devices are parsed and sent together; slave controllers take the
                            // router UDP port from the network parameters, so Connection must come
                            // before Devices in the file for the loaded value to be used.
                            _deserializeDevicesSettings(xmlReader, devList, devsInfo);

                            _sendLoadSessionRequest(devList, devsInfo);
                            // From here the final status is reported by _worker_ResultEvent, not
                            // by this method.
                            requestSent = true;
                            break;
                            
                    }
                    // An error ends the loop at once: status raised, parameters restored, polling
                    // resumed and the callback released.
                    if (opStatus == SerializeOperationStatus.eError)
                    {
                        SerializeSessionEvent(this, new SerializeEventArgs(SerializeMode.eLoad,
                                       opStatus));
                        _restorePreviousParameters();
                        _pollingManager.StartPolling();
                        _operationProgressCallBack = null;
                        break;
                    }
                } while (!(xmlReader.Name == XML_EL_UI_TXT || xmlReader.EOF));

                // With no Devices element nothing is queued, so the load finishes here: status
                // raised, polling resumed and the callback dropped. A session saved with zero
                // controllers has no Devices block and takes this path.
                if (!requestSent && opStatus != SerializeOperationStatus.eError)
                {
                    SerializeSessionEvent(this, new SerializeEventArgs(SerializeMode.eLoad,
                                   opStatus));
                    _pollingManager.StartPolling();
                    _operationProgressCallBack = null;
                }

            }
            catch (Exception)
            {
                // Any exception while reading or applying settings rolls parameters back, resumes
                // polling and reports eOperationFailed followed by eError; the method then returns
                // false.
                returnValue = false;
                _restorePreviousParameters();
                _pollingManager.StartPolling();
                SerializeSessionEvent(this, new SerializeEventArgs(SerializeMode.eLoad,
                               SerializeOperationStatus.eOperationFailed));
                SerializeSessionEvent(this, new SerializeEventArgs(SerializeMode.eLoad,
                               SerializeOperationStatus.eError));
            }
            return returnValue;
        }

        public void LaunchFxVMAPlugIn()
        {
            JALBERIO.CommPro.VMA.Interfaces.IFxVMAWizardManager VMAWizardManager;

            // The wizard gets the current controller list, the driver and the shared worker, so
            // its requests queue alongside the engine's own; Init must have run first.
            VMAWizardManager = new FxVMAWizardManager(_networkManager.ControllerList(), _IDriver, _worker);

            JALBERIO.CommPro.VMA.FxVMAPlugin _fxVmaPlugin = new JALBERIO.CommPro.VMA.FxVMAPlugin();
            _fxVmaPlugin.Show(VMAWizardManager, true, "en-US");
        }
        /// <summary>
        /// NetworkManager accesor
        /// </summary>
        public INetworkManager NetworkManager
        {
            get
            {
                // Contract precondition: calling this before a successful Init, or after
                // FreeResource, fails the check; the other accessors below follow the same rule.
                JALBERIO.Utilities.DesignByContract.Check.Require(_inizialized == true);
                return _networkManager;
            }
        }

        /// <summary>
        /// ConnectionManager accesor
        /// </summary>
        public IConnectionManager ConnectionManager
        {
            get
            {
                JALBERIO.Utilities.DesignByContract.Check.Require(_inizialized == true);
                return _connectionManager;
            }
        }

        /// <summary>
        /// ObjectManager accesor
        /// </summary>
        public IObjectManager ObjectManager
        {
            get
            {
                JALBERIO.Utilities.DesignByContract.Check.Require(_inizialized == true);
                return _objectManager;
            }
        }

        /// <summary>
        /// ServicesManager accesor
        /// </summary>
        public IServicesManager ServicesManager
        {
            get
            {
                JALBERIO.Utilities.DesignByContract.Check.Require(_inizialized == true);
                return _servicesManager;
            }
        }

        /// <summary>
        /// WatchManager accesor
        /// </summary>
        public IWatchManager WatchManager
        {
            get
            {
                JALBERIO.Utilities.DesignByContract.Check.Require(_inizialized == true);
                return _watchManager;
            }
        }

        public IDeviceInfosDBManager DeviceDBManager
        {
            get
            {
                // Unlike the other accessors this one has no initialization check and returns the
                // database singleton directly.
                return DeviceInfosDBManager.Instance();
            }
        }

        /// <summary>
        /// exposed public net occupancy percentage
        /// </summary>
        public int NetworkOccupancy()
        {
            return _worker.OccupancyPercent;
        }

        public void FreeResource()
        {
            // Does nothing unless initialized; afterwards the flag is cleared, so the accessors
            // fail their precondition until Init runs again.
            if (_inizialized == true)
            {
                _connectionManager.Close();

                // The driver is closed only if it reports itself open.
                if (_IDriver != null && _IDriver.IsOpened() == true)
                {
                    _IDriver.Close();
                }
                _inizialized = false;
            }
        }

        /// <summary>
        /// stop polling, cancel requestEnqueue, stop current service
        /// </summary>
        public void AbortCurrentService()
        {
            // Queued work is dropped and polling resumed before the running request is touched.
            _worker.ClearQueue();

            _pollingManager.StartPolling();
            // The worker's running request is aborted only when the tracked request is a load
            // session; any other running request is left alone.
            if ((_currentRequest != null) && (_currentRequest.ProcedureType == AsyncEngine.ProcedureType.LoadSession))
                _worker.AbortCurrentRequest();

            _currentRequest = null;

            if (_operationProgressCallBack != null)
            {
                _operationProgressCallBack = null;
            }
        }
        #endregion

        #region PRIVATE MEMBER METHOD

        void _connectionStatusChangeEventHandler(object sender, ConnectionEventArgs e)
        {
            // on connection lost, on connection fails "stop" all current proccess
            if (e.ConnectionStatus == false)
            {
                // Runs only on a false status, meaning the connection was lost or failed; both
                // managers are told to stop their current work.
                _networkManager.AbortCurrentRequest();

                _servicesManager.AbortCurrentService();
            }
        }

        void _serializeConnectionSettings(XmlWriter xmlWriter)
        {
            // Connection holds two children: Network with the local IP, mask and UDP port, and
            // Router with the router's IP, UDP port and network number;
            // _deserializeConnectionSettings reads them back in exactly this order.
            IConnectionParameters connParams = _connectionManager.ConnectionParams;
            INetworkParameters netParams = _networkManager.NetworkParams;

            xmlWriter.WriteStartElement(XML_EL_CONNECTION_SETTINGS_TXT);
            xmlWriter.WriteStartElement(XML_EL_NETWORK_TXT);
            xmlWriter.WriteAttributeString(XML_ATT_IP_ADDRESS_TXT, connParams.IPAddress);
            xmlWriter.WriteAttributeString(XML_ATT_SUBNET_MASK_TXT, connParams.IPSubNet);
            xmlWriter.WriteAttributeString(XML_ATT_UDP_PORT_TXT, connParams.UDPPort.ToString());
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement(XML_EL_ROUTER_TXT);
            xmlWriter.WriteAttributeString(XML_ATT_IP_ADDRESS_TXT, netParams.IPAddress);
            xmlWriter.WriteAttributeString(XML_ATT_UDP_PORT_TXT, netParams.UDPPort.ToString());
            // The network number is stored under the attribute name Network, the same name the
            // reader looks up.
            xmlWriter.WriteAttributeString(XML_EL_NETWORK_TXT, netParams.NetworkNumber.ToString());
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
        }

        void _serializeNetworkSettings(XmlWriter xmlWriter)
        {
            // Protocol holds request timeout, retry count and write priority; Tool holds the
            // Who-Is and ping wait times and both polling rates; _deserializeNetworkSettings reads
            // them in this order.
            INetworkParameters netParams = _networkManager.NetworkParams;
            IObjectParameters objParams = _objectManager.Parameters;

            xmlWriter.WriteStartElement(XML_EL_NETWORK_TXT);
            xmlWriter.WriteStartElement(XML_EL_PROTOCOL_TXT);
            xmlWriter.WriteAttributeString(XML_ATT_REQ_TIME_OUT_TXT, objParams.ConfirmRequestTimeout.ToString());
            xmlWriter.WriteAttributeString(XML_ATT_NUM_OF_RETRY_TXT, objParams.NumberOfRetry.ToString());
            xmlWriter.WriteAttributeString(XML_ATT_WRITE_PROP_PRIORITY_TXT, objParams.WritePropertyPriority.ToString());
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement(XML_EL_TOOL_TXT);
            xmlWriter.WriteAttributeString(XML_ATT_WHO_IS_WAIT_TIME_OUT_TXT, netParams.WhoIsWaitTimeOut.ToString());
            xmlWriter.WriteAttributeString(XML_ATT_PING_WAIT_TIME_OUT_TXT, netParams.PingWaitTimeOut.ToString());
            xmlWriter.WriteAttributeString(XML_ATT_DEVICE_POLLING_RATE_TXT, objParams.DevicePollingRate.ToString());
            xmlWriter.WriteAttributeString(XML_ATT_OBJECT_POLLING_RATE_TXT, objParams.ObjectPollingRate.ToString());
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
        }

        void _serializeDevicesSettings(XmlWriter xmlWriter)
        {
            BACnetDeviceType devType = BACnetDeviceType.FxMaster;
            List<IController> cntrl = null;

            //new copy of the list, to avoid IEnumerator exception while we iterate over the list
            cntrl = new List<IController>(_networkManager.ControllerList());

            // With no controllers the Devices element is left out entirely, so loading this
            // session queues no load-session request.
            if (cntrl.Count != 0)
            {
                xmlWriter.WriteStartElement(XML_EL_DEVICES_TXT);

                foreach (IController dev in cntrl)
                {
                    // IsFx is tested first, so an Fx controller is saved as FxMasterDevice even if
                    // it also implements ISlaveController; other slaves become SlaveDevice and
                    // everything else MasterDevice.
                    devType = BACnetDeviceType.FxMaster;
                    if (dev.IsFx() == true)
                    {
                        xmlWriter.WriteStartElement(XML_EL_FX_MASTER_DEVICE_TXT);

                    }
                    else if (dev is ISlaveController)
                    {
                        devType = BACnetDeviceType.ThirdPartSlave;
                        xmlWriter.WriteStartElement(XML_EL_SLAVE_DEVICE_TXT);
                    }
                    else
                    {
                        devType = BACnetDeviceType.ThirdPartMaster;
                        xmlWriter.WriteStartElement(XML_EL_MASTER_DEVICE_TXT);
                    }

                    xmlWriter.WriteAttributeString(XML_ATT_DEVICE_NAME_TXT, dev.Name.ToString());
                    xmlWriter.WriteAttributeString(XML_ATT_PHYSICAL_ADDRESS_TXT, dev.MacAddress.ToString());
                    xmlWriter.WriteAttributeString(XML_ATT_NETWORK_NUMBER_TXT, dev.NetworkNumber.ToString());
                    xmlWriter.WriteAttributeString(XML_ATT_DEVICE_ID_TXT, dev.DeviceId.ToString());
                    // Max APDU length and segmentation support are written as the device object's
                    // string values and set back the same way when loading.
                    xmlWriter.WriteAttributeString(XML_ATT_MAX_APDU_LENGTH_TXT, dev.DeviceObject().MaxAPDULength.Value);
                    xmlWriter.WriteAttributeString(XML_ATT_SEGMENTATION_SUPPORT_TXT, dev.DeviceObject().SegmentationSupported.Value);

                    if (devType == BACnetDeviceType.FxMaster)
                    {
                        // Only Fx masters add family and application IDs, and only slaves add the
                        // port and IP address the loader needs to rebuild their direct address.
                        xmlWriter.WriteAttributeString(XML_ATT_FAMILY_ID_TXT, ((IFxController)dev).FamilyID.ToString());
                        xmlWriter.WriteAttributeString(XML_ATT_APPLICATION_ID_TXT, ((IFxController)dev).ApplicationID().ToString());

                    }
                    else if (devType == BACnetDeviceType.ThirdPartSlave)
                    {
                        xmlWriter.WriteAttributeString(XML_ATT_PORT_TXT, ((ISlaveController)dev).DirectAddressPars.Port.ToString());
                        xmlWriter.WriteAttributeString(XML_ATT_IP_ADDRESS_TXT, ((ISlaveController)dev).DirectAddressPars.IPAddress);
                    }

                    // A profile is written only for controllers whose profile has been explored;
                    // others get no Profile child.
                    if (dev.IsProfileExplored == true)
                    {
                        _serializeProfileSettings(xmlWriter, dev);
                    }
                    xmlWriter.WriteEndElement();
                }

                xmlWriter.WriteEndElement();
            }

        }

        void _serializeProfileSettings(XmlWriter xmlWriter, IController cntrl)
        {
            ICommProObject obj = null;

            // Profile is omitted for an empty object list; each object carries its identifier and
            // name, plus Watched=1 and its polling rate when under watch.
            if (cntrl.Objects().Count() != 0)
            {
                xmlWriter.WriteStartElement(XML_EL_PROFILE_TXT);

                for (int i = 0; i < cntrl.Objects().Count(); i++)
                {

                    obj = cntrl.Objects().Object(i);

                    xmlWriter.WriteStartElement(XML_EL_OBJECT_TXT);
                    xmlWriter.WriteAttributeString(XML_ATT_OBJECT_ID_TXT, obj.BACnetObjectIdentifier().ToString());
                    // XML_ATT_DEVICE_NAME_TXT and XML_ATT_OBJECT_NAME_TXT are both Name, so the
                    // loader finds this value under the name it reads.
                    xmlWriter.WriteAttributeString(XML_ATT_DEVICE_NAME_TXT, obj.Name());

                    if (_watchManager.isUnderWatch(obj) == true)
                    {
                        xmlWriter.WriteAttributeString(XML_ATT_WATCHED_TXT, "1");
                        xmlWriter.WriteAttributeString(XML_ATT_WATCH_RATE_TXT, obj.PollingRate.ToString());
                    }

                    if (obj is IFxCustomPoint)
                    {
                        foreach (IFxCustomItem customItem in ((IFxCustomPoint)obj).FxCustomItems())
                        {
                            xmlWriter.WriteStartElement(XML_EL_CUSTOM_POINT_TXT);
                            // References are saved upper-cased; the loader parses them as
                            // hexadecimal, where letter case does not matter.
                            xmlWriter.WriteAttributeString(XML_ATT_CUSTOM_ITEM_REFERENCE_TXT, customItem.ReferenceKey.ToUpper());
                            xmlWriter.WriteEndElement();
                        }

                    }
                    xmlWriter.WriteEndElement();

                }
                xmlWriter.WriteEndElement();
            }
        }

        void _deserializeConnectionSettings(XmlReader xmlReader)
        {
            IConnectionParameters connParams = _connectionManager.ConnectionParams;
            INetworkParameters netParams = _networkManager.NetworkParams;

            // Relies on the fixed layout written by _serializeConnectionSettings: each Read must
            // land on the next element, Network then Router, so the reader has to skip whitespace.
            xmlReader.Read();
            connParams.IPAddress = xmlReader.GetAttribute(XML_ATT_IP_ADDRESS_TXT);
            connParams.IPSubNet = xmlReader.GetAttribute(XML_ATT_SUBNET_MASK_TXT);
            // Convert.ToInt32 of a missing attribute (null) gives 0, while non-numeric text throws
            // and fails the whole load through LoadSession's catch.
            connParams.UDPPort = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_UDP_PORT_TXT));
            xmlReader.Read();
            netParams.IPAddress = xmlReader.GetAttribute(XML_ATT_IP_ADDRESS_TXT);
            netParams.UDPPort = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_UDP_PORT_TXT));
            netParams.NetworkNumber = Convert.ToInt32(xmlReader.GetAttribute(XML_EL_NETWORK_TXT));
            // Moves off the Router element before control returns to LoadSession's loop.
            xmlReader.Read();

        }

        void _deserializeNetworkSettings(XmlReader xmlReader)
        {
            INetworkParameters netParams = _networkManager.NetworkParams;
            IObjectParameters objParams = _objectManager.Parameters;

            // Same fixed layout as the save side, Protocol then Tool; values go straight into the
            // live parameter objects, which is why LoadSession snapshots them first.
            xmlReader.Read();
            objParams.ConfirmRequestTimeout = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_REQ_TIME_OUT_TXT));
            objParams.NumberOfRetry = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_NUM_OF_RETRY_TXT));
            objParams.WritePropertyPriority = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_WRITE_PROP_PRIORITY_TXT));
            xmlReader.Read();
            netParams.WhoIsWaitTimeOut = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_WHO_IS_WAIT_TIME_OUT_TXT));
            netParams.PingWaitTimeOut = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_PING_WAIT_TIME_OUT_TXT));
            objParams.DevicePollingRate = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_DEVICE_POLLING_RATE_TXT));
            objParams.ObjectPollingRate = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_OBJECT_POLLING_RATE_TXT));
            xmlReader.Read();
        }

        /// <summary>
        /// Deserialize devices array from XML file
        /// 
        /// </summary>
        void _deserializeDevicesSettings(XmlReader xmlReader, List<IController> cntrls, Dictionary<int, DeviceSerializationInfo> devsInfo)
        {
            // The controller maker uses the shared driver for every device it creates.
            JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker.ControllerMaker cntMaker = 
                                new JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker.ControllerMaker(_IDriver);

            IController newDevice = null;
            JALBERIO.FxCommProBACnet.Driver.BACnetServices.IDirectAddressParameter directAddressPars = null;

            string name = string.Empty;
            int deviceID = -1;
            int physicalAddress = -1;
            int networkNumber = -1;

            // Steps into the Devices block; the loop ends on the next node named Devices, which is
            // its end tag.
            xmlReader.Read();
            do
            {
                // Each start element other than Profile is a device; a Profile start element
                // belongs to the device read just before it, so devices and their profiles must
                // stay in saved order.
                if (xmlReader.IsStartElement() && xmlReader.Name != XML_EL_PROFILE_TXT)
                {
                    name = xmlReader.GetAttribute(XML_ATT_DEVICE_NAME_TXT);
                    // Missing numeric attributes become 0; the physical address is also the key
                    // used for devsInfo.
                    physicalAddress = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_PHYSICAL_ADDRESS_TXT));
                    networkNumber = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_NETWORK_NUMBER_TXT));
                    deviceID = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_DEVICE_ID_TXT));

                    switch (xmlReader.Name)
                    {
                        //Handle Controllers
                        case XML_EL_FX_MASTER_DEVICE_TXT:
                            // Family ID is parsed as UInt16, so a value outside 0 to 65535 throws
                            // and fails the load; it is also stored as text on the device object
                            // alongside the application ID.
                            newDevice = cntMaker.makeFxController(deviceID, physicalAddress, networkNumber, Convert.ToUInt16(xmlReader.GetAttribute(XML_ATT_FAMILY_ID_TXT)));

                            ((IController)newDevice).DeviceObject().FamilyID.Value = xmlReader.GetAttribute(XML_ATT_FAMILY_ID_TXT);
                            ((IController)newDevice).DeviceObject().ApplicationID.Value = xmlReader.GetAttribute(XML_ATT_APPLICATION_ID_TXT);
                            break;
                        case XML_EL_MASTER_DEVICE_TXT:
                            newDevice = cntMaker.make3rdPartyController(deviceID, physicalAddress, networkNumber);
                            break;
                        case XML_EL_SLAVE_DEVICE_TXT:
                            // we prepare the direct address properties to the third part slave controller
                            directAddressPars = new FxCommProBACnet.Driver.BACnetServices.DirectAddressParameter();
                            // A slave's direct address combines its saved MAC, network, IP and
                            // port with the router UDP port currently held in the network
                            // parameters.
                            directAddressPars.Mac = physicalAddress;
                            directAddressPars.Network = networkNumber;
                            directAddressPars.IPAddress = xmlReader.GetAttribute(XML_ATT_IP_ADDRESS_TXT);
                            directAddressPars.Port = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_PORT_TXT));
                            directAddressPars.UDPPort = _networkManager.NetworkParams.UDPPort;
                            // we make a third part slave controller and passe it the direct address parameter
                            newDevice = cntMaker.make3rdPartySlaveController(deviceID, directAddressPars);
                            break;
                    }


                    // Name, max APDU length and segmentation are set the same way for all three
                    // device kinds.
                    newDevice.Name = name;

                    newDevice.DeviceObject().MaxAPDULength.Value = xmlReader.GetAttribute(XML_ATT_MAX_APDU_LENGTH_TXT);
                    newDevice.DeviceObject().SegmentationSupported.Value = xmlReader.GetAttribute(XML_ATT_SEGMENTATION_SUPPORT_TXT);

                    cntrls.Add(newDevice);
                    // Keyed by physical address: two devices with the same address make
                    // Dictionary.Add throw ArgumentException, which LoadSession turns into a
                    // failed load.
                    devsInfo.Add(physicalAddress, new DeviceSerializationInfo(newDevice.Name));
                }
                else if (xmlReader.IsStartElement() && xmlReader.Name == XML_EL_PROFILE_TXT)
                {
                    _deserializeProfileSettings(xmlReader, newDevice);
                }

                xmlReader.Read();

            } while (xmlReader.Name != XML_EL_DEVICES_TXT);

            // Moves past the Devices end tag before returning.
            xmlReader.Read();
        }

        void _deserializeProfileSettings(XmlReader xmlReader, IController cntrl)
        {
            ICommProObject obj = null;
            IFxCustomPoint customPoint = null;
            List<ICommProObject> objList = null;
            ObjectModel.Maker.ObjectMaker objMaker = null;

            string objectID = string.Empty;
            string objectName = string.Empty;
            byte[] customItemRef = null;
            bool watched = false;
            int watchRate = 0;

            objList = new List<ICommProObject>();
            // Objects are collected in a list and handed to the controller in one LoadProfile call
            // at the end.
            objMaker = ObjectModel.Maker.ObjectMaker.Instance();

            xmlReader.Read();
            do
            {
                // Only Object start elements create objects; other nodes, including end tags and
                // CustomPoint children consumed below, are passed over by the Read at the bottom.
                if (xmlReader.IsStartElement() && xmlReader.Name == XML_EL_OBJECT_TXT)
                {
                    objectID = xmlReader.GetAttribute(XML_ATT_OBJECT_ID_TXT);

                    objectName = xmlReader.GetAttribute(XML_ATT_OBJECT_NAME_TXT);

                    // Watched is true whenever the attribute is present, whatever its value; a
                    // missing Rate becomes 0.
                    watched = (xmlReader.GetAttribute(XML_ATT_WATCHED_TXT) != null);
                    watchRate = Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_WATCH_RATE_TXT));

                    // The object type is derived from the decimal object identifier, then the
                    // identifier and name are stored on the object as the saved strings.
                    obj = objMaker.MakeObject((eBACnetObjectTypes)CommProUtility.GetObjTypeFromObjIdentifier(Convert.ToInt32(objectID)));
                    obj.Owner = cntrl;
                    obj.SetData(75, objectID);

                    obj.SetData(77, objectName);

                    if (obj is IFxCustomPoint)
                    {
                        customPoint = ((IFxCustomPoint)obj);
                        // Each CustomPoint child becomes one custom item on this point. The first
                        // is found as a descendant, the following ones as siblings.
                        if (xmlReader.ReadToDescendant(XML_EL_CUSTOM_POINT_TXT))
                        do
                        {
                            // The hex reference becomes three bytes, most significant first: on a
                            // little-endian machine "0A0B0C" parses to 0x000A0B0C, GetBytes yields
                            // 0C 0B 0A 00, the first three are copied and reversed to 0A 0B 0C;
                            // any higher byte is dropped.
                            customItemRef = new byte[3];
                            Array.Copy(BitConverter.GetBytes(Convert.ToInt32(xmlReader.GetAttribute(XML_ATT_CUSTOM_ITEM_REFERENCE_TXT), 16)), customItemRef, 3);
                            Array.Reverse(customItemRef);

                            customPoint.FxCustomItems().Add(new ObjectModel.Objects.FxCustomItem(customItemRef, customPoint));
                            
                        } while (xmlReader.ReadToNextSibling(XML_EL_CUSTOM_POINT_TXT));
                    }

                    if (watched)
                    {
                        // The watch is added first and the polling rate from the file applied
                        // after it.
                        _watchManager.AddWatch(obj);
                        obj.PollingRate = watchRate;
                    }

                    objList.Add(obj);
                }
                // The loop ends on the next node named Profile, its end tag; the list is then
                // loaded on the controller, which must be the concrete Controller class for the
                // cast to succeed.
                xmlReader.Read();
            } while (xmlReader.Name != XML_EL_PROFILE_TXT);

            ((ObjectModel.Controllers.Controller)cntrl).LoadProfile(objList);
        }

        /// <summary>
        /// if Engine outer communication parameters combination would not be able to communicate with device to be loaded,
        /// a LoadSessionError is raised and processing is terminated
        /// </summary>
        bool _checkConnectionConsistency()
        {
            IConnectionParameters connParams = _connectionManager.ConnectionParams;
            INetworkParameters netParams = _networkManager.NetworkParams;

            bool result = false;

            // The ping is sent only when the local and router addresses pass the subnet check,
            // since && short-circuits; either failing makes LoadSession stop with eError.
            result = CommProUtility.CheckSubNetCompatibility(connParams.IPAddress, netParams.IPAddress) &&
              _connectionManager.Ping(netParams.IPAddress);

            return result;
        }

        void _sendLoadSessionRequest(List<IController> cntrls, Dictionary<int, DeviceSerializationInfo> devsInfo)
        {
            LoadSessionProcedureParams procPars = new LoadSessionProcedureParams(cntrls, devsInfo, _networkManager.NetworkParams);
            // Every load creates a new request around the shared procedure; it is queued only
            // while the worker has room.
            _currentRequest = new AsyncEngine.WorkerRequest(_loadSessionProcedure, AsyncEngine.ProcedureType.LoadSession, procPars, 1);

            if (_currentRequest != null && _worker.IsFull == false)
            {
                _worker.Enqueue(_currentRequest);
            }
        }

        void _worker_ResultEvent(object sender, AsyncEngine.WorkerEventArgs wea)
        {
            SerializeEventArgs seArgs = null;
            // Only load-session results are handled; every other worker result is ignored here.
            if (wea.ProcedureType == AsyncEngine.ProcedureType.LoadSession)
            {
                SerializeOperationStatus opStatus = SerializeOperationStatus.eError;
                // Success maps to eSuccess, a cancelled status to eAbort, and anything else to
                // eError; only eError restores the snapshot, so an aborted load keeps whatever
                // parameters were already applied.
                if (wea.Result == AsyncEngine.ProcedureResult.Success)
                {
                    opStatus = SerializeOperationStatus.eSuccess;
                }
                else if (wea.Status == AsyncEngine.ProcedureStatus.Cancelled)
                {
                    opStatus = SerializeOperationStatus.eAbort;
                }
                
                if (opStatus == SerializeOperationStatus.eError)
                {
                    _restorePreviousParameters();
                }

                seArgs = new SerializeEventArgs(SerializeMode.eLoad,opStatus);

                // Status is raised before polling resumes; the callback and tracked request are
                // then released, so later progress is dropped.
                SerializeSessionEvent(this, seArgs);

                _pollingManager.StartPolling();

                //free connections
                _operationProgressCallBack = null;
                _currentRequest = null;
            }
        }

        void _worker_ProgressBarEvent(object sender, AsyncEngine.ProgressBarEventArgs pbea)
        {
            // UserState is cast to DeviceSerializationInfo, so load-session progress must carry
            // one or the cast throws.
            if (pbea.ProcedureType == AsyncEngine.ProcedureType.LoadSession)
                _updateProgressBar((DeviceSerializationInfo)pbea.UserState, pbea.ProgressBarValue);   
        }


        /// <summary>
        /// Raise UpdateProgressBar event
        /// </summary>
        /// <param name="value"></param>
        void _updateProgressBar(DeviceSerializationInfo state,int value)
        {
            // Progress arriving after the load ends or is aborted finds the callback null and is
            // dropped.
            if (_operationProgressCallBack != null)
            {
                _operationProgressCallBack(new SessionProgressEventArgs(state, value));
            }
        }

        /// <summary>
        /// Save previous communication parameters into memory in case the serialization
        /// operation fails
        /// </summary>
        void _cloneParameters()
        {
            IConnectionParameters connParams = _connectionManager.ConnectionParams;
            INetworkParameters netParams = _networkManager.NetworkParams;
            IObjectParameters objParams = _objectManager.Parameters;
            
            // Clones are kept rather than references because loading overwrites the live parameter
            // objects in place.
            _connParams = connParams.Clone();
            _netParams = netParams.Clone();
            _objParams = objParams.Clone();
        }

        void _restorePreviousParameters()
        {
            IConnectionParameters connParams = _connectionManager.ConnectionParams;
            INetworkParameters netParams = _networkManager.NetworkParams;
            IObjectParameters objParams = _objectManager.Parameters;
            
            // Copies the snapshot back into the same parameter objects the managers hold, so no
            // manager needs a new reference.
            connParams.CopyFrom(_connParams);
            netParams.CopyFrom(_netParams);
            objParams.CopyFrom(_objParams);


        }

        bool _dynamicLoadDriverAssembly(string assemblyPath)
        {
            bool returnValue = false;

            // LoadFrom throws FileNotFoundException for a missing path, which Init wraps in its
            // own exception.
            System.Reflection.Assembly importAsm = System.Reflection.Assembly.LoadFrom(assemblyPath);

            Type[] assemblyTypeArr = importAsm.GetTypes();

            // IsSubclassOf matches only derived classes, not interface implementers, so the maker
            // must be a base class; the first matching type is used and the search stops there.
            foreach (Type assemblyType in assemblyTypeArr)
            {
                /*\
                //Looks for type derived from [FxCommProBACnet.Driver.IBACnetDriverMaker] class
                \*/
                if (assemblyType.IsSubclassOf(typeof(FxCommProBACnet.Driver.IBACnetDriverMaker)))
                {
                    /*\
					//Used Type.FullName to get esaily class we're looing for
					\*/
					FxCommProBACnet.Driver.IBACnetDriverMaker driverMaker = (FxCommProBACnet.Driver.IBACnetDriverMaker)importAsm.CreateInstance(assemblyType.FullName);

                    // Success depends on MakeDriver returning a driver; an assembly with no maker
                    // type returns false.
                    _IDriver = driverMaker.MakeDriver();

                    returnValue = (_IDriver != null);

                    break;
                }
            }

            return returnValue;
        }


        /// <summary>
        /// LoadSession refuses to run without a subscriber; it receives every load status, from the
        /// connection stages to the final result.
        /// </summary>
        public event EventHandler<SerializeEventArgs> SerializeSessionEvent;
        #endregion
    }
}
