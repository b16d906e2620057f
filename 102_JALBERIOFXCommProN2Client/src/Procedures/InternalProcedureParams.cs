using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// List of the parameters necessary to create UpdateDeviceIDs
    /// </summary>
    internal class UpdateDeviceIDsProcedureParms : ProcedureParams
    {
        // Device to communicate with.
        private FxDevice _Device = null;

        /// <summary>
        /// List of the parameters necessary to create UpdateDeviceIDs
        /// </summary>
        /// <param name="Device">target Device</param>
        public UpdateDeviceIDsProcedureParms(FxDevice Device)
        {
            // This constructor leaves the timeout and retry count to the ProcedureParams
            // parameterless constructor.
            _Device = Device; 
        }
        /// <param name="Device">target Device</param>
        public UpdateDeviceIDsProcedureParms(FxDevice Device, int TimeOut, int NumberOfRetries)
            : base(TimeOut, NumberOfRetries)
        {
            _Device = Device;
        }

        #region Public methods

        public FxDevice Device
        {
            get { return _Device; }
        }
        #endregion
    }
    /// <summary>
    /// List of the parameters necessary to create SetTimeSynchProcedure
    /// </summary>
    internal class TimeSynchProcedureParms : ProcedureParams
    {
        // Device to communicate with.
        private N2Device _Device = null;

        /// <summary>
        /// List of the parameters necessary to create TimeSynchProcedure
        /// </summary>
        /// <param name="Device">target Device</param>
        public TimeSynchProcedureParms(N2Device Device)
        {
            _Device = Device;
        }
        public TimeSynchProcedureParms(N2Device Device, int TimeOut, int NumberOfRetries)
            : base(TimeOut, NumberOfRetries)
        {
            _Device = Device;
        }
        #region Public methods

        public N2Device Device
        {
            get { return _Device; }
        }
        #endregion
    }
    /// <summary>
    /// List of the parameters necessary to create ForceApplicationRunStatusProcedure
    /// </summary>
    internal class ForceApplicationRunStatusParms : ProcedureParams
    {
        // Device to communicate with.
        private FxDevice _Device = null;
        private eForceApplicationStatus _Status;

        /// <summary>
        /// List of the parameters necessary to create ForceApplicationRunStatusProcedure
        /// </summary>
        /// <param name="Device">target Device</param>
        /// <param name="Status">status to force</param>
        public ForceApplicationRunStatusParms(FxDevice Device, eForceApplicationStatus Status)
        {
            _Device = Device;
            _Status = Status;
        }
        public ForceApplicationRunStatusParms(FxDevice Device, eForceApplicationStatus Status, int TimeOut, int NumberOfRetries)
            : base(TimeOut, NumberOfRetries)
        {
            _Device = Device;
            _Status = Status;
        }

        #region Public methods

        public FxDevice Device
        {
            get { return _Device; }
        }
        public eForceApplicationStatus Status
        {
            get { return _Status; }
        }

        #endregion
    }
    /// <summary>
    /// List of the parameters necessary to create OpenSubNetProcedure
    /// </summary>
    internal class OpenSubNetProcedureParms : ProcedureParams
    {
        // Device to communicate with.
        private FxMasterDevice _Device = null;
        /// <summary>
        /// Holds the PerformPhysicalScan flag; the procedure scans the physical sub-net only when
        /// it is true.
        /// </summary>
        private bool _IsPhysical = false;
        /// <summary>
        /// The interface is used by the procedure to probe each sub-net address after the device
        /// list is read.
        /// </summary>
        private IN2NetworkInterface _iFace = null;


        /// <summary>
        /// List of the parameters necessary to create OpenSubNetProcedure
        /// </summary>
        /// <param name="iFace">network interface</param>
        /// <param name="Device">target Device</param>
        public OpenSubNetProcedureParms(IN2NetworkInterface iFace, FxMasterDevice Device, bool PerformPhysicalScan)
        {
            // The two constructors differ only in passing a timeout and retry count to
            // ProcedureParams; the other fields are set the same way in both.
            _Device = Device;
            _IsPhysical = PerformPhysicalScan;
            _iFace = iFace;
        }
        public OpenSubNetProcedureParms(IN2NetworkInterface iFace, FxMasterDevice Device, bool IsPhysical, int TimeOut, int NumberOfRetries)
            : base(TimeOut, NumberOfRetries)
        {
            _Device = Device;
            _IsPhysical = IsPhysical;
            _iFace = iFace;
        }

        #region Public methods

        public FxMasterDevice Device
        {
            get { return _Device; }
        }
        public bool PerformPhysicalScan
        {
            get { return _IsPhysical; }
        }
        public IN2NetworkInterface CurrentInterface
        {
            get { return _iFace; }
        }


        #endregion
    }
    /// <summary>
    /// List of the parameters necessary to create CloseSubNetProcedure
    /// </summary>
    internal class CloseSubNetProcedureParms : ProcedureParams
    {
        // Device to communicate with.
        private FxMasterDevice _Device = null;
        /// <summary>
        /// Tells the close request whether the application must be forced to run afterwards.
        /// </summary>
        private bool _ForceApplicationToRun = false;


        /// <summary>
        /// List of the parameters necessary to create CloseSubNetProcedure
        /// </summary>
        /// <param name="Device">target Device</param>
        public CloseSubNetProcedureParms(FxMasterDevice Device, bool ForceApplicationToRun)
        {
            _Device = Device;
            _ForceApplicationToRun = ForceApplicationToRun;
        }
        public CloseSubNetProcedureParms(FxMasterDevice Device, bool ForceApplicationToRun, int TimeOut, int NumberOfRetries)
            : base(TimeOut, NumberOfRetries)
        {
            _Device = Device;
            _ForceApplicationToRun = ForceApplicationToRun;
        }

        #region Public methods

        public FxMasterDevice Device
        {
            get { return _Device; }
        }
        public bool ForceApplicationToRun
        {
            get { return _ForceApplicationToRun; }
        }

        #endregion
    }

    /// <summary>
    /// List of the parameters necessary to create AttachDeviceProcedure
    /// </summary>
    internal class AttachDeviceProcedureParms : ProcedureParams
    {
        // Device to communicate with.
        private FxMasterDevice _Device = null;
        /// <summary>
        /// The pass-through device that the master device will attach; the detach parameters hold
        /// the same kind of device.
        /// </summary>
        private IPassThroughDevice _DeviceToAttach = null;


        /// <summary>
        /// List of the parameters necessary to create AttachDeviceProcedure
        /// </summary>
        /// <param name="Device">target Device</param>
        public AttachDeviceProcedureParms(FxMasterDevice Device, IPassThroughDevice DeviceToAttach)
        {
            _Device = Device;
            _DeviceToAttach = DeviceToAttach;
        }
        public AttachDeviceProcedureParms(FxMasterDevice Device, IPassThroughDevice DeviceToAttach, int TimeOut, int NumberOfRetries)
            : base(TimeOut, NumberOfRetries)
        {
            _Device = Device;
            _DeviceToAttach = DeviceToAttach;
        }

        #region Public methods

        public FxMasterDevice Device
        {
            get { return _Device; }
        }
        public IPassThroughDevice DeviceToAttach
        {
            get { return _DeviceToAttach; }
        }

        #endregion
    }

    /// <summary>
    /// List of the parameters necessary to create DetachDeviceProcedure
    /// </summary>
    internal class DetachDeviceProcedureParms : ProcedureParams
    {
        // Device to communicate with.
        private FxMasterDevice _Device = null;
        private IPassThroughDevice _DeviceToDetach = null;


        /// <summary>
        /// List of the parameters necessary to create DetachDeviceProcedure
        /// </summary>
        /// <param name="Device">target Device</param>
        public DetachDeviceProcedureParms(FxMasterDevice Device, IPassThroughDevice DeviceToDetach)
        {
            _Device = Device;
            _DeviceToDetach = DeviceToDetach;
        }
        public DetachDeviceProcedureParms(FxMasterDevice Device, IPassThroughDevice DeviceToDetach, int TimeOut, int NumberOfRetries)
            : base(TimeOut, NumberOfRetries)
        {
            _Device = Device;
            _DeviceToDetach = DeviceToDetach;
        }

        #region Public methods

        public FxMasterDevice Device
        {
            get { return _Device; }
        }
        public IPassThroughDevice DeviceToDetach
        {
            get { return _DeviceToDetach; }
        }

        #endregion
    }


    /// <summary>
    /// Parameters for TrendUploadProcedure creation.
    /// </summary>
    internal class TrendUploadProcedureParms : ProcedureParams
    {
        // Device to communicate with.
        private FxDevice _Device = null;
        /// <summary>
        /// Where the uploaded trend data is written; it is stored as given, without checks.
        /// </summary>
        private string _DestinationPath = null;
        /// <summary>
        /// When true, the upload request is also asked to clear the trend buffer on the device.
        /// </summary>
        private bool _ClearBufferEnabled;


        /// <summary>
        /// List of the parameters necessary to create TrendUploadProcedure
        /// </summary>
        /// <param name="Device">target Device</param>
        public TrendUploadProcedureParms(FxDevice Device, string DestinationPath, bool ClearBufferEnabled)
        {
            _Device = Device;
            _DestinationPath = DestinationPath;
            _ClearBufferEnabled = ClearBufferEnabled;
        }
        public TrendUploadProcedureParms(FxDevice Device, string DestinationPath, bool ClearBufferEnabled, int TimeOut, int NumberOfRetries)
            : base(TimeOut, NumberOfRetries)
        {
            _Device = Device;
            _DestinationPath = DestinationPath;
            _ClearBufferEnabled = ClearBufferEnabled;
        }

        #region Public methods

        public FxDevice Device
        {
            get { return _Device; }
        }
        public string DestinationPath
        {
            get { return _DestinationPath; }
        }
        public bool ClearBufferEnabled
        {
            get { return _ClearBufferEnabled; }
        }

        #endregion
    }
}
