using System;
using System.Collections.Generic;

using JALBERIO.Common.Network.N2;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Abstact class that representes a N2 device as a type of supported operation
    /// </summary>
    abstract class N2Device : IN2Device, ICommProN2Item, IDisposable
    {
        #region Constants
        /// <summary>
        /// Timeout (in miliseconds) for normal operations
        /// </summary>
        private const int OPERATION_TIMEOUT = 300;

        /// <summary>
        /// Number of retries allowed for an operation
        /// </summary>
        private const int OPERATION_NUMBER_OF_RETRIES = 3;

        /// <summary>
        /// Control name in case of nameless devices
        /// </summary>
        private const string N2DEVICENAME = "Controller #";
        #endregion

        #region Events Declaration
        public event NetworkStatusHandler NetworkStatusChangedEvent;
        public event OperationStatusHandler OperationStatusChangedEvent;
        public event SkinEventHandler SkinEvent;
        #endregion Events Declaration

        #region Variables
        //Common variables
        protected string _name;

        //NXG4 SkinID
        internal String _skinID;

        //FAN976096 - Make profile organization lookup configurable
        protected eProfileVisualization _profileVisualization;

        protected List<IProcedure> _proceduresList;
        protected IProcedure _currentProcedure;

        protected NetworkStatus _networkStatus;

        protected IN2NetworkDevice _networkDevice;
        protected List<eKeyDeviceOperation> _supportedOperations;

        protected Boolean _disposed;

        //Timeout and number of retries
        protected Int32 _timeout;
        protected Int32 _numRetries;

        // Profile variables
        internal Boolean _isExplored;
        protected ICommProN2Profile _deviceProfile;
        protected ICommProN2ValueProvider _valueProvider = null;

        // Getting MeasurementSystem from device
        protected JALBERIO.Common.UoM.eMeasureSystem _measureSystem;

        // Skin variables
        protected JALBERIO.Common.Items.Providers.IDataProvider _skinDataProvider;

        // Attached to plant
        protected Boolean _IsAttached;
        #endregion Variables

        #region Constructors
        //Create N2Device by passing a PRN Profile and supported operations 
        public N2Device(IN2NetworkDevice netDev, List<IProcedure> proceduresList,
                        List<eKeyDeviceOperation> supportedOperations)
        {
            _networkDevice = netDev;
            // No value provider is set in this constructor, so APD profiles cannot be built for
            // this device.
            _proceduresList = proceduresList;
            _supportedOperations = supportedOperations;

            //Set up timeout and retries
            _timeout = OPERATION_TIMEOUT;
            _numRetries = OPERATION_NUMBER_OF_RETRIES;

            //Set IsExplored to false for first time only
            _isExplored = false;

            //Set IsAttached to false
            _IsAttached = false;

            // Devices start Online. Only a DeviceOfflineEvent moves them to Offline.
            _networkStatus = NetworkStatus.Online;

            // The name is copied once. Later changes to the network device's name are not
            // followed.
            _name = _networkDevice.Name;

            // The network device receives the timeout and retry count once, at construction.
            _networkDevice.SetNetworkParameters(_timeout, _numRetries);
        }

        //Create N2Device by passing a PRN Profile and supported operations with new Timeouts and new number of retries
        public N2Device(IN2NetworkDevice netDev, List<IProcedure> proceduresList,
                        List<eKeyDeviceOperation> supportedOperations, Int32 Timeout, Int32 NumberOfRetries)
        {
            _networkDevice = netDev;
            // No value provider is set in this constructor, so APD profiles cannot be built for
            // this device.
            _proceduresList = proceduresList;
            _supportedOperations = supportedOperations;

            //Set up timeout and retries
            _timeout = Timeout;
            // The values are used as given, with no range check.
            _numRetries = NumberOfRetries;

            //Set IsExplored to false for first time only
            _isExplored = false;

            _networkStatus = NetworkStatus.Online;

            _name = _networkDevice.Name;
            //Set IsAttached to false
            _IsAttached = false;

            _networkDevice.SetNetworkParameters(_timeout, _numRetries);
        }

        //Create N2Device by passing valueProvider, PRN Profile and supported operations
        public N2Device(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList,
                        List<eKeyDeviceOperation> supportedOperations)
        {
            _networkDevice = netDev;
            _proceduresList = proceduresList;
            _supportedOperations = supportedOperations;

            //Set up timeout and retries
            _timeout = OPERATION_TIMEOUT;
            _numRetries = OPERATION_NUMBER_OF_RETRIES;

            //Set IsExplored to false for first time only
            _isExplored = false;

            _networkStatus = NetworkStatus.Online;
            
            _valueProvider = valueProvider;

            _name = _networkDevice.Name;

            //Set IsAttached to false
            _IsAttached = false;

            _networkDevice.SetNetworkParameters(_timeout, _numRetries);
        }

        //Create N2Device by passing valueProvider, PRN Profile and supported operations with new Timeouts and new number of retries
        public N2Device(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList,
                        List<eKeyDeviceOperation> supportedOperations, Int32 Timeout, Int32 NumberOfRetries)
        {
            _networkDevice = netDev;
            _proceduresList = proceduresList;
            _supportedOperations = supportedOperations;

            //Set up timeout and retries
            _timeout = Timeout;
            _numRetries = NumberOfRetries;

            //Set IsExplored to false for first time only
            _isExplored = false;

            _networkStatus = NetworkStatus.Online;

            _valueProvider = valueProvider;

            _name = _networkDevice.Name;

            //Set IsAttached to false
            _IsAttached = false;

            _networkDevice.SetNetworkParameters(_timeout, _numRetries);
        }
        #endregion Constructors

        public void ReSetFwVersion()
        {
            _networkDevice.ReSetFwVersion();
            return;
        }

        #region Properties
        
        #region IN2X2Device Properties
        //In order to easy device indexation
        public String Name
        {
            get { return _name; }
            set
            {
                // The profile name follows only while a profile is explored. A profile loaded
                // later takes this name when it is built.
                _name = value;
                //If profile is explored, update FXCommProN2Profile
                if (_deviceProfile != null && IsExplored)
                {
                    _deviceProfile.DeviceName = _name;
                }
            }
        }

        /// <summary>
        /// FAN976096 - Make profile organization lookup configurable
        /// </summary>
        public eProfileVisualization ProfileVisualization
        {
            get { return _profileVisualization; }
            set 
            { 
                _profileVisualization = value; 
            }
        }

        //Returns measurement system associated to device's for skins/points conversions
        public String MeasurementSystem
        {
            // This is the enum member's name, as set by the last polling reply.
            get { return _measureSystem.ToString(); }
        }

        #endregion IN2X2Device Properties

        #region IN2Device Properties
        public bool ExploreProfile( String FilePath )
        {
            // Only the last three characters are used, lowercased, so "A.APD" matches and a name
            // ending in "apd" without a dot also matches. FilePath must be at least 3 characters
            // long, or Substring throws ArgumentOutOfRangeException.
            String extension = FilePath.Substring( FilePath.Length - 3, 3 ).ToLower();
            // This is reset on every call, even when the call then returns false.
            _profileVisualization = eProfileVisualization.ByRegion;

            // Checked before IFxDevice, so a type that also matches IFxDevice still loads nothing.
            if( this is IFxSlaveDevice )
            {
                return false;
            }
            else if( this is IFxDevice )
            {
                if( extension == "apd" )
                {
                    //Check if the application ID vs. profile ID
                    //N4 Gateway Profile will slightly differ from this check.
                    _CheckApplicationID4Profile( FilePath );

                    // The ID check above throws on a mismatch before this line runs. An exception
                    // therefore leaves _isExplored and the old profile as they were.
                    _isExplored = _CreateAPDProfile( FilePath );

                    // New points start out matching the current attach state. Later changes go
                    // through the IsAttached setter.
                    if( _isExplored )
                    {
                        if( _IsAttached )
                        {
                            ( _deviceProfile as GenericN2Profile ).AttachPoints();
                        }
                        else
                        {
                            ( _deviceProfile as GenericN2Profile ).DetachPoints();
                        }
                    }

                    return _isExplored;
                }
                else if( extension == "prn" )
                {
                    //Yes, I know this looks redundant and frankly, it is, but sooner
                    //than later we will have to separate the communications for the 3rd
                    //party profiles from those done by the regular (native) profiles, at
                    //which point having all this isolated in its own method will definitely
                    //not hurt.
                    _isExplored = _CreatePRNProfile( FilePath );

                    if( _isExplored )
                    {
                        if( _IsAttached )
                        {
                            ( _deviceProfile as GenericN2Profile ).AttachPoints();
                        }
                        else
                        {
                            ( _deviceProfile as GenericN2Profile ).DetachPoints();
                        }
                    }

                    return _isExplored;
                }
                else
                {
                    return false;
                }
            }
            else //Fx2Gateway device - FAN 5455217
            {
                if( extension == "prn" )
                {
                    _isExplored = _CreatePRNProfile( FilePath );
                    if( _isExplored )
                    {
                        if( _IsAttached )
                        {
                            ( _deviceProfile as GenericN2Profile ).AttachPoints();
                        }
                        else
                        {
                            ( _deviceProfile as GenericN2Profile ).DetachPoints();
                        }
                    }
                    return _isExplored;
                }
                else
                {
                    return false;
                }
            }
        }

        public Boolean IsExplored
        {
            get { return _isExplored; }
        }

        public ICommProN2Profile N2Profile
        {
            get { return _deviceProfile; }
        }

        //Timeout Property to track timeout for N2 operations
        public Int32 Timeout
        {
            get { return _timeout; }
        }

        //Number of Retries Property to track number of retries for N2 operations
        public Int32 NumberOfRetries
        {
            get { return _numRetries; }
        }

        //N2 Address Property implementation to allow comparison of HardwareAddress
        public String N2Address
        {
            //For N4/Fx devices, the logical address is the physical address, 
            //since one the dip switches are read, the logicall address becomes the new physical address
            get { return _networkDevice.LogicalAddress; }
        }

        #region Procedures
        public List<eKeyDeviceOperation> SupportedOperations
        {
            get { return _supportedOperations; }
        }
        #endregion Procedures

        //Family ID property implementation
        public String FamilyID
        {
            // The ID is padded to four hex digits, so 0x12 becomes "0x0012".
            get { return "0x" + _networkDevice.FamilyID.ToString("X4"); }
        }

        //Complete Fw Version property implementation
        public String CompleteFwVersion
        {
            get
            {
                string fw_ver = string.Empty;
                Byte[] stream = _networkDevice.FwVersionStream;

                // Each byte is shown as two hex digits, so {0x01, 0x0A} becomes "V.01.0A". Any
                // length other than 2, 3 or 4 gives an empty string.
                if (stream.Length == 2)
                    fw_ver = "V." + stream[0].ToString("X2") + "." + stream[1].ToString("X2");
                else if (stream.Length == 3)
                    fw_ver = "V." + stream[0].ToString("X2") + "." + stream[1].ToString("X2") + "." + stream[2].ToString("X2");
                else if (stream.Length == 4)
                    fw_ver = "V." + stream[0].ToString("X2") + "." + stream[1].ToString("X2") + "." + stream[2].ToString("X2") + stream[3].ToString("X2");

                return fw_ver;
            }
        }

        //FwVersion property implementation
        public String FwVersion
        {
            // The version is padded to four hex digits, so 0x105 becomes "0x0105".
            get { return "0x" + _networkDevice.FwVersion.ToString("X4"); }
        }

        public NetworkStatus NetworkStatus
        {
            get { return _networkStatus; }
            set { _networkStatus = value; }
        }
        #endregion IN2Device Properties

        #region IN2N4Device Properties
        public JALBERIO.Common.Items.Providers.IDataProvider GetSkinDataProvider( JALBERIO.Common.UoM.eMeasureSystem UoM)
        {
            // Each call builds a new provider and replaces the previous one. It returns null until
            // a profile is explored.
            if (_isExplored)
            {
                _skinDataProvider = new SkinDataProvider(_deviceProfile);
                (_skinDataProvider as SkinDataProvider).SetMeasurementSystem(UoM);
                return _skinDataProvider;
            }
            else
                return null;
        }
        #endregion IN2N4Device Properties

        #region IN2Device
        public IN2NetworkDevice NetworkDevice
        {
            get { return _networkDevice; }
        }

        public Boolean HasSkinListener
        {
            get
            {
                // A non-null multicast delegate always has at least one entry, so this is true
                // whenever anyone is subscribed.
                if (SkinEvent == null)
                    return false;

                Delegate[] dleg = SkinEvent.GetInvocationList();
                if (dleg.Length > 0)
                    return true;
                else
                    return false;
            }

        }

        //FCC AttachedToPlant property
        public Boolean IsAttached
        {
            get { return _IsAttached; }
            set
            {
                _IsAttached = value;

                // Without a profile only the flag is stored. ExploreProfile applies it to the
                // points once a profile loads.
                if (_isExplored)
                {
                    if (_IsAttached)
                    {
                        ((GenericN2Profile)_deviceProfile).AttachPoints();
                    }
                    else
                    {
                        ((GenericN2Profile)_deviceProfile).DetachPoints();
                    }
                }
            }
        }
        #endregion
        #endregion Properties

        #region Dispose
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        // Dispose(bool disposing) executes in two distinct scenarios.
        // If disposing equals true, the method has been called directly
        // or indirectly by a user's code. Managed and unmanaged resources
        // can be disposed.
        // If disposing equals false, the method has been called by the
        // runtime from inside the finalizer and you should not reference
        // other objects. Only unmanaged resources can be disposed.

        private void Dispose(Boolean disposing)
        {
            // Check to see if Dispose has already been called.
            if (!this._disposed)
            {
                // If disposing equals true, dispose all managed
                // and unmanaged resources.
                if (disposing)
                {
                    // Dispose managed resources.
                    _networkDevice.Dispose();
                }

                // Note disposing has been done.
                _disposed = true;
            }

        }
        #endregion

        public void DiscardProfile()
        {
            // Both are cleared together, so IsExplored false always means no profile is held.
            _isExplored = false;
            _deviceProfile = null;
        }

        //Internal Properties to N2 Client Framework

        #region Internal Properties
        /// <summary>
        /// KeyDevice implements IN2Device, make the IN2Device implementation public to allow access from FXCommProN2 in case we need access to OpenSubNetProtocol Service (FAN 474065)
        /// </summary>
        internal IN2NetworkDevice N2NetworkDevice
        {
            get { return _networkDevice; }
        }

        internal List<IProcedure> ProceduresList
        {
            get { return _proceduresList; }
        }

        internal void SetNetworkParameters(Int32 TimeoutMultiplier, Int32 NumberOfRetries)
        {
            _numRetries = NumberOfRetries;
            // Multiplier 1 gives the base 300 ms; any other value is also doubled, so 2 gives
            // 2*300*2 = 1200 ms and 3 gives 1800 ms. Zero gives 0 and a negative multiplier gives
            // a negative timeout. Only the fields change here; requests built afterwards carry the
            // new values in their procedure parameters.
            _timeout = (TimeoutMultiplier != 1) ? 2 * OPERATION_TIMEOUT * TimeoutMultiplier : OPERATION_TIMEOUT * TimeoutMultiplier;
        }
        #endregion Internal Properties

        #region Common Methods
        //Method to create a TimeSynch Request
        internal WorkerRequest CreateTimeSynchRequest(int priority)
        {
            //Verify if the object is already disposed
            if (_disposed)
            {
                // After Dispose no new requests can be built. The network device has already been
                // disposed.
                throw new ObjectDisposedException("N2Device");
            }

            //Select TimeSynch procedure
            _currentProcedure = GetTimeSynchProcedure();

            if (_currentProcedure != null)
            {
                //Set up event handler
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                // The same procedure instances from _proceduresList are reused for every request.
                // Removing the handlers first keeps one subscription each, so building many
                // requests never raises the forwarded events more than once. Removing a handler
                // that is not attached does nothing.
                _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent += new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                TimeSynchProcedureParms procParms = new TimeSynchProcedureParms(this, _timeout, _numRetries);

                WorkerRequest request = new WorkerRequest(_currentProcedure, ProcedureType.TimeSynch, procParms, priority);

                return request;
            }
            // Device does not support this operation => return null
            return null;
        }

        //Method to create a DevicePolling Request
        internal WorkerRequest CreateDevicePollingRequest(int priority)
        {
            //Verify if the object is already disposed
            if (_disposed)
            {
                throw new ObjectDisposedException("N2Device");
            }

            //Select DevicePolling procedure
            _currentProcedure = GetDevicePollingProcedure();

            if (_currentProcedure != null)
            {
                //Set up event handler
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                // The same procedure instances from _proceduresList are reused for every request.
                // Removing the handlers first keeps one subscription each, so building many
                // requests never raises the forwarded events more than once.
                _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent += new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                DevicePollingProcedureParams procParms = new DevicePollingProcedureParams(this, _timeout, _numRetries);

                WorkerRequest request = new WorkerRequest(_currentProcedure, ProcedureType.DevicePolling, procParms, priority);

                return request;
            }
            // Device does not support this operation => return null
            return null;
        }

        //Method to return device polling procedure
        IDevicePollingProcedure GetDevicePollingProcedure()
        {
            // The first matching procedure in list order wins.
            foreach (IProcedure procedure in _proceduresList)
            {
                if (procedure is IDevicePollingProcedure)
                    return procedure as IDevicePollingProcedure;
            }

            return null;
        }

        //Method to return device time synch procedure
        ITimeSynchProcedure GetTimeSynchProcedure()
        {
            // The first matching procedure in list order wins.
            foreach (IProcedure procedure in _proceduresList)
            {
                if (procedure is ITimeSynchProcedure)
                    return procedure as ITimeSynchProcedure;
            }

            return null;
        }

        //Event handler for currentProcedure. The idea is to get to FXCommProN2.cs as quickly as possible
        protected void _currentProcedure_DataReceivedEvent(object sender, OperationEventArgs oea)
        {
            switch (oea.OperationType)
            {
                // Only an FxDevice forwards this reply; other types drop it.
                case ProcedureType.FirmwareDownload:
                    {
                        //Raises FXCommProN2's OperationStatusChangedEvent to stop UI timer prior FW Transfer
                        if (this is FxDevice)
                        {
                            if (OperationStatusChangedEvent != null)
                            {
                                OperationStatusChangedEvent(this, oea);
                            }
                        }
                        break;
                    }

                case ProcedureType.DevicePolling:
                    {
                        if (this is FxDevice)
                        {
                            //FAN 4052014 - Devices returned by subnetwork polling are not complete. This statement updates device status in N2Device
                            //pollDevice points to the device being polled
                            OperationStatusEventArgs ose = (OperationStatusEventArgs)oea;
                            N2DeviceStatus pollDevice = (N2DeviceStatus)(ose.OperationStatus);

                            ((FxDevice)this)._networkDevice.Status = pollDevice;

                            //Compares AppliID and updates
                            string strCustID = string.Empty, fileVersion = string.Empty, appID = string.Empty;
                            if (Procedures.NetworkUtils.GetApplicationIDfromDevice(NetworkDevice, ref strCustID, ref fileVersion, ref appID))
                            {
                                // A changed application ID drops the loaded profile. This runs
                                // before the measurement-system step, so that step sees IsExplored
                                // false and does not touch the old points.
                                if (appID != ((FxDevice)this)._applicationID)
                                {
                                    ((FxDevice)this)._applicationID = appID;
                                    DiscardProfile();
                                }
                            }

                            // The flag alone chooses the system: false gives English, true gives
                            // SI.
                            if (!pollDevice.UoMSetFlag)
                            {
                                //The device's UoM flag is not set thus the measurement system is read from the MSX program (via PollDevice)
                                ((FxDevice)this)._measureSystem = JALBERIO.Common.UoM.eMeasureSystem.US; //0x00 English Units - see FAN5284621
                            }
                            else
                            {
                                ((FxDevice)this)._measureSystem = JALBERIO.Common.UoM.eMeasureSystem.SI;  //0x01 SI Units
                            }

                            //Propagates measurement system
                            if ((_isExplored) && (!(_deviceProfile is IPRNCommProN2Profile)))
                            {
                                //Propagate the measurement system to all FX points
                                ((FXCommProN2Profile)_deviceProfile).PropagateMeasurementSystem(_measureSystem);
                            }
                        }

                        // Any polling reply marks the device Online, including for types other
                        // than FxDevice. Only DeviceOfflineEvent sets it Offline.
                        _networkStatus = NetworkStatus.Online;

                        //Raises FXCommProN2's NetworkStatusChangedEvent
                        if (NetworkStatusChangedEvent != null)
                        {
                            NetworkStatusChangedEvent(this);
                        }
                        break;
                    }

                case ProcedureType.ApplicationDownload:
                    {
                        //Raises FXCommProN2's OperationStatusChangedEvent to stop UI timer after AP transfer
                        if (OperationStatusChangedEvent != null)
                        {
                            OperationStatusChangedEvent(this, oea);
                        }
                        break;
                    }

                case ProcedureType.UpdateIDs:
                    // For other device types this reply raises no event.
                    if (this is FxDevice)
                    {
                        //FAN5282445
                        OperationIDsEventArgs args = (OperationIDsEventArgs)oea;
                        ((FxDevice)this)._applicationID = args.ApplicationID;
                        ((FxDevice)this)._profileID = args.ProfileID;
                        ((FxDevice)this).N2NetworkDevice.CustomerID = args.CustomerID;

                        //Raises FXCommProN2's OperationStatusChangedEvent to stop UI timer prior IDs update
                        if (OperationStatusChangedEvent != null)
                        {
                            OperationStatusChangedEvent(this, oea);
                        }
                    }
                    break;

                case ProcedureType.OpenSubNet:
                    {
                        // For other device types, and for other event-argument types, nothing is
                        // raised or stored.
                        if (this is FxMasterDevice)
                        {
                            //When ProcedureType.OpenSubNet is what's being handled, it can only mean two things:
                            //1.- An error occurred while opening the subnetwork => handle it through OperationStatusChangedEvent
                            //2.- Subnetwork is open => Retrieve Device InforData from the OpenSubNetProtocol
                            if (oea is OperationOpenSubNetProcedureEventArgs)
                            {
                                //Retrieve event args data
                                OperationOpenSubNetProcedureEventArgs args = (OperationOpenSubNetProcedureEventArgs)oea;

                                //Update tab to keep up with changes in the self logical address
                                //2009.09.04 - Passthru issue -- Tab synchronization between FXCommProN2 & OpenSubNetProtocol fix
                                ((FxMasterDevice)this)._deviceInfos = args.SubNetDeviceTab;

                                //Open Subnetwork worked - Passthru is enabled for this device
                                ((FxMasterDevice)this)._passthruEnabled = true;
                            }
                            else if (oea is OperationStatusEventArgs)
                            {
                                //The type of exception that occurred when opening the subnetwork is not defined
                                if (OperationStatusChangedEvent != null)
                                {
                                    OperationStatusChangedEvent(this, oea);
                                }
                            }
                        }
                        break;
                    }
                case ProcedureType.AttachDevice:
                    // The field is set directly, not through IsAttached, so no profile points are
                    // attached or detached here.
                    _IsAttached = true;
                    break;

                case ProcedureType.DetachDevice:
                    // The field is set directly, not through IsAttached, so profile points are
                    // left as they are.
                    _IsAttached = false;
                    break;

                // Any other procedure type is forwarded unchanged to OperationStatusChangedEvent.
                default:
                    {
                        if (OperationStatusChangedEvent != null)
                        {
                            OperationStatusChangedEvent(this, oea);
                        }
                        break;
                    }
            }
            // Both procedure handlers clear the current procedure, so a reply or an offline report
            // always ends it.
            _currentProcedure = null;
        }

        //Event handler for currentProcedure. The idea is to get to FXCommProN2.cs as quickly as possible
        protected void _currentProcedure_DeviceOfflineEvent(object sender)
        {
            _currentProcedure = null;
            // The procedure is dropped before listeners are told, so handlers see no running
            // procedure.
            _networkStatus = NetworkStatus.Offline;

            if (NetworkStatusChangedEvent != null)
            {
                NetworkStatusChangedEvent(this);
            }
        }

        //Event Handler for commPro points skin events //Whenever device goes offline, it's not that they don't want to listen on these events anymore rather than they can't because the device is not in (pseudo)offline mode
        protected void commProPoint_SkinEvent(object sender, SkinActionEventArgs saea)
        {
            // The event is raised only when a listener exists, the device is Online, and the
            // FxDevice is in WORKING mode. Otherwise it is dropped, not queued.
            if ((SkinEvent != null) && (this.NetworkStatus == NetworkStatus.Online) && ((this as FxDevice).FxStatus == eRunMode.WORKING))
                SkinEvent(sender, saea);
        }

        //Method to explore a Fx APD profile
        protected Boolean _CreateAPDProfile(String filePath)
        {
            // The value provider is required to build the points. Without one the result is false.
            Boolean isExplored = true;

            if (_valueProvider != null)
            {
                String[] fileNameTokens = filePath.Split(new char[] { '\\' });
                String fileName = fileNameTokens[fileNameTokens.Length - 1];

                //NXG4 SkinID - FAN5329227 - Each FxDevice will get a SkinID.
                IN2Profile regionsProfile = Utils.GetApplicationProfile(filePath, out _skinID);
                isExplored = _createCommProProfile(regionsProfile);
            }
            else
            {
                return false;
            }
            //Update device name
            _deviceProfile.DeviceName = _name;

            //Propagate the measurement system to all FX points
            ((CommProN2Profile)_deviceProfile).PropagateMeasurementSystem(_measureSystem);

            return isExplored;
        }
        
        //Method used by the Fx2Master upon Extraction Read
        internal Boolean CreateCommProProfileFromN2Profile(IN2Profile profile)
        {
            // Unlike the file path in ExploreProfile, this skips the application-ID check and does
            // not apply the attach state to the points.
            Boolean isExplored = true;

            if (_valueProvider != null)
            {
                isExplored = _createCommProProfile(profile);
            }
            else
            {
                return false;
            }

            //Update device name
            _deviceProfile.DeviceName = _name;

            //Propagate the measurement system to all FX points
            ((CommProN2Profile)_deviceProfile).PropagateMeasurementSystem(_measureSystem);

            return isExplored;
        }

        //Method to create a CommPro profile
        protected Boolean _createCommProProfile(IN2Profile profile)
        {
            Boolean isExplored = true;

            FXCommProN2Profile fxProfile = new FXCommProN2Profile(_name);

            CommProN2Point cpp;
            // The counter is 1-based. It advances for null regions too, so every point keeps its
            // region's position in profile.Regions. As a Byte it wraps to 0 after 255 regions in
            // an unchecked context.
            Byte index = 0;

            //Regions loop
            foreach (IN2Region region in profile.Regions)
            {
                index += 1;

                if (region != null)
                {
                    JALBERIO.FXCommProN2.Client.CommProN2Region cpRegion = new JALBERIO.FXCommProN2.Client.CommProN2Region(region);

                    //Points loop
                    foreach (IN2Point point in region.Points)
                    {
                        cpp = new CommProN2Point(point, index, _networkDevice.LogicalAddress, _valueProvider);

                        //Decorate the point with the relevant subscription and skin variables
                        if( ( this is IFxGatewayDevice ) || ( this is IFxSlaveDevice ) )
                        {
                            cpp.DecorateGatewayPoint();
                        }
                        else
                        {
                            cpp.DecoratePoint();
                        }

                        //Subscribe to point's skin events
                        cpp.SkinEvent += new SkinEventHandler(this.commProPoint_SkinEvent);

                        cpRegion.AddN2Point(cpp);
                    }

                    fxProfile.AddRegion(cpRegion);
                }
            }

            CommProCustomPoint cpp2;

            //Custom Points
            if (profile is IN2FXProfile)
            {
                IN2FXProfile fxProfile2 = (IN2FXProfile)profile;

                if (fxProfile2.CustomPoints.Count > 0)
                {
                    foreach (ICustomPoint point in fxProfile2.CustomPoints)
                    {
                        cpp2 = new CommProCustomPoint(point, _networkDevice.LogicalAddress, _valueProvider);

                        //Decorate Custom points with the relevant subscription and skin variables
                        if( ( this is IFxGatewayDevice ) || ( this is IFxSlaveDevice ) )
                        {
                            cpp2.DecorateGatewayPoint();
                        }
                        else
                        {
                            cpp2.DecoratePoint();
                        }
                        //Subscribe to point's skin events 
                        cpp2.SkinEvent += new SkinEventHandler(this.commProPoint_SkinEvent);

                        fxProfile.CustomPoints.Add(cpp2);
                    }
                }
                // The profile is stored only after every point is built, so an exception during
                // the loops leaves the previous profile in place.
                _deviceProfile = fxProfile;
            }
            else
            {
                _deviceProfile = fxProfile;
            }
            return isExplored;
        }

        //Method to explore PRN Profile
        protected Boolean _CreatePRNProfile(String filePath)
        {
            PRNParser prnParser = new PRNParser(_valueProvider, _networkDevice.LogicalAddress, filePath);
            // The explicit cast throws InvalidCastException if the parser returns an object of
            // another profile type. A null result passes through and gives false.
            _deviceProfile = (IPRNCommProN2Profile)prnParser.GetPRNProfile4CommPro();
            if (_deviceProfile != null)
            {
                // Only ThirdPartyGatewayDevice gets gateway decoration here. _DecoratePRNPoints
                // names _deviceProfile but walks the argument, and both callers pass that same
                // object.
                _DecoratePRNPoints(_deviceProfile, this is ThirdPartyGatewayDevice );
                return true;
            }
            else
            {
                return false;
            }
        }

        // Method to load a PRN Profile from a PointList Database
        // This is a simple extension of the _CreatePRNProfile but where the prn file is read from a DB
        // rather than from a file - the similarities notwithstanding - theymight seem they have more in common,
        // the effort to make it such an animal is not worth it considering that might be a one-time use
        internal Boolean LoadPRNProfile(ICommProN2Profile profile)
        {
            // The explicit cast throws InvalidCastException for a non-null profile of another
            // type. Null passes through and gives false.
            _deviceProfile = (IPRNCommProN2Profile)profile;
            if ( _deviceProfile != null )
            {
                _DecoratePRNPoints( _deviceProfile, this is ThirdPartyGatewayDevice );
                return true;
            }
            else
            {
                return false;
            }
        }

        #region Validations

        //Method to check APD profile with the App ID
        protected void _CheckApplicationID4Profile(String filePath)
        {
            Byte[] fileArray = null;

            try
            {
                Utils.GetApplicationByteStream(filePath, ref fileArray);
            }
            catch (ApplicationDownloadException ade)
            {
                // Every other check failure is reported as IOFailure.
                if (ade.CheckFailure == AppDownloadCheckFailure.ApplicationError)
                    throw new ApplicationDownloadException(AppDownloadCheckFailure.ApplicationError);
                else
                    throw new ApplicationDownloadException(AppDownloadCheckFailure.IOFailure);
            }

            // The file was read, but there are no bytes to take an application ID from.
            if (fileArray == null)
            {
                throw new ProfileExploringException(eExploreProfileCheckFailure.NoProfile);
            }

            // The ID is written as "0x" plus eight uppercase hex digits, so 0x1A2B becomes
            // "0x00001A2B". It must match _applicationID exactly, because the string comparison is
            // ordinal and case-sensitive.
            string strAppID = string.Concat("0x", Utils.GetApplicationID(ref fileArray).ToString("X8"));

            if (((FxDevice)this)._applicationID != strAppID)
            {
                throw new ProfileExploringException(eExploreProfileCheckFailure.ApplicationID_Mismatch);
            }
        }
        #endregion Validations

        private void _DecoratePRNPoints(ICommProN2Profile profile, bool BelongsToGatewayDevice)
        {
            // Every point must be a PRNPoint, or the casts below throw InvalidCastException.
            _deviceProfile.DeviceName = _name;

            foreach (ICommProN2Region region in profile.Regions)
            {
                foreach (ICommProN2Point point in region.N2Points)
                {
                    if (BelongsToGatewayDevice)
                    {
                        ((PRNPoint)point).DecorateGatewayPoint();
                    }
                    else
                    {
                        ((PRNPoint)point).DecoratePoint();
                    }
                }
            }
        }
        #endregion Common Methods


    }
}
