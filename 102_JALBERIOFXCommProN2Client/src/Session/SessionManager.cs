/*
 * Saves and restores a communication session as XML: the N2 connection (port, connection type,
 * baud rate) and the devices with their profiles, regions, points, custom points and watch
 * settings. Load stops the shared worker and polling, opens the connection named in the Connection
 * element, rebuilds the devices through the client's device factory, reports them through
 * LoadDevices, and queues a LoadSession procedure on the worker. When the worker reports that
 * procedure finished successfully, _worker_ResultEvent hands the client's devices and watch list
 * to the polling manager and starts both polls; a cancelled run closes the interface and clears
 * the loaded state. Save writes the element structure the load path reads back, and _n2NetInt, set
 * during Load, is shared by the loading helpers and the result handler.
 */
namespace JALBERIO.FXCommProN2.Client.Session {
	using System;
	using System.Collections.Generic;
	using System.Xml.XPath;
	using System.Xml;
	using System.IO;
	using System.Windows.Forms;
	using System.Collections.ObjectModel;
    using System.Drawing;

	using JALBERIO.Common.Network.N2;
	using JALBERIO.CommPro.Connection;
	using JALBERIO.FXCommProN2.Server.Interfaces;
	using JALBERIO.Common.Items;
	using JALBERIO.Common.Types;

    using JALBERIO.Utilities.Generics;
	using JALBERIO.FXCommProN2.Client.Procedures;

    /// <summary>
    /// Implements ISessionManager over a client, connection manager, worker and polling manager
    /// supplied by the caller; it creates only its LoadSession procedure instance and its
    /// subscription to the worker's ResultEvent.
    /// </summary>
    internal class SessionManager : ISessionManager, IDisposable
    {
		#region Consts
        /// <summary>
        /// Element names for device nodes under Devices: SaveDevices picks one per device, and
        /// loadDevices treats the four Fx names as FX devices and any other name as a third-party
        /// device.
        /// </summary>
        private const string _TYPE_FX_DEVICE = "FxDevice";
        private const string _TYPE_FX_MASTER_DEVICE = "FxMasterDevice";
        private const string _TYPE_FX_SLAVE_DEVICE = "FxSlaveDevice";
        private const string _TYPE_FX_GATEWAY_DEVICE = "FxGateWayDevice";
        private const string _TYPE_3RD_PARTY_GATEWAY_DEVICE = "ThirdPartyGatewayDevice";
        private const string _TYPE_3RD_PARTY_DEVICE = "ThirdPartyDevice";
		#region Region Types
		/// <summary>
		/// Region names looked up in the profile by loadProfile, which maps Region ID 1 to 7 onto
		/// AI, BI, AO, BO, ADF, ADI and BD in that order.
		/// </summary>
		private const string _cRegionAI = "AI";
        private const string _cRegionBI = "BI";
        private const string _cRegionAO = "AO";
        private const string _cRegionBO = "BO";
        private const string _cRegionADF = "ADF";
        private const string _cRegionADI = "ADI";
        private const string _cRegionBD = "BD";
		#endregion

		#region "Connection" XMLNode and attributes
        /// <summary>
        /// _CONNECTION is the element name used when writing, while _CONNECTION_NODE is the
        /// absolute XPath used when reading, so the element must sit directly under a Session root.
        /// </summary>
        private const string _CONNECTION = "Connection";
        private const string _CONNECTION_NODE = "/Session/Connection";
        private const string _CONNECTION_COM_PORT = "ComPort";
        private const string _CONNECTION_TYPE = "ConnectionType";
        private const string _CONNECTION_BAUD_RATE = "BaudRate";
		#endregion
		
		#region "Device" XMLNode and attributes
        /// <summary>
        /// Same pairing for the Devices element: written by name, read back through the absolute
        /// path /Session/Devices.
        /// </summary>
        private const string _DEVICE = "Devices";
        private const string _DEVICE_NODE = "/Session/Devices";
        private const string _DEVICE_FAMILY_ID = "FamilyID";
        private const string _DEVICE_SUPPORTED_OPERATION = "SuppOperation";
        private const string _DEVICE_FW_VERSION = "FwVersion";
        private const string _DEVICE_N2_ADDRESS = "N2Address";
        private const string _DEVICE_NAME = "Name";
        private const string _DEVICE_MEASUREMENT_SYSTEM = "MeasurementSystem";
        private const string _DEVICE_IS_ATTACHED = "IsAttached";
        private const string _DEVICE_SKIN_ID = "SkinID";
		private const string _DEVICE_APPLICATION_ID = "ApplicationID";
		private const string _DEVICE_IS_PASSTHROUGH_ENABLED = "IsPassThroughEnabled";
		private const string _DEVICE_IS_PASSTHROUGH_SCANNED = "IsPassThroughScanned";
		private const string _DEVICE_HEX_MODE_ENABLED = "IsHexModeEnabled";
		private const string _DEVICE_MASTER_DEVICE_N2_ADDRESS = "MasterDeviceN2Address";
		private const string _DEVICE_IS_ATTACHABLE = "IsAttachable";
		#endregion

		#region "Profile" XMLNode and attributes
        private const string _PROFILE = "Profile";
        /// <summary>
        /// Written as the text of a bool, such as True, and read back with Convert.ToBoolean, which
        /// accepts that text in any letter case but throws on an empty value.
        /// </summary>
        private const string _PROFILE_IS_PRN = "isPRN";
        private const string _PROFILE_VISUALIZATION = "ProfileVisualization";
		private const string _PROFILE_ID = "ProfileID";
        private const string _PROFILE_APPLICATION_GROUP = "ApplicationGroup";
        private const string _PROFILE_APPLICATION_NAME = "ApplicationName";
        private const string _PROFILE_DEVICE_GROUP = "DeviceGroup";
        private const string _PROFILE_DEVICE_NAME = "DeviceName";
        private const string _PROFILE_ENGINEERING_UNITS = "EngineeringUnits";
		#endregion

		#region "Region" XMLNode and attributes
        private const string _REGION = "Region";
        private const string _REGION_ID = "ID";
		#endregion

		#region "Point" XMLNode and attributes
        private const string _POINT = "Point";
        /// <summary>
        /// In a non-PRN profile, points are matched by this key when polling rates and watched
        /// points are applied after the profile is built.
        /// </summary>
        private const string _POINT_KEY = "Key";
        private const string _POINT_EXPORT_INDEX = "ExportIndex";
        private const string _POINT_PERMANENT = "Permanent";
        private const string _POINT_POSITION_INDEX = "PositionIndex";
        private const string _POINT_TYPE_ID = "TypeID";
        private const string _POINT_POLLING_RATE = "PollingRate";
        private const string _POINT_OBJECT_NUMBER = "ObjectNumber";
        private const string _POINT_DIRECTION = "Direction";
        private const string _POINT_SNAME = "SName";
        private const string _POINT_LNAME = "LName";
        private const string _POINT_UOM_LABEL = "UoMLabel";
        private const string _POINT_WATCHED = "Watched";
		private const string _POINT_WATCH_VISUALIZATION = "WatchVisualization";
		#endregion

		#region "CustomPoint" XMLNode and attributes
        private const string _CUSTOM_POINTS = "CustomPoints";
        private const string _CUSTOM_POINT = "CustomPoint";
		private const string _CUSTOM_POINT_RECORD_ID = "RecordId";
		#endregion

        /// <summary>
        /// Child element names for an enum type override, nested as TypeOverride/States/State;
        /// _savePointType writes this shape and _loadTypeOverride reads it by that relative path.
        /// </summary>
        private const string TYPE_OVERRIDE = "TypeOverride";
        private const string STATES = "States";
        private const string STATE = "State";
        private const string STATE_NAME = "Name";
        private const string STATE_VALUE = "Value";

		#endregion

		#region Events
        /// <summary>
        /// Raised once per load from loadDevices with every device built from the file, or with an
        /// empty collection when the Devices element has no children.
        /// </summary>
        public event EventHandler<SessMgrLoadDevicesEventArgs> LoadDevices;
        /// <summary>
        /// Raised when the worker reports the LoadSession procedure as cancelled, before the watch
        /// list is cleared.
        /// </summary>
        public event EventHandler<EventArgs> RemoveDevices;
        /// <summary>
        /// Raised after a successful LoadSession run, once polling of devices and of watched points
        /// has started.
        /// </summary>
        public event EventHandler<SessMgrLoadExecuteEventArgs> LoadExecuteEvent;
        /// <summary>
        /// Raised when the load cannot go on: no physical serial interface, a failed connection
        /// open, or a cancelled LoadSession run.
        /// </summary>
        public event EventHandler<EventArgs> LoadAbortEvent;
        /// <summary>
        /// Carries status text keys and a colour: green when the connection opened, red when it
        /// failed or no valid interface exists.
        /// </summary>
        public event EventHandler<SessMgrLoadEventArgs> SessMgrLoadEvent;
		#endregion

		#region Fields
		/// <summary>
		/// Supplies the device list, device factory and watch list that loading fills and saving
		/// reads.
		/// </summary>
		private N2Client _client = null;
		private N2ConnectionManager _connManager = null;
		private N2PollingManager _pollingManager = null;
		/// <summary>
		/// Interface opened by the last Load; loadDevices, loadPrnProfile and the result handler
		/// read it, so it only holds a usable value after LoadConnection succeeded.
		/// </summary>
		private IN2NetworkInterface _n2NetInt = null;
		private Worker _worker = null;
		/// <summary>
		/// One procedure instance is reused for every LoadSession request this manager enqueues.
		/// </summary>
		private IProcedure _loadSessionProcedure = null;
        #endregion

		#region Constructors
        /// <summary>
        /// Subscribes to the worker's results at construction, so completions of any request on
        /// that worker reach _worker_ResultEvent, which acts only on LoadSession.
        /// </summary>
        public SessionManager(N2Client client, N2ConnectionManager connManager, Worker worker, N2PollingManager pollingManager)
        {
            _client = client;
            _connManager = connManager;
            _pollingManager = pollingManager;

            _worker = worker;
            _loadSessionProcedure = new LoadSessionProcedure();
            _worker.ResultEvent += new Worker.ResultEventHandler(_worker_ResultEvent);
		}

		#endregion

		#region IDisposable Members

		public void Dispose()
		{
            // Removing a freshly created delegate works because delegates compare equal by target
            // and method, so this detaches the handler added in the constructor.
            _worker.ResultEvent -= new Worker.ResultEventHandler(_worker_ResultEvent);
		}

		#endregion

        #region ISessionManager Members

        /// <summary>
        /// Reads the whole stream into an XPathDocument before touching the worker, so malformed
        /// XML throws here and leaves running work and polling untouched. DTD processing is ignored
        /// and no resolver is set, so external entities are not fetched.
        /// </summary>
        public void Load(Stream str)
        {
            WorkerRequest workerRequest = null;

            XmlReaderSettings readerSettings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null };
            XPathDocument doc = new XPathDocument(XmlReader.Create(str, readerSettings));
            XPathNavigator navigator = doc.CreateNavigator();
            // Separate navigators keep the connection read and the device walk from sharing one
            // cursor position.
            XPathNavigator navigatorForDeviceProfile = doc.CreateNavigator();

            // Pending requests are dropped and the running one aborted first, so no earlier
            // procedure works on devices that are about to be replaced.
            _worker.ClearQueue();
            _worker.AbortCurrentRequest();

            #region Wait until the current thread is finished

            // Spins until the worker reports no pending requests, cancelling the busy request on
            // each pass; Load blocks the calling thread until then.
            while (_worker.HasRequestsPending)
            {
                if (_worker.IsBusy)
                {
                    _worker.Cancel();
                }
            }
            #endregion

            // Polling is stopped before the connection and devices are rebuilt;
            // _worker_ResultEvent starts it again only after LoadSession succeeds.
            this._pollingManager.StopDevicesPolling();
            this._pollingManager.StopWatchPolling();

            // Loading proceeds only if at least one installed serial interface is a physical SCI;
            // otherwise a red status and LoadAbortEvent are raised and nothing is opened.
            if (this._existValidNetworkInterface())
            {
                #region Fetch All The device information tree to the Tree Control
                // Lets the message loop process pending UI events before the blocking open.
                Application.DoEvents();
                _n2NetInt = this.LoadConnection(navigator);

                // LoadConnection has already raised the failure status and LoadAbortEvent, so
                // returning here leaves devices unloaded and nothing queued.
                if (_n2NetInt == null)
                {
                    return;
                }

                loadDevices(this._n2NetInt, navigatorForDeviceProfile);

                // The parameters take the client's device list as filled by loadDevices, so this
                // must follow that call.
                LoadSessionProcedureParams procParam = new LoadSessionProcedureParams(_client.Devices, _client._removeSessionWatches, 1000, 3);

                workerRequest = new WorkerRequest(_loadSessionProcedure, ProcedureType.LoadSession, procParam, 1);

                // The procedure runs on the worker; its outcome comes back through
                // _worker_ResultEvent, not as a return value of Load.
                _worker.Enqueue(workerRequest);
                #endregion
            }
            else
            {
                if (SessMgrLoadEvent != null) SessMgrLoadEvent(this, new SessMgrLoadEventArgs(
                        "KEY_SESSION_CONNECTION_OPEN",
                        "KEY_SESSION_INVALID_NETWORK_INTERFACE",
                        Color.Red));
                if (LoadAbortEvent != null) LoadAbortEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Aborts the running worker request and closes the N2 connection on the client's current
        /// interface.
        /// </summary>
        public void Abort()
        {
            _worker.AbortCurrentRequest();
        	_connManager.Close(this._client.CurrentN2NetworkInterface, ConnectionType.N2Connection);
        }

        /// <summary>
        /// Writes Connection then Devices into the writer's current element; Load looks them up
        /// under /Session, so the caller must wrap them in a Session root element.
        /// </summary>
        public void Save(XmlTextWriter writer)
        {
            this.SaveConnection(writer);
            this.SaveDevices(writer);     
        }
        #endregion

        /// <summary>
        /// Returns true at the first installed serial interface that reports IsPhysicalSCI, and
        /// false when none do or none are installed.
        /// </summary>
        private bool _existValidNetworkInterface()
        {
            bool exist = false;
            foreach (ISerialNetworkInterface serialNetworkInterface in NetworkInterfaceManager.GetInstalledSerialNetworkInterface())
            {
                if (serialNetworkInterface.IsPhysicalSCI)
                {
                    exist = true;
                    break;
                }
            }
            return exist;
        }

        /// <summary>
        /// Finds the interface by name ignoring surrounding spaces and letter case, so " com1 " in
        /// the file matches an interface named COM1. It throws NetworkException when no interface
        /// matches, and also when the connection manager ends up with a connection type other than
        /// the one asked for.
        /// </summary>
        private IN2NetworkInterface Open(string n2nwiName, ConnectionType connType, int baudRate)
        {
            IN2NetworkInterface n2NetInt = null;

            foreach (IN2NetworkInterface n2NetIntBuf in _connManager.Interfaces())
            {
                if (n2NetIntBuf.Name.Trim().ToUpper().Equals(n2nwiName.Trim().ToUpper()))
                {
                    n2NetInt = n2NetIntBuf;
                    break;
                }
            }

            if (n2NetInt == null)
            {
                throw new NetworkException("N2 network interface not found!");
            }
                        
            _connManager.Open(n2NetInt, connType, baudRate);
                        
            // The manager may report a different connection type after opening; that connection is
            // closed using the type actually reported before the error is thrown.
            if(_connManager.ConnectionType != connType)
            {
                _connManager.Close(n2NetInt, _connManager.ConnectionType);
                throw new NetworkException("Connection type is incorrect!");
            }
            
            return n2NetInt;
        }

        #region private loadConnection

        /// <summary>
        /// Reads the first element at /Session/Connection and opens it through Open. An empty or
        /// non-numeric BaudRate throws from Convert.ToInt32 before the try block, so that case does
        /// not become a failed status. Errors from Open are caught: a red status and LoadAbortEvent
        /// are raised and null is returned, which makes Load stop.
        /// </summary>
        private IN2NetworkInterface LoadConnection(XPathNavigator navigator)
        {
            string comPort = string.Empty;
            string strConnType = string.Empty;
            int baudRate = 0;
            bool haveError = false;

            ConnectionType connType = ConnectionType.N2Connection;
            IN2NetworkInterface n2NetInterface = null;
            SessMgrLoadEventArgs e = null;

            XPathNodeIterator nodes = navigator.Select(_CONNECTION_NODE);

            nodes.MoveNext();

            comPort = nodes.Current.GetAttribute(_CONNECTION_COM_PORT, "");
            strConnType = nodes.Current.GetAttribute(_CONNECTION_TYPE, "");
            baudRate = Convert.ToInt32(nodes.Current.GetAttribute(_CONNECTION_BAUD_RATE, ""));

            // Matches the ConnectionType text against enum names by casting each integer from 0
            // upward; the comparison is case-sensitive, and when nothing matches connType stays
            // N2Connection.
            for (int i = 0; i <= Enum.GetNames(typeof(ConnectionType)).Length; i++ )
            {
                if (((ConnectionType)i).ToString().Equals(strConnType))
                {
                    connType = (ConnectionType)i;
                    break;
                }
            }

            try
            {
                n2NetInterface = this.Open(comPort, connType, baudRate);
                e = new SessMgrLoadEventArgs("KEY_SESSION_CONNECTION_OPEN", "KEY_SESSION_OPERATION_DONE", Color.Green);
            }
            catch
            {
                haveError = true;
                e = new SessMgrLoadEventArgs("KEY_SESSION_CONNECTION_OPEN", "KEY_SESSION_OPERATION_FAILED", Color.Red);
            }

            // The status event fires on both success and failure; LoadAbortEvent fires only on
            // failure, after it.
            if (SessMgrLoadEvent != null) SessMgrLoadEvent(this, e);
            if (haveError && LoadAbortEvent != null) LoadAbortEvent(this, new EventArgs());
            
            return n2NetInterface;
        }

        #endregion

        /// <summary>
        /// Walks each child element of /Session/Devices, registers it on the network interface,
        /// builds the matching device object through the client's factory and, when the element has
        /// a profile child, loads that profile into it. The cursor in nodes.Current is moved down
        /// into each device and back up, so every helper must return it to the element it started
        /// on for MoveToNext to reach the next device. Devices are reported together through one
        /// LoadDevices event at the end.
        /// </summary>
        private void loadDevices(IN2NetworkInterface n2NetInt, XPathNavigator navigator)
        {
            #region Local Variables
            string strDevName = string.Empty;
            string strDevN2Addr = string.Empty;
            string strAppID = string.Empty;
            string strProfileID = string.Empty;
            string skinID = String.Empty;

            ushort famID = 0x0000;
            ushort fwVersion = 0x0000;
            ushort virtualAddr = 0x0000;
        	ushort suppOperation = 0;

            eProfileVisualization profVis;
            bool bIsFx = false;
            IN2NetworkDevice netDev = null;
        	IN2Profile n2Profile;
            ICommProN2Profile prnProfile;
            List<IN2Device> n2Devices = new List<IN2Device>();
            List<WatchedPoint> watchedPoints = null;
			Dictionary<string, double> pollingRates = null;
            N2DeviceFactory deviceFactory = _client.DeviceFactory;
			#endregion

            // The factory is given the value provider of the interface opened by Load, so devices
            // it builds read values over that connection.
            deviceFactory.SetValueProvider(this._n2NetInt.CommProN2ValueProvider);
            XPathNodeIterator nodes = navigator.Select(_DEVICE_NODE);
            nodes.MoveNext();

            // With no device children the event is still raised, with an empty list, so listeners
            // see a finished load.
            if (!nodes.Current.MoveToFirstChild())
            {
                if (this.LoadDevices != null) this.LoadDevices(this, new SessMgrLoadDevicesEventArgs(new ReadOnlyCollection<IN2Device>(n2Devices)));
                return;
            }

            do
            {
                strDevName = nodes.Current.GetAttribute(_DEVICE_NAME, "");
                strDevN2Addr = nodes.Current.GetAttribute(_DEVICE_N2_ADDRESS, "");

            	// Only the four FX element names carry FamilyID, FwVersion and SuppOperation;
            	// FamilyID and FwVersion are parsed as hexadecimal, so "1A2B" gives 0x1A2B, while
            	// SuppOperation is parsed as decimal.
            	if (
                    nodes.Current.Name.ToString().Equals(_TYPE_FX_DEVICE) || 
                    nodes.Current.Name.ToString().Equals(_TYPE_FX_MASTER_DEVICE) || 
                    nodes.Current.Name.ToString().Equals(_TYPE_FX_SLAVE_DEVICE) ||
                    nodes.Current.Name.ToString().Equals(_TYPE_FX_GATEWAY_DEVICE)
                    )
            	{
            		bIsFx = true;
            		famID = Convert.ToUInt16(nodes.Current.GetAttribute(_DEVICE_FAMILY_ID, ""), 16);
            		fwVersion = Convert.ToUInt16(nodes.Current.GetAttribute(_DEVICE_FW_VERSION, ""), 16);
            		suppOperation = Convert.ToUInt16(nodes.Current.GetAttribute(_DEVICE_SUPPORTED_OPERATION, ""));
            		strAppID = nodes.Current.GetAttribute(_DEVICE_APPLICATION_ID, "");
            		strProfileID = nodes.Current.GetAttribute(_PROFILE_ID, "");
            		skinID = nodes.Current.GetAttribute(_DEVICE_SKIN_ID, "");
            	}
            	else
            	{
            		bIsFx = false;
            		famID = 0x0000;
            		fwVersion = 0x0000;
            		virtualAddr = 0x0000;
            	}


            	// Only the exact text ByRegion selects region visualization; any other or missing
            	// value gives ByType.
            	profVis = (nodes.Current.GetAttribute(_PROFILE_VISUALIZATION, "").Equals(eProfileVisualization.ByRegion.ToString()) ? eProfileVisualization.ByRegion : eProfileVisualization.ByType);
            	// The N2 address is parsed as a decimal byte, so it must be 0 to 255; fwVersion
            	// and suppOperation are passed as two high-byte-first bytes from
            	// _UInt16ToByteArray.
            	netDev = n2NetInt.AddDeviceByData(Convert.ToByte(strDevN2Addr), strDevName, 3, famID, this._UInt16ToByteArray(fwVersion), virtualAddr, bIsFx, false, this._UInt16ToByteArray(suppOperation));

                IN2Device n2Device = null;

                if (netDev.IsFxDevice)
                {
                    // The family is looked up as "0x" plus four upper-case hex digits, e.g.
                    // 0x1A2B; a known family gets an FX device with its application, profile and
                    // skin IDs copied in, an unknown one is built as a third-party device.
                    if (Utils.FamilyIDExists("0x" + netDev.FamilyID.ToString("X4")))
                    {
                        n2Device = deviceFactory.BuildFxDeviceBase(netDev, netDev.SupportedOperation);
                        (n2Device as FxDevice)._applicationID = strAppID; 
                        (n2Device as FxDevice)._profileID = strProfileID; 
                        (n2Device as FxDevice)._skinID = skinID; 
                    }
                    else
                    {
                        n2Device = deviceFactory.Build3rdPartyDevice(netDev);
                    }
                }
                else
                {
                    n2Device = deviceFactory.Build3rdPartyDevice(netDev);
                }

                // The first child is taken as the profile element; its isPRN attribute must be
                // present, since Convert.ToBoolean throws on an empty string.
                if (nodes.Current.HasChildren)
                {
                    if (nodes.Current.MoveToFirstChild())
                    {
                        if (Convert.ToBoolean(nodes.Current.GetAttribute(_PROFILE_IS_PRN, "")))
                        {
                            prnProfile = this.loadPrnProfile(nodes, strDevN2Addr);
                            (n2Device as N2Device).LoadPRNProfile(prnProfile);
                        }
                        else
                        {
                            // Fresh collections per device gather watched points and polling rates
                            // while the intermediate profile is read; they are applied only after
                            // CreateCommProProfileFromN2Profile has built the device's own points.
                            watchedPoints = new List<WatchedPoint>();
							pollingRates = new Dictionary<string, double>();
                            n2Profile = this.loadProfile(nodes, bIsFx, strDevN2Addr, watchedPoints, pollingRates);
                            (n2Device as N2Device).CreateCommProProfileFromN2Profile(n2Profile);
							this._loadPointsUnderWatch(n2Device as N2Device, watchedPoints);
							this._updatePollingRates(n2Device as N2Device, pollingRates);
                        }

                        // Returns the cursor from the profile element to the device element so the
                        // outer MoveToNext steps to the next device.
                        nodes.Current.MoveToParent();
                    }
					(n2Device as N2Device)._isExplored = true;
                    // Together with the line above, a device with any child element is marked
                    // explored and given the visualization read earlier; childless devices keep
                    // their factory defaults.
                    n2Device.ProfileVisualization = profVis;
                }

                n2Devices.Add(n2Device);
            } while (nodes.Current.MoveToNext());

            if (this.LoadDevices != null) this.LoadDevices(this, new SessMgrLoadDevicesEventArgs(new ReadOnlyCollection<IN2Device>(n2Devices)));
        }

		/// <summary>
		/// Watched entries reference points of the intermediate profile, so the matching point in
		/// the device's own profile is found by region index and then by item key, given the saved
		/// visualization and added to the client's watch list. The search stops at the first region
		/// with the same index even when no point there has the key, and that entry is then not
		/// added.
		/// </summary>
		private void _loadPointsUnderWatch(N2Device n2Device,List<WatchedPoint> watchedPoints)
		{
			for (int x = 0; x < watchedPoints.Count; x++)
			{
				foreach (ICommProN2Region n2Region in n2Device.N2Profile.Regions)
				{
					if (watchedPoints[x].point.Region.Index == n2Region.Index)
					{
						foreach (ICommProN2Point n2Point in n2Region.N2Points)
						{
							if (watchedPoints[x].point.Item.Key.Equals(n2Point.Item.Key))
							{
								n2Point.WatchVisualization = watchedPoints[x].visualization;
								this._client.WatchList.Add(n2Point);
								break;
							}
						}
						break;
					}
				}
			}
		}

		/// <summary>
		/// Sets every point of the device's profile from the rates read in loadProfile, multiplied
		/// by 1000, so a file value of 2 becomes 2000. The dictionary indexer throws
		/// KeyNotFoundException for a point whose key was not read from the file.
		/// </summary>
		private void _updatePollingRates(N2Device n2Device, Dictionary<string, double> pollingRates)
		{
			foreach (ICommProN2Region n2Region in n2Device.N2Profile.Regions)
			{
				foreach (ICommProN2Point n2Point in n2Region.N2Points)
				{
					(n2Point as CommProN2Point).PollingRate = (pollingRates[n2Point.Item.Key] * 1000);
				}
			}
		}

        /// <summary>
        /// Builds an intermediate profile from the profile element at nodes.Current, whose Region
        /// children hold Point elements and whose other children are read as lists of custom
        /// points. Each point's polling rate is added to pollingRates under its item key, so keys
        /// must be unique within one profile or Dictionary.Add throws, and points with a non-empty
        /// Watched attribute go into watchedPoints. The cursor ends back on the profile element.
        /// </summary>
        private IN2Profile loadProfile(
			XPathNodeIterator nodes, 
			bool isFx,
			string n2Address, 
			List<WatchedPoint> watchedPoints, 
			Dictionary<string, double> pollingRates)
        {
            // Make a null implementation from factory.
            CommProN2FakeProfileFactory fakeProfileFactory = new CommProN2FakeProfileFactory();

            IN2Profile n2Profile = null;
            IN2Point n2Point = null;
			WatchedPoint watchedPoint;
			eWatchVisualization watchVisualization = eWatchVisualization.Standard;

			string strLName = string.Empty;
            string strSName = string.Empty;
            string strObjectType = string.Empty;
            string key = string.Empty;
            string stm = _cRegionBD;

            eDirection direction;
            ushort objectNumber;
            short exportIndex;

            bool permanent;

            IType itemType = null;
            ITypeBuilder typeBuilder = TypeBuilder.GetInstance();
            
            // FX devices get an FX profile, which the custom point branch below relies on.
            if (isFx)
                n2Profile = fakeProfileFactory.CreateN2FxProfile();
            else
                n2Profile = fakeProfileFactory.CreateN2Profile();

            IN2Region n2Region;
            INetworkItem netItem;
            
            nodes.Current.MoveToFirstChild();

            do
            {
                #region Set the N2Region object

            	// Maps the Region ID onto a region name, e.g. ID 4 gives BO. An ID outside 1 to 7,
            	// or a missing one, leaves stm as set for the previous element, or BD for the
            	// first.
            	switch (nodes.Current.GetAttribute(_REGION_ID, ""))
            	{
            		case "1":
            			stm = _cRegionAI;
            			break;

            		case "2":
            			stm = _cRegionBI;
            			break;

            		case "3":
            			stm = _cRegionAO;
            			break;

            		case "4":
            			stm = _cRegionBO;
            			break;

            		case "5":
            			stm = _cRegionADF;
            			break;

            		case "6":
            			stm = _cRegionADI;
            			break;

            		case "7":
            			stm = _cRegionBD;
            			break;
            	}
                #endregion

                // Only Region elements hold regular points; every other child element goes to the
                // custom point branch below.
                if (nodes.Current.Name.Equals(_REGION))
                {
                    n2Region = n2Profile.GetN2Region(stm);

                    if (nodes.Current.HasChildren)
                    {
                        nodes.Current.MoveToFirstChild();

                        do
                        {
                            #region Create the N2Points to add in the N2Region object
                            // Permanent, ExportIndex and ObjectNumber must hold valid text:
                            // Convert.ToBoolean, ToInt16 and ToUInt16 throw on empty or
                            // out-of-range values.
                            permanent = Convert.ToBoolean(nodes.Current.GetAttribute(_POINT_PERMANENT, ""));
                            strLName = nodes.Current.GetAttribute(_POINT_LNAME, "");
                            strObjectType = nodes.Current.GetAttribute(_POINT_TYPE_ID, "");
                            itemType = typeBuilder.Build(strObjectType);

							direction = (nodes.Current.GetAttribute(_POINT_DIRECTION, "").ToUpper().Equals("INPUT") ? eDirection.Input : eDirection.Output);
                            key = (nodes.Current.GetAttribute(_POINT_KEY, ""));
                            exportIndex = Convert.ToInt16(nodes.Current.GetAttribute(_POINT_EXPORT_INDEX, ""));
                            
                            netItem = fakeProfileFactory.CreateNetworkItem(permanent, strLName, itemType, direction, key, exportIndex);
                            // Any child of a point is taken as a type override; the enum type read
                            // from it replaces the type built from TypeID on the network item.
                            if (nodes.Current.HasChildren)
                            {
                                itemType = _loadTypeOverride(nodes.Current);
                                netItem.TypeOverride = itemType;
                            }

                            strSName = nodes.Current.GetAttribute(_POINT_SNAME, "");
                            objectNumber = Convert.ToUInt16(nodes.Current.GetAttribute(_POINT_OBJECT_NUMBER, ""));

                            pollingRates.Add(netItem.Key, Convert.ToDouble(nodes.Current.GetAttribute(_POINT_POLLING_RATE, "")));
                            n2Point = fakeProfileFactory.CreateN2Point(n2Region, strLName, strSName, objectNumber, netItem);
                            
							// watchVisualization is declared outside the loops, so a watched point
							// without a WatchVisualization attribute takes the last value parsed
							// in this profile, or Standard if none was.
							if (nodes.Current.GetAttribute(_POINT_WATCHED, "") != string.Empty)
							{
								// watchedPoint is a struct, so each Add stores a copy and reusing
								// the same local for the next point leaves earlier list entries
								// unchanged.
								watchedPoint.point = n2Point;
								if (nodes.Current.GetAttribute(_POINT_WATCH_VISUALIZATION, "") != string.Empty)
								{
									watchVisualization = (eWatchVisualization)Convert.ToInt32(nodes.Current.GetAttribute(_POINT_WATCH_VISUALIZATION, ""));
								}
								watchedPoint.visualization = watchVisualization;
								watchedPoints.Add(watchedPoint);
							}

                            n2Region.AddPoint(n2Point);
                            #endregion
                        } while (nodes.Current.MoveToNext());

                        // Back from the last point to its Region element, so the outer MoveToNext
                        // steps to the next region.
                        nodes.Current.MoveToParent();
                    }
                }
                #region Setting the custom points region
                else
                {
                    // Each child here becomes a custom point keyed by RecordId; polling rate,
                    // watch state and type override are not read for custom points.
                    nodes.Current.MoveToFirstChild();
                    do
                    {
                        strSName = nodes.Current.GetAttribute(_POINT_SNAME, "");
                        strLName = nodes.Current.GetAttribute(_POINT_LNAME, "");
						direction = (nodes.Current.GetAttribute(_POINT_DIRECTION, "").ToUpper().Equals("INPUT") ? eDirection.Input : eDirection.Output);
                        strObjectType = nodes.Current.GetAttribute(_POINT_TYPE_ID, "");
                        itemType = typeBuilder.Build(strObjectType);
                        permanent = Convert.ToBoolean(nodes.Current.GetAttribute(_POINT_PERMANENT, ""));
                        key = nodes.Current.GetAttribute(_POINT_KEY, "");
                        exportIndex = Convert.ToInt16(nodes.Current.GetAttribute(_POINT_EXPORT_INDEX, ""));

                        netItem = fakeProfileFactory.CreateNetworkItem(permanent, strLName, itemType, direction, key, exportIndex);
                        ICustomPoint customPoint;

                        string recordId = nodes.Current.GetAttribute(_CUSTOM_POINT_RECORD_ID, "");

                        // The custom point is added through the IN2FXProfile view of the profile.
                        customPoint = fakeProfileFactory.CreateCustomPoint(recordId, netItem);
                            (n2Profile as IN2FXProfile).CustomPoints.Add(customPoint);
                    } while (nodes.Current.MoveToNext());
                    nodes.Current.MoveToParent();
                } 
                #endregion
            } while(nodes.Current.MoveToNext()); 

            // Returns the cursor from the last region to the profile element, as loadDevices
            // expects.
            nodes.Current.MoveToParent();
            return n2Profile;
        }

        /// <summary>
        /// Reads every State sibling starting at TypeOverride/States/State below the point and
        /// builds an enum type from their names and integer values. At least one State must exist,
        /// since SelectSingleNode returns null when the path matches nothing, and each Value must
        /// parse as an int.
        /// </summary>
        private IType _loadTypeOverride(XPathNavigator navigator)
        {
            XPathNavigator stateNavigator = navigator.SelectSingleNode("TypeOverride/States/State");
            List<INameValueCouple<int, string>> list = new List<INameValueCouple<int, string>>();

            do
            {
                string name = stateNavigator.GetAttribute("Name", ""); 
                string value = stateNavigator.GetAttribute(STATE_VALUE, "");
                list.Add(new NameValueCouple<int, string>(name, int.Parse(value)));
            } while (stateNavigator.MoveToNext());

            return TypeBuilder.GetInstance().BuildEnumType(list);
        }

        /// <summary>
        /// Builds a PRN profile from the profile element at nodes.Current: header fields come from
        /// its attributes and points from its Region children. All seven regions are created up
        /// front with indexes 1 to 7, and a Region ID selects one by position, so ID 3 goes to
        /// prnRegions[2]; an ID outside 1 to 7 throws. Unlike loadProfile, watched points go
        /// straight into the client's watch list, and the cursor ends back on the profile element.
        /// </summary>
        private ICommProN2Profile loadPrnProfile(XPathNodeIterator nodes, string devAdress)
        {
            IPRNHeader prnHeader;
            PRNProfile prnProfile;
			eWatchVisualization watchVisualization = eWatchVisualization.Standard;
            List<ICommProN2Region> prnRegions    = new List<ICommProN2Region>(7);

            int regID = 0;

            PRNPoint prnPoint;

            eDirection direction;
            double pollingRate;
            string objectNumber   = string.Empty;
            string shortName      = string.Empty;
            string longName       = string.Empty;
            string engUnits       = string.Empty;

            string applicationGroup = nodes.Current.GetAttribute(_PROFILE_APPLICATION_GROUP, "");
            string applicationName = nodes.Current.GetAttribute(_PROFILE_APPLICATION_NAME, "");
            string deviceGroup     = nodes.Current.GetAttribute(_PROFILE_DEVICE_GROUP, "");
            string deviceName      = nodes.Current.GetAttribute(_PROFILE_DEVICE_NAME, "");
            string engineeringUnit = nodes.Current.GetAttribute(_PROFILE_ENGINEERING_UNITS, "");

            prnHeader = new PRNHeader(engineeringUnit, deviceGroup, deviceName, applicationGroup, applicationName);

            for (int i = 1; i <= 7; i++)
                prnRegions.Add(new PRNRegion(i, new List<ICommProN2Point>()));

            nodes.Current.MoveToFirstChild();

            do
            {
                regID = Convert.ToInt32(nodes.Current.GetAttribute(_REGION_ID, ""));

                if (nodes.Current.HasChildren)
                {

                    nodes.Current.MoveToFirstChild();

                    do
                    {
						direction = (nodes.Current.GetAttribute(_POINT_DIRECTION, "").ToUpper().Equals("INPUT") ? eDirection.Input : eDirection.Output);
                        objectNumber = (nodes.Current.GetAttribute(_POINT_OBJECT_NUMBER, ""));
                        pollingRate = Convert.ToDouble(nodes.Current.GetAttribute(_POINT_POLLING_RATE, ""));
                        shortName = nodes.Current.GetAttribute(_POINT_SNAME, "");
                        longName = nodes.Current.GetAttribute(_POINT_LNAME, "");
                        engUnits = nodes.Current.GetAttribute(_POINT_UOM_LABEL, "");


                        // PRN points read values through the interface opened by Load and take
                        // their region name from the pre-created region.
                        prnPoint = new PRNPoint(devAdress, this._n2NetInt.CommProN2ValueProvider, engUnits, prnRegions[regID - 1].Name, direction, objectNumber, shortName, longName);
                        prnPoint.SetRegionIndex(regID);
                        // The file rate is scaled by 1000 here as in _updatePollingRates, e.g. 0.5
                        // becomes 500.
                        prnPoint.PollingRate = pollingRate * 1000;

						// As in loadProfile, watchVisualization carries over to later watched
						// points that lack the attribute.
						if (nodes.Current.GetAttribute(_POINT_WATCHED, "") != string.Empty)
						{
							if (nodes.Current.GetAttribute(_POINT_WATCH_VISUALIZATION, "") != string.Empty)
							{
								watchVisualization = (eWatchVisualization)Convert.ToInt32(nodes.Current.GetAttribute(_POINT_WATCH_VISUALIZATION, ""));
							}
							prnPoint.WatchVisualization = watchVisualization;
							_client.WatchList.Add(prnPoint as ICommProN2Point);
						}
						
                        prnRegions[regID-1].N2Points.Add(prnPoint);
                    } while (nodes.Current.MoveToNext());

                    nodes.Current.MoveToParent();
                }
            } while(nodes.Current.MoveToNext());

            nodes.Current.MoveToParent();

            prnProfile = new PRNProfile(deviceName, prnHeader, prnRegions);

            return prnProfile;
        }

        #region private SaveConnection
        /// <summary>
        /// Writes the three attributes LoadConnection reads, taken from the connection manager's
        /// current interface and connection type, so a connection must be open when saving.
        /// </summary>
        private void SaveConnection(XmlTextWriter x)
        {
            x.WriteStartElement(_CONNECTION);

            x.WriteAttributeString(_CONNECTION_COM_PORT, _connManager.CurrentN2NetworkInterface.Name);
            x.WriteAttributeString(_CONNECTION_TYPE, this._connManager.ConnectionType.ToString());
            x.WriteAttributeString(_CONNECTION_BAUD_RATE, this._connManager.CurrentN2NetworkInterface.RuntimeBaudRate.ToString());

            x.WriteEndElement();
        }
        #endregion

        #region private SaveDevices

        /// <summary>
        /// Writes one element per client device, named by its kind, with identity attributes, FX
        /// and pass-through attributes where they apply, and a Profile child when the device is
        /// explored or has a profile.
        /// </summary>
        private void SaveDevices(XmlTextWriter x)
        {
            string strDeviceType = string.Empty;
            
            x.WriteStartElement(_DEVICE);

            foreach (IN2Device devBuf in _client.Devices)
            {
                if (devBuf.NetworkDevice.IsFxDevice)
                {
                    // The checks run in order, so a device that is both a master and a gateway is
                    // written as FxMasterDevice; an FX device matching none is written as
                    // FxDevice.
                    if (devBuf is IFxMasterDevice)
                    {
						strDeviceType = SessionManager._TYPE_FX_MASTER_DEVICE;
                    }
                    else if (devBuf is IFxGatewayDevice)
                    {
						strDeviceType = SessionManager._TYPE_FX_GATEWAY_DEVICE;
                    }
                    else if (devBuf is IFxSlaveDevice)
                    {
                        strDeviceType = SessionManager._TYPE_FX_SLAVE_DEVICE;
                    }
                    else
                    {
                        strDeviceType = SessionManager._TYPE_FX_DEVICE;
                    }
            	}
                else
            	{
                    // I3rdPartyDevice is tested first, so the gateway name is used only for a
                    // gateway that does not also implement I3rdPartyDevice; all other non-FX
                    // devices are written as ThirdPartyDevice.
                    if (devBuf is I3rdPartyDevice)
                    {
                        strDeviceType = SessionManager._TYPE_3RD_PARTY_DEVICE;
                    }
                    else if (devBuf is I3rdPartyGatewayDevice)
                    {
                        strDeviceType = SessionManager._TYPE_3RD_PARTY_GATEWAY_DEVICE;
                    }
                    else
                    {
                        strDeviceType = SessionManager._TYPE_3RD_PARTY_DEVICE;
                    }
				}

				x.WriteStartElement(strDeviceType);
				x.WriteAttributeString(_DEVICE_NAME, devBuf.Name);
				x.WriteAttributeString(_DEVICE_MEASUREMENT_SYSTEM, devBuf.MeasurementSystem);
				x.WriteAttributeString(_DEVICE_N2_ADDRESS, devBuf.N2Address);
				x.WriteAttributeString(_DEVICE_IS_ATTACHED, devBuf.IsAttached.ToString());
               x.WriteAttributeString(_PROFILE_VISUALIZATION, devBuf.ProfileVisualization.ToString());

               if (devBuf.NetworkDevice.IsFxDevice)
				{
                    // A device whose network device is FX must implement IFxDevice, otherwise this
                    // cast throws.
                    IFxDevice fxDevBuf = (IFxDevice)devBuf;
					x.WriteAttributeString(_DEVICE_SUPPORTED_OPERATION, devBuf.NetworkDevice.SupportedOperation.ToString());
					x.WriteAttributeString(_DEVICE_SKIN_ID, fxDevBuf.SkinID);
                    x.WriteAttributeString(_DEVICE_FAMILY_ID, fxDevBuf.FamilyID);
					x.WriteAttributeString(_DEVICE_FW_VERSION, fxDevBuf.FwVersion);
					x.WriteAttributeString(_DEVICE_APPLICATION_ID, fxDevBuf.ApplicationID);
					x.WriteAttributeString(_PROFILE_ID, fxDevBuf.ProfileID);

                    if(devBuf is IFxMasterDevice)
                    {
                        IFxMasterDevice fxMaster = (IFxMasterDevice)fxDevBuf;
						x.WriteAttributeString(_DEVICE_IS_PASSTHROUGH_ENABLED, fxMaster.IsPassThroughEnabled.ToString());
						x.WriteAttributeString(_DEVICE_IS_PASSTHROUGH_SCANNED, fxMaster.IsPassthruScanned.ToString());
						x.WriteAttributeString(_DEVICE_HEX_MODE_ENABLED, fxMaster.HexModeEnabled.ToString());
                    }
				}

                if(devBuf is IPassThroughDevice)
                {
                    IPassThroughDevice ptDev = (IPassThroughDevice)devBuf;
					x.WriteAttributeString(_DEVICE_MASTER_DEVICE_N2_ADDRESS, ptDev.MasterDeviceN2Address);
					x.WriteAttributeString(_DEVICE_IS_ATTACHABLE, ptDev.IsAttachable.ToString());
                }

                // SaveProfile reads N2Profile directly, so an explored device must have a profile
                // when this runs.
                if (devBuf.IsExplored || devBuf.N2Profile != null)
                    SaveProfile(x, devBuf);

                x.WriteEndElement();     
            }

            x.WriteEndElement();
        }

        /// <summary>
        /// Writes the Profile element in the shape loadDevices expects: isPRN selects
        /// loadPrnProfile or loadProfile, Region IDs are the integer region indexes, and point
        /// attributes use the names those methods read.
        /// </summary>
        private void SaveProfile(XmlTextWriter x, IN2Device devBuf)
        {
            bool isWatched = false;

            x.WriteStartElement(_PROFILE);
            
            x.WriteAttributeString(_PROFILE_VISUALIZATION, devBuf.ProfileVisualization.ToString());
            // bool.ToString gives True or False, which Convert.ToBoolean reads back.
            x.WriteAttributeString(_PROFILE_IS_PRN, (devBuf.N2Profile is PRNProfile).ToString());

            if (devBuf.N2Profile is PRNProfile)
            {
                x.WriteAttributeString(_PROFILE_APPLICATION_GROUP, ((PRNProfile)devBuf.N2Profile).Header.ApplicationGroup);
                x.WriteAttributeString(_PROFILE_APPLICATION_NAME, ((PRNProfile)devBuf.N2Profile).Header.ApplicationName);
                x.WriteAttributeString(_PROFILE_DEVICE_GROUP, ((PRNProfile)devBuf.N2Profile).Header.DeviceGroup);
                x.WriteAttributeString(_PROFILE_DEVICE_NAME, ((PRNProfile)devBuf.N2Profile).Header.DeviceName);
                x.WriteAttributeString(_PROFILE_ENGINEERING_UNITS, ((PRNProfile)devBuf.N2Profile).Header.EngineeringUnits);
            }
            
            foreach (ICommProN2Region n2Region in devBuf.N2Profile.Regions)
            {
                x.WriteStartElement(_REGION);

                x.WriteAttributeString(_REGION_ID, ((int)n2Region.Index).ToString());

                foreach (ICommProN2Point n2Point in n2Region.N2Points)
                {
                    x.WriteStartElement(_POINT);

					x.WriteAttributeString(_POINT_POLLING_RATE, n2Point.PollingRate.ToString());
					x.WriteAttributeString(_POINT_OBJECT_NUMBER, n2Point.ObjectNumber.ToString());
					x.WriteAttributeString(_POINT_DIRECTION, n2Point.Direction.ToString());
					x.WriteAttributeString(_POINT_SNAME, n2Point.ShortName);
					x.WriteAttributeString(_POINT_LNAME, n2Point.LongName);
					x.WriteAttributeString(_POINT_UOM_LABEL, n2Point.UoMLabel);
					
					// Watched and WatchVisualization are written only for points in the client's
					// watch list; the loaders treat any non-empty Watched value as watched and
					// read the visualization as an integer.
					isWatched = _client.WatchList.Contains(n2Point);

					if (isWatched)
					{
						x.WriteAttributeString(_POINT_WATCHED, isWatched.ToString());
						x.WriteAttributeString(_POINT_WATCH_VISUALIZATION, ((int)(n2Point.WatchVisualization)).ToString());
					}

                    // Key, index, permanence and type are written only for non-PRN points, since
                    // loadPrnProfile rebuilds PRN points without them.
                    if (!(n2Point is PRNPoint))
                    {

                        x.WriteAttributeString(_POINT_KEY, n2Point.Item.Key);
                        x.WriteAttributeString(_POINT_EXPORT_INDEX, n2Point.Item.ExportIndex.ToString());
                        x.WriteAttributeString(_POINT_PERMANENT, n2Point.Item.IsPermanent.ToString());
                        // PositionIndex takes the export index value.
                        x.WriteAttributeString(_POINT_POSITION_INDEX, n2Point.Item.ExportIndex.ToString());
                        this._savePointType(x, n2Point);
                    }
                    x.WriteEndElement();
                }

                x.WriteEndElement();
            }
            
            // Custom points are written only for FX CommPro profiles that have at least one.
            if (devBuf.N2Profile is IFXCommProN2Profile && ((IFXCommProN2Profile)devBuf.N2Profile).CustomPoints.Count > 0)
            {
                x.WriteStartElement(_CUSTOM_POINTS);

                foreach (ICommProCustomPoint commPro2CustomPoint in ((IFXCommProN2Profile)devBuf.N2Profile).CustomPoints)
                {
                    x.WriteStartElement(_CUSTOM_POINT);

                    x.WriteAttributeString(_POINT_KEY, commPro2CustomPoint.Item.Key);
                    x.WriteAttributeString(_POINT_EXPORT_INDEX, commPro2CustomPoint.Item.ExportIndex.ToString());
                    x.WriteAttributeString(_POINT_PERMANENT, commPro2CustomPoint.Item.IsPermanent.ToString());
                    x.WriteAttributeString(_POINT_POSITION_INDEX, commPro2CustomPoint.Item.ExportIndex.ToString());
                    x.WriteAttributeString(_POINT_TYPE_ID, commPro2CustomPoint.Type.ID);
                    x.WriteAttributeString(_POINT_POLLING_RATE, commPro2CustomPoint.PollingRate.ToString());
                    x.WriteAttributeString(_POINT_OBJECT_NUMBER, commPro2CustomPoint.ObjectNumber.ToString());
                    x.WriteAttributeString(_POINT_DIRECTION, commPro2CustomPoint.Direction.ToString());
                    x.WriteAttributeString(_POINT_SNAME, commPro2CustomPoint.ShortName);
                    x.WriteAttributeString(_POINT_LNAME, commPro2CustomPoint.LongName);
                    x.WriteAttributeString(_CUSTOM_POINT_RECORD_ID, commPro2CustomPoint.RecordID);
                    x.WriteEndElement();
                }

                x.WriteEndElement();
            }

            x.WriteEndElement();                      
        }

        /// <summary>
        /// Writes the point's type ID and, when its item has a type override, nests
        /// TypeOverride/States/State elements, one per state of the point's type with its name and
        /// integer value, which _loadTypeOverride reads back.
        /// </summary>
        private void _savePointType(XmlTextWriter x, ICommProN2Point point)
        {
            x.WriteAttributeString(_POINT_TYPE_ID, point.Item.Type.ID);
            if (point.Item.TypeOverride != null)
            {
                x.WriteStartElement(TYPE_OVERRIDE);
                x.WriteStartElement(STATES);
                foreach (IState state in (point.Type as IEnumType).States)
                {
                    x.WriteStartElement(STATE);
                    x.WriteAttributeString(STATE_NAME, state.Name);
                    x.WriteAttributeString(STATE_VALUE, state.Value.ToString());
                    x.WriteEndElement();
                }
                x.WriteEndElement();
                x.WriteEndElement();
            }
        }
        #endregion

        /// <summary>
        /// Handles every result the shared worker reports. A successful LoadSession hands the
        /// client's devices and watch list to the polling manager, starts both polls and raises
        /// LoadExecuteEvent with the opened interface. An unsuccessful completion does nothing. A
        /// cancelled LoadSession closes the interface if connected, raises RemoveDevices, empties
        /// the watch list and raises LoadAbortEvent; other procedure types are ignored in every
        /// branch.
        /// </summary>
        private void _worker_ResultEvent(object sender, WorkerEventArgs wea)
        {
            if (wea.Status == ProcedureStatus.Completed  && wea.Result == ProcedureResult.Success)
            {
                if (wea.ProcedureType == ProcedureType.LoadSession)
                {
                    Application.DoEvents();
                    // The polling manager receives new lists built from the client's collections,
                    // not the collections themselves.
                    List<IN2Device> polledDevices = new List<IN2Device>(this._client.Devices);
                    this._pollingManager.SetPolledDevicesList(ref polledDevices);
                    this._pollingManager.StartDevicesPolling();

					List<ICommProN2Point> watchPoints = new List<ICommProN2Point>(this._client.WatchList);

					this._pollingManager.SetWatchList(ref watchPoints);
					this._pollingManager.StartWatchPolling();
                    if (this.LoadExecuteEvent != null) this.LoadExecuteEvent(this, new SessMgrLoadExecuteEventArgs(this._n2NetInt, this._client.Devices));
                }
            }
            else if (wea.Status == ProcedureStatus.Completed && (wea.Result == ProcedureResult.Unsuccess))
            {
                return;
            }
            else if (wea.Status == ProcedureStatus.Cancelled)
            {
                if (wea.ProcedureType == ProcedureType.LoadSession)
                {
                    if (this._n2NetInt.IsConnected)
                    {
                        this._n2NetInt.Close();
                    }

                    if (RemoveDevices != null) RemoveDevices(this, new EventArgs());
                    _client.WatchList.Clear();
                    if (LoadAbortEvent != null) LoadAbortEvent(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Returns the value as two bytes, high byte first: 0x1234 is split into {0x34, 0x12} and
        /// reversed to {0x12, 0x34}.
        /// </summary>
        private byte[] _UInt16ToByteArray(UInt16 val)
        {
            byte[] buf = new byte[2];

            buf[0] = (byte)(val & 0xFF);
            buf[1] = (byte)((val >> 8) & 0xFF);

            Array.Reverse(buf);

            return buf;
        }

		/// <summary>
		/// Pairs a point of the intermediate profile with the visualization read for it, for
		/// _loadPointsUnderWatch to apply once the device profile is built.
		/// </summary>
		private struct WatchedPoint
		{
			internal IN2Point point;
			internal eWatchVisualization visualization;
		}
    }
}
