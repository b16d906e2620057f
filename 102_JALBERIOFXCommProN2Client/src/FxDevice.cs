/*
 * Builds queued worker requests for FX devices on an N2 network: firmware and application or file
 * downloads, file and trend uploads, device ID updates and forced run-state changes, and exposes
 * the device's run status, error code, customer ID and file system. Each request builder first
 * rejects a disposed object. It then takes the first matching procedure from the shared procedure
 * list, stores it in _currentProcedure and re-subscribes this object's data-received and offline
 * handlers. Finally it wraps typed parameters in a WorkerRequest with the caller's priority.
 * Application downloads load the application bytes into _ApplicationStream and compare its family
 * and customer IDs with the device's before any request is built. Download builders clear the
 * cached profile and explored flag, so the device has to be explored again before profile data is
 * used.
 */
#pragma warning disable 1591 // temporarily hide missing XML comment warnings

using System;
using System.Collections.Generic;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;

using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Procedures;
using System.IO;
using JALBERIO.FXCommProN2.Client.Firmware;

namespace JALBERIO.FXCommProN2.Client
{
    #region N2Device Implementation
    /// <summary>
    /// FX-specific device on top of N2Device; request builders here share _currentProcedure with
    /// the base class, so each call replaces whatever procedure the previous call selected.
    /// </summary>
    internal class FxDevice : N2Device, IFxDevice
    {
        #region Private members
        private const string KEY_FAMILY_ID_BYTESTREAM_MISMATCH = "Family ID mismatch between application and device(s)";
        private const string KEY_CUSTOMER_ID_BYTESTREAM_MISMATCH = "KEY_CUSTOMER_ID_BYTESTREAM_MISMATCH";


        /// <summary>
        /// Internal so other types in the assembly can assign it; ApplicationID returns it
        /// unchanged.
        /// </summary>
        internal string _applicationID;
        internal string _profileID;

        /// <summary>
        /// Every constructor sets this to false.
        /// </summary>
        protected Boolean _isHexMode;
        /// <summary>
        /// Filled through a ref argument by Utils.GetApplicationByteStream in the download builders
        /// and then handed to the procedure parameters; it keeps the last loaded application
        /// between calls and is null before the first load.
        /// </summary>
        protected Byte[] _ApplicationStream;
        /// <summary>
        /// Assigned only through SetFileSystem and returned by FileSystem, so it is null until
        /// SetFileSystem has been called.
        /// </summary>
        protected JalberioFileSystemInfo _JalberioFileSystem;
        /// <summary>
        /// Maps raw device error bytes to eDeviceErrors for FxErrorCode; the constructors without
        /// an ErrorList leave it null, and then every flagged error is reported as GenericError.
        /// </summary>
        protected List<KeyValuePair<Byte, eDeviceErrors>> _ErrorCodeTab;
        #endregion

        #region Constructor/Destructor
        /// <summary>
        /// _SetMeasurementSystem reads _networkDevice rather than its argument, so it relies on the
        /// base constructor having stored the network device before this body runs.
        /// </summary>
        public FxDevice(IN2NetworkDevice netDev,
                            List<IProcedure> proceduresList,
                            List<eKeyDeviceOperation> supportedOperations)
            : base(netDev, proceduresList, supportedOperations)
        {
            _isHexMode = false;
            _ApplicationStream = null;
            _SetMeasurementSystem(netDev);
            _ErrorCodeTab = null;
        }

        /// <summary>
        /// Timeout and NumberOfRetries go to the base class; the _timeout and _numRetries fields
        /// are later copied into most procedure parameter objects built here.
        /// </summary>
        public FxDevice(IN2NetworkDevice netDev,
                            List<IProcedure> proceduresList,
                            List<eKeyDeviceOperation> supportedOperations,
                            List<KeyValuePair<Byte, eDeviceErrors>> ErrorList,
                            Int32 Timeout, Int32 NumberOfRetries)
            : base(netDev, proceduresList, supportedOperations, Timeout, NumberOfRetries)
        {
            _isHexMode = false;
            _ApplicationStream = null;
            _SetMeasurementSystem(netDev);
            _ErrorCodeTab = ErrorList;
        }

        /// <summary>
        /// Same as the first constructor, but also hands a value provider to the base class, which
        /// ValueProvider then exposes.
        /// </summary>
        public FxDevice(IN2NetworkDevice netDev,
                            ICommProN2ValueProvider valueProvider,
                            List<IProcedure> proceduresList,
                            List<eKeyDeviceOperation> supportedOperations)
            : base(netDev, valueProvider, proceduresList, supportedOperations)
        {
            _isHexMode = false;
            _ApplicationStream = null;
            _SetMeasurementSystem(netDev);
            _ErrorCodeTab = null;
        }

        /// <summary>
        /// Combines the value provider, error table, timeout and retry count.
        /// </summary>
        public FxDevice(IN2NetworkDevice netDev,
                            ICommProN2ValueProvider valueProvider,
                            List<IProcedure> proceduresList,
                            List<eKeyDeviceOperation> supportedOperations,
                            List<KeyValuePair<Byte, eDeviceErrors>> ErrorList,
                            Int32 Timeout, Int32 NumberOfRetries)
            : base(netDev, valueProvider, proceduresList, supportedOperations, Timeout, NumberOfRetries)
        {
            _isHexMode = false;
            _ApplicationStream = null;
            _SetMeasurementSystem(netDev);
            _ErrorCodeTab = ErrorList;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Casts the base profile; after any download request clears _deviceProfile this returns
        /// null until the device is explored again, and a profile of another type makes the cast
        /// throw InvalidCastException.
        /// </summary>
        public IFXCommProN2Profile FXN2Profile { get { return (IFXCommProN2Profile)_deviceProfile; } }

        //Public so that we can build ProgramPaths for non-FXProducts, namely VT-330 since there is no application on them
        public new string SkinID
        {
            get
            {
                return _skinID;
            }
        }

        public String ApplicationID { get { return _applicationID; } }
        /// <summary>
        /// Formats the numeric customer ID as "0x" plus four uppercase hex digits, e.g. 0x1A2
        /// becomes "0x01A2"; _CheckCustomerID parses this string back with base 16, which accepts
        /// the 0x prefix.
        /// </summary>
        public String CustomerID { get { return "0x" + _networkDevice.CustomerID.ToString("X4"); } }
        public String ProfileID { get { return _profileID; } }

        /// <summary>
        /// Raw run-mode value from the last device status, cast straight to eRunMode without range
        /// checking.
        /// </summary>
        public eRunMode FxStatus { get { return (eRunMode)_networkDevice.Status.RunMode; } }
        public Boolean FxErrorFlag { get { return _networkDevice.Status.ErrorFlag; } }

        /// <summary>
        /// Without the error flag this returns a default pair (key 0, default enum value); with the
        /// flag set, it returns the raw code paired with its table entry, or with GenericError when
        /// the table is null or has no matching key.
        /// </summary>
        public KeyValuePair<Byte, eDeviceErrors> FxErrorCode
        {
            get
            {
                KeyValuePair<Byte, eDeviceErrors> temp;
                if (_networkDevice.Status.ErrorFlag == true)
                {
                    temp = new KeyValuePair<Byte,eDeviceErrors>(_networkDevice.Status.ErrorCode, eDeviceErrors.GenericError);
                    // The null test sits in the loop condition, so a missing table ends the loop
                    // at once and leaves the GenericError pair in place.
                    for (Int32 i = 0; _ErrorCodeTab != null && i < _ErrorCodeTab.Count; i++ )
                    {
                        // Linear search; if the table holds the same byte twice, the first entry
                        // wins. Example: code 0x12 with no entry for 0x12 yields (0x12,
                        // GenericError).
                        if (_ErrorCodeTab[i].Key == _networkDevice.Status.ErrorCode)
                        {
                            temp = new KeyValuePair<Byte,eDeviceErrors>(_ErrorCodeTab[i].Key, _ErrorCodeTab[i].Value);
                            break;
                        }
                    }
                    return temp;
                }
                return new KeyValuePair<Byte, eDeviceErrors>();
            }
        }

        /// <summary>
        /// A structure containing all the accessible files on the device.
        /// </summary>
        public IJalberioFileSystemInfo FileSystem
        {
            get
            {
                return _JalberioFileSystem;
            }
        }

        /// <summary>
        /// Acts on the Device argument, not on this instance, and casts it to FxDevice, so another
        /// IFxDevice implementation throws InvalidCastException.
        /// </summary>
        public Boolean ForceApplicationRunStatus(IFxDevice Device, eForceApplicationStatus Status)
        {
            eOperationMode opMode = eOperationMode.Normal;
            // Start maps to Idle and Load to Initialize; any other status leaves Normal, which
            // sends nothing and returns false.
            if (Status == eForceApplicationStatus.Start) { opMode = eOperationMode.Idle; }
            else if (Status == eForceApplicationStatus.Load) { opMode = eOperationMode.Initialize; }

            if (opMode != eOperationMode.Normal)
            {
                // The returned value is simply the send result: true only when
                // SendChangeOperationMode reports success.
                Boolean result = NetworkUtils.SendChangeOperationMode(((FxDevice)Device).N2NetworkDevice, opMode);

                if (result == true)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Exposes the ICommProN2ValueProvider to make it available to all who have access to the IFxDevice
        /// </summary>
        public ICommProN2ValueProvider ValueProvider
        {
            get
            {
                return _valueProvider;
            }
        }

        #endregion

        #region Internal Methods

        /// <summary>
        /// Firmware download from a single file; returns null when no firmware procedure is in the
        /// list, otherwise a request whose procedure now reports through this object's handlers.
        /// </summary>
        internal WorkerRequest CreateFirmwareDownloadRequest(Int32 priority, String FwFileName, Boolean BootProtected)
        {
            if (_disposed == true)
            {
                throw new ObjectDisposedException("N2Device");
            }

            // for now at least, assume this procedure 
            // will be available and simply try to get it
            _currentProcedure = GetFirmwareDownloadProcedure();
            if (_currentProcedure != null)
            {
                // Removing before adding keeps each handler attached once even when the same
                // procedure instance is reused across calls; removing a handler that is not
                // attached has no effect.
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                // build the params 
                ProcedureParams proceduresParams = new FirmwareDownloadProcedureParams(this, FwFileName, BootProtected);

                // Clean up
                _deviceProfile = null;
                // New firmware can change what the device reports, so the cached profile and
                // explored flag are reset and a fresh exploration is needed.
                _isExplored = false;

                // and try and create the request
                WorkerRequest request = new WorkerRequest(_currentProcedure, ProcedureType.FirmwareDownload, proceduresParams, priority);
                // A constructor result is never null in C#, so the handlers are always re-attached
                // once a procedure was found.
                if (request != null)
                {
                    _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                    _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;
                }
                return request;
            }

            return null;
        }

        /// <summary>
        /// Same sequence as the single-file overload, but the parameters carry a list of selected
        /// files keyed by file type.
        /// </summary>
        internal WorkerRequest CreateFirmwareDownloadRequest(Int32 priority, List<KeyValuePair<eJalberioFileTypeID, sSelectedFile>> fileList)
        {
            if (_disposed == true)
            {
                throw new ObjectDisposedException("N2Device");
            }

            // for now at least, assume this procedure 
            // will be available and simply try to get it
            _currentProcedure = GetFirmwareDownloadProcedure();
            if (_currentProcedure != null)
            {
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                // build the params 
                ProcedureParams proceduresParams = new FirmwareDownloadProcedureParams(this, fileList);

                // Clean up
                _deviceProfile = null;
                _isExplored = false;

                // and try and create the request
                WorkerRequest request = new WorkerRequest(_currentProcedure, ProcedureType.FirmwareDownload, proceduresParams, priority);
                if (request != null)
                {
                    _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                    _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;
                }
                return request;
            }

            return null;
        }


        /// <summary>
        /// Order matters: the application file is loaded first, then the family ID is checked
        /// (unless disabled), then the customer ID, and only then are parameters chosen; any failed
        /// check throws and no request is created, with the handlers left detached.
        /// </summary>
        internal WorkerRequest CreateApplicationDownloadRequest(Int32 priority, String AppFileName, Boolean enabledCheckFamilyId)
        {
            if (_disposed == true)
            {
                throw new ObjectDisposedException("N2Device");
            }

            // for now at least, assume this procedure 
            // will be available and simply try to get it
            _currentProcedure = GetDownloadProcedure();
            if (_currentProcedure != null)
            {
                // clean up after ourselves
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                Boolean isLowMemoryDisplayApplication = false;
                try
                {
                    // Writes the application bytes into _ApplicationStream and returns whether the
                    // file is a low-memory display application, which later selects the parameter
                    // type.
                    isLowMemoryDisplayApplication = Utils.GetApplicationByteStream(AppFileName, ref _ApplicationStream);
                }
                catch (ApplicationDownloadException ex)
                {
                    // Only ApplicationError is passed on as is; every other load failure is
                    // reported as IOFailure.
                    if (ex.CheckFailure == AppDownloadCheckFailure.ApplicationError)
                    {
                        throw new ApplicationDownloadException(AppDownloadCheckFailure.ApplicationError);
                    }
                    else
                    {
                        throw new ApplicationDownloadException(AppDownloadCheckFailure.IOFailure);
                    }
                }

                // allow checking of family-id to be toggled for certain IO modules in special cases (e.g. FX Controller to FX-27 Controller) 
                if ((!enabledCheckFamilyId) || (_CheckFamilyID(this, _ApplicationStream)))
                {
                    // then check that the application's customer ID matches the device's customer ID
                    if (_CheckCustomerID(this, _ApplicationStream))
                    {
                        // Build the params 
                        byte[] displayStream = null;
                        ProcedureParams proceduresParams;
                        // The type test is against the concrete ApplicationDownloadProcedure
                        // class; any other IApplicationDownloadProcedure implementation leads to
                        // an IOFailure exception.
                        if (_currentProcedure is ApplicationDownloadProcedure)
                        {
                            if (isLowMemoryDisplayApplication)
                            {
                                // Low-memory display applications need the display part loaded
                                // separately and sent alongside the application stream.
                                displayStream = Utils.GetDisplayByteStream(AppFileName);
                                proceduresParams = new LowDeviceApplicationDownloadProcedureParams(this, _ApplicationStream, displayStream, _timeout, _numRetries);
                            }
                            else
                            {
                                proceduresParams = new StdDeviceApplicationDownloadProcedureParams(this, _ApplicationStream, _timeout, _numRetries);
                            }
                        }
                        else
                        {
                            throw new ApplicationDownloadException(AppDownloadCheckFailure.IOFailure);
                        }

                        // Clean up
                        _deviceProfile = null;
                        // Cleared only after all checks pass, so a rejected application leaves the
                        // cached profile in place.
                        _isExplored = false;

                        // and try and create the request
                        WorkerRequest request = new WorkerRequest(_currentProcedure, ProcedureType.ApplicationDownload, proceduresParams, priority);
                        if (request != null)
                        {
                            _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                            _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;
                        }
                        return request;
                    }
                    else
                    {
                        throw new ApplicationDownloadException(AppDownloadCheckFailure.CustomerID_ByteStream_Mismatch);
                    }
                }
                else
                {
                    throw new ApplicationDownloadException(AppDownloadCheckFailure.FamilyID_ByteStream_Mismatch);
                }
            }

            return null;
        }



        /// <summary>
        /// Builds one download request for several files; an Application entry is loaded and
        /// ID-checked like CreateApplicationDownloadRequest, then every entry, the application
        /// included, is compressed and added to the stream list in input order.
        /// </summary>
        internal WorkerRequest CreateFileDownloadRequest(Int32 priority, List<KeyValuePair<eJalberioFileTypeID, String>> ListOfFilesToDownload, Boolean enabledCheckFamilyId)
        {
            if (_disposed == true)
            {
                throw new ObjectDisposedException("N2Device");
            }

            // for now at least, assume this procedure 
            // will be available and simply try to get it
            _currentProcedure = GetDownloadProcedure();
            if (_currentProcedure != null)
            {
                // clean up after ourselves
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                List<KeyValuePair<eJalberioFileTypeID, Byte[]>> ListOfFilesToDownloadStreams;
                ListOfFilesToDownloadStreams = new List<KeyValuePair<eJalberioFileTypeID, byte[]>>();

                // Default pair; each loop iteration replaces it before it is added.
                KeyValuePair<eJalberioFileTypeID, Byte[]> tempkvp = new KeyValuePair<eJalberioFileTypeID, byte[]>();

                String appFname = "";
                Byte[] tempfile;
                foreach (var kvp in ListOfFilesToDownload)
                {
                    if (kvp.Key == eJalberioFileTypeID.Application)
                    {
                        appFname = kvp.Value;
                        // build the byte array
                        try
                        {
                            // Unlike the single-application builder, the low-memory flag returned
                            // here is ignored.
                            Utils.GetApplicationByteStream(appFname, ref _ApplicationStream);
                        }
                        catch (ApplicationDownloadException ex)
                        {
                            if (ex.CheckFailure == AppDownloadCheckFailure.ApplicationError)
                            {
                                throw new ApplicationDownloadException(AppDownloadCheckFailure.ApplicationError);
                            }
                            else
                            {
                                throw new ApplicationDownloadException(AppDownloadCheckFailure.IOFailure);
                            }
                        }

                        // allow checking of family-id to be toggled for certain IO modules in special cases (e.g. FX Controller to FX-27 Controller) 
                        if (_ApplicationStream == null)
                        {
                            return null;
                        }
                        else if ((!enabledCheckFamilyId) || (_CheckFamilyID(this, _ApplicationStream)))
                        {
                            // then check that the application's customer ID matches the device's customer ID
                            if (!_CheckCustomerID(this, _ApplicationStream))
                            {
                                throw new ApplicationDownloadException(AppDownloadCheckFailure.CustomerID_ByteStream_Mismatch);
                            }
                        }
                        else
                        {
                            throw new ApplicationDownloadException(AppDownloadCheckFailure.FamilyID_ByteStream_Mismatch);
                        }
                    }

                    // The compressed bytes come from the entry's value as given in the list.
                    tempfile = Utils.ZIP_Compress(kvp.Value);
                    // Every call writes to the same temp file name, so after the loop the file
                    // holds only the last entry's bytes.
                    SaveByteArrayToDisk(tempfile);

                    tempkvp = new KeyValuePair<eJalberioFileTypeID, byte[]>(kvp.Key, tempfile);
                    ListOfFilesToDownloadStreams.Add(tempkvp);
                }
                // Build the params 
                FTPApplicationDownloadProcedureParams proceduresParams;
                // If the list had no Application entry, _ApplicationStream still holds whatever an
                // earlier download loaded, or null.
                proceduresParams = new FTPApplicationDownloadProcedureParams(this, _ApplicationStream, ListOfFilesToDownloadStreams, _timeout, _numRetries);

                // Clean up
                _deviceProfile = null;
                _isExplored = false;

                // and try and create the request
                WorkerRequest request = new WorkerRequest(_currentProcedure, ProcedureType.ApplicationDownload, proceduresParams, priority);
                if (request != null)
                {
                    _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                    _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;
                }
                return request;
            }

            return null;
        }


        /// <summary>
        /// Upload does not change the device, so unlike the download builders it keeps the cached
        /// profile and explored flag.
        /// </summary>
        internal WorkerRequest CreateFileUploadRequest(Int32 priority, eJalberioFileTypeID FileID, String FileName)
        {
            if (_disposed == true)
            {
                throw new ObjectDisposedException("N2Device");
            }

            // for now at least, assume this procedure 
            // will be available and simply try to get it
            _currentProcedure = GetUploadProcedure();
            if (_currentProcedure != null)
            {
                // clean up after ourselves
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);

                // Build the params 
                ProcedureParams proceduresParams = new FTPApplicationUploadProcedureParams(this, FileName, FileID, _timeout, _numRetries);

                // and try and create the request
                WorkerRequest request = new WorkerRequest(_currentProcedure, ProcedureType.ApplicationUpload, proceduresParams, priority);
                if (request != null)
                {
                    _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                    _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;
                }
                return request;
            }

            return null;
        }

        /// <summary>
        /// Here the handlers are re-attached before the parameters are built, and the cached
        /// profile is kept.
        /// </summary>
        internal WorkerRequest CreateUpdateDeviceIDsRequest(Int32 priority)
        {
            if (_disposed == true)
            {
                throw new ObjectDisposedException("N2Device");
            }

            _currentProcedure = GetUpdateDeviceIDsProcedure();
            if (_currentProcedure != null)
            {
                // clean up after ourselves
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);
                // Detaching then attaching ensures one subscription per handler even if this
                // procedure instance served an earlier request.
                _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;

                // Build the params 
                ProcedureParams proceduresParams = new UpdateDeviceIDsProcedureParms(this, _timeout, _numRetries);

                // and try and create the request
                return new WorkerRequest(_currentProcedure, ProcedureType.UpdateIDs, proceduresParams, priority);
            }
            return null;
        }

        /// <summary>
        /// Queued counterpart of ForceApplicationRunStatus: the chosen status travels in the
        /// parameters, and the procedure performs the change when the worker runs it.
        /// </summary>
        internal WorkerRequest CreateForceApplicationRunStatusRequest(Int32 priority, eForceApplicationStatus Status)
        {
            if (_disposed == true)
            {
                throw new ObjectDisposedException("N2Device");
            }

            _currentProcedure = GetForceApplicationRunStatusProcedure();
            if (_currentProcedure != null)
            {
                // clean up after ourselves
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);
                _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;

                // Build the params 
                ProcedureParams proceduresParams = new ForceApplicationRunStatusParms(this, Status, _timeout, _numRetries);

                // and try and create the request
                return new WorkerRequest(_currentProcedure, ProcedureType.UpdateIDs, proceduresParams, priority);
            }
            return null;
        }

        /// <summary>
        /// DestinationPath and ClearBufferEnabled are passed unchanged to the trend upload
        /// parameters with the stored timeout and retry count.
        /// </summary>
        internal WorkerRequest CreateTrendUploadRequest(Int32 priority, String DestinationPath, Boolean ClearBufferEnabled)
        {
            if (_disposed == true)
            {
                throw new ObjectDisposedException("N2Device");
            }

            _currentProcedure = GetTrendUploadProcedure();
            if (_currentProcedure != null)
            {
                // clean up after ourselves
                _currentProcedure.DataReceivedEvent -= new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent -= new NetworkStatusHandler(_currentProcedure_DeviceOfflineEvent);
                _currentProcedure.DataReceivedEvent += new OperationStatusHandler(_currentProcedure_DataReceivedEvent);
                _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;

                // Build the params 
                ProcedureParams proceduresParams = new TrendUploadProcedureParms(this, DestinationPath, ClearBufferEnabled, _timeout, _numRetries);

                // and try and create the request
                return new WorkerRequest(_currentProcedure, ProcedureType.TrendUpload, proceduresParams, priority);
            }
            return null;
        }

        /// <summary>
        /// Replaces the stored file system that FileSystem exposes.
        /// </summary>
        internal void SetFileSystem(JalberioFileSystemInfo FileSystem)
        {
            _JalberioFileSystem = FileSystem;
        }

        #endregion

        #region Private/Protected Methods

        /*
         * 
         *  GET PROCEDURE METHODS - GET AND CREATE IT ON DEMAND
         * 
         * 
         */
        private IFirmwareDownloadProcedure GetFirmwareDownloadProcedure()
        {
            IFirmwareDownloadProcedure procedure;
            // Returns the first procedure in list order that implements the firmware download
            // interface, or null when none does; list order decides if several match.
            foreach (IProcedure proc in _proceduresList)
            {
                if (proc is IFirmwareDownloadProcedure)
                {
                    procedure = proc as IFirmwareDownloadProcedure;
                    return procedure;
                }
            }
            return null;
        }

        private IApplicationDownloadProcedure GetDownloadProcedure()
        {
            IApplicationDownloadProcedure procedure;
            // First application download procedure in list order, or null; both the
            // single-application and the multi-file builders use it.
            foreach (IProcedure proc in _proceduresList)
            {
                if (proc is IApplicationDownloadProcedure)
                {
                    procedure = proc as IApplicationDownloadProcedure;
                    return procedure;
                }
            }
            return null;
        }

        private IFTPApplicationUploadProcedure GetUploadProcedure()
        {
            IFTPApplicationUploadProcedure procedure;
            // First upload procedure in list order, or null.
            foreach (IProcedure proc in _proceduresList)
            {
                if (proc is IFTPApplicationUploadProcedure)
                {
                    procedure = proc as IFTPApplicationUploadProcedure;
                    return procedure;
                }
            }
            return null;
        }

        private IUpdateDeviceIDsProcedure GetUpdateDeviceIDsProcedure()
        {
            IUpdateDeviceIDsProcedure procedure;
            // First device ID update procedure in list order, or null.
            foreach (IProcedure proc in _proceduresList)
            {
                if (proc is IUpdateDeviceIDsProcedure)
                {
                    procedure = proc as IUpdateDeviceIDsProcedure;
                    return procedure;
                }
            }
            return null;
        }

        private ITrendUploadProcedure GetTrendUploadProcedure()
        {
            ITrendUploadProcedure procedure;
            // First trend upload procedure in list order, or null.
            foreach (IProcedure proc in _proceduresList)
            {
                if (proc is ITrendUploadProcedure)
                {
                    procedure = proc as ITrendUploadProcedure;
                    return procedure;
                }
            }
            return null;
        }

        private IForceApplicationRunStatusProcedure GetForceApplicationRunStatusProcedure()
        {
            IForceApplicationRunStatusProcedure procedure;
            // First run-status procedure in list order, or null.
            foreach (IProcedure proc in _proceduresList)
            {
                if (proc is IForceApplicationRunStatusProcedure)
                {
                    procedure = proc as IForceApplicationRunStatusProcedure;
                    return procedure;
                }
            }
            return null;
        }

        /// <summary>
        /// A device customer ID of zero accepts any application; otherwise the IDs must match
        /// exactly. Example: device "0x0000" passes every application, while device "0x01A2" passes
        /// an application with ID 0x01A2 and rejects one with 0x0003.
        /// </summary>
        private Boolean _CheckCustomerID(IFxDevice dev, Byte[] AppFileStream)
        {
            UInt16 devCustId = Convert.ToUInt16(dev.CustomerID, 16);
            // The application's customer ID is read from the stream bytes; passing by ref hands
            // over this method's local copy of the array reference.
            UInt16 appCustId = Utils.GetApplicationCustomerID(ref AppFileStream);
            Boolean result = true;       // assume SUCCESS 
            UInt16 temp = Convert.ToUInt16(dev.CustomerID, 16);
            if (temp != 0x0000)       // if zero is passed it is igored. i.e. pass 0x0000 
            {
                if (temp != appCustId)
                {
                    result = false;
                }
            }
            return result;
        }

        /// <summary>
        /// Family IDs must match exactly, with no wildcard value; dev.FamilyID is parsed as hex, so
        /// a non-hex string throws FormatException and a value above 0xFFFF throws
        /// OverflowException.
        /// </summary>
        private Boolean _CheckFamilyID(IFxDevice dev, Byte[] AppFileStream)
        {
            UInt16 devFamilyId = Convert.ToUInt16(dev.FamilyID, 16);
            UInt16 appFamilyId = Utils.GetApplicationFamilyID(ref AppFileStream);
            Boolean result = true;       // assume SUCCESS 
            UInt16 temp = Convert.ToUInt16(dev.CustomerID, 16);
            if (devFamilyId != appFamilyId)
            {
                result = false;
            }
            return result;
        }

        /// <remarks> 
        /// Just figure out the measure system. NOTE: This is inconsistant. It would be much better if the 
        /// network device object provided the information in a measure system format - it's just a enum. Is there a reason that the 
        /// client library needs to know how the FX implements the UnitsSetFlag? 
        /// </remarks>
        private void _SetMeasurementSystem(IN2NetworkDevice dev)
        {
            // A set UoM flag means SI; a clear flag, the only other case, means US.
            if (_networkDevice.Status.UoMSetFlag == true)
            {
                _measureSystem = JALBERIO.Common.UoM.eMeasureSystem.SI;
            }
            else
            {
                _measureSystem = JALBERIO.Common.UoM.eMeasureSystem.US;
            }
        }

        /// <summary>
        /// Writes the bytes as uppercase hex text, two characters per byte, high nibble first and
        /// no separators, to a fixed file in the temp folder, replacing any earlier content.
        /// Example: bytes 0x3C 0x0F become "3C0F".
        /// </summary>
        private void SaveByteArrayToDisk(Byte[] array)
        {
            String fname = Path.Combine(Path.GetTempPath(), "FX16+ Download Byte array");
            StreamWriter sw = new StreamWriter(fname);
            Int32 lsb, msb;
            
            for (Int32 i = 0; i < array.Length; i++)
            {
                // Masking with 0xF0 and shifting right by 4 yields the high nibble, always 0 to
                // 15; the next mask yields the low nibble.
                msb = (array[i] & 0xF0) >> 4;
                sw.Write(IntToChar(msb));
                lsb = (array[i] & 0x0F);
                sw.Write(IntToChar(lsb));
            }
            sw.Close();
        }

        /// <summary>
        /// Maps 0 to 9 to their digit characters and 10 to 15 to 'A' to 'F', e.g. 11 gives 'A' + 1
        /// = 'B'; anything else gives 'x', which nibble inputs never reach.
        /// </summary>
        private char IntToChar(Int32 Value)
        {
            if ((Value >= 0) && (Value <= 9)) return Value.ToString()[0];
            else if ((Value >= 0x0A) && (Value <= 0x0F)) return (Char)((Int32)'A' + (Value - 0x0A));
            else return 'x';
        }
        #endregion
    }
    #endregion

}
