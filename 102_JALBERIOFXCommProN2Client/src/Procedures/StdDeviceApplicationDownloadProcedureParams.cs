/*
 * Builds the argument objects that ApplicationDownloadProcedure.Begin receives through
 * DoWorkEventArgs.Argument. The standard class resolves the application start address and
 * completion timeout from the device's FamilyID and wraps them together with the application byte
 * stream; the low-device subclass reuses that and adds the display start address, timeout and
 * stream. Because LowDeviceApplicationDownloadProcedureParams derives from the standard class, an
 * instance of it also passes an is check for the standard type. Begin therefore tests for the low
 * type first; reversing those tests would send low devices down the standard path without their
 * display data.
 */
using JALBERIO.FXCommProN2.Server;


namespace JALBERIO.FXCommProN2.Client.Procedures
{
    internal class StdDeviceApplicationDownloadProcedureParams : ProcedureParams
    {
        private FxDevice                   _Device;
        /// <summary>
        /// Built with the three-argument ApplicationDownloadDeviceInfo constructor, so
        /// InterBlockTimeOut is 30 for every instance and Begin passes 30 to
        /// StandardDeviceDownload.
        /// </summary>
        private ApplicationDownloadDeviceInfo _AppDwnDeviceInfo;

        /// <summary>
        /// With no timeout given, ProcedureParams supplies 25 and 3 retries.
        /// </summary>
        public StdDeviceApplicationDownloadProcedureParams(FxDevice Device, byte[] ApplicationByteStream) : base()
        {
            // Keep the passed values
            _Device               = Device;

            Utils.GetResxRecordLength(Device.FamilyID);

            int AppStartAddress   = Utils.GetResxApplicationStartAddress(Device.FamilyID);
            Utils.GetResxApplicationStopAddress(Device.FamilyID);
            int AppOperTimeout    = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameters in a specific object
            _AppDwnDeviceInfo = new ApplicationDownloadDeviceInfo(AppStartAddress, AppOperTimeout, ApplicationByteStream);
        }

        /// <summary>
        /// This timeout is stored by ProcedureParams and read back through DownloadTimeout; it is
        /// separate from the OperationCompleteTimeOut taken from the family resources.
        /// </summary>
        public StdDeviceApplicationDownloadProcedureParams(FxDevice Device, byte[] ApplicationByteStream, int TimeOut) : base(TimeOut)
        {
            // Keep the passed values
            _Device = Device;

            Utils.GetResxRecordLength(Device.FamilyID);

            int AppStartAddress = Utils.GetResxApplicationStartAddress(Device.FamilyID);
            Utils.GetResxApplicationStopAddress(Device.FamilyID);
            int AppOperTimeout = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameters in a specific object
            _AppDwnDeviceInfo = new ApplicationDownloadDeviceInfo(AppStartAddress, AppOperTimeout, ApplicationByteStream);
        }

        public StdDeviceApplicationDownloadProcedureParams(FxDevice Device, byte[] ApplicationByteStream, int TimeOut, int NumberOfRetries) : base(TimeOut, NumberOfRetries)
        {
            // Keep the passed values
            _Device = Device;

            Utils.GetResxRecordLength(Device.FamilyID);

            int AppStartAddress = Utils.GetResxApplicationStartAddress(Device.FamilyID);
            Utils.GetResxApplicationStopAddress(Device.FamilyID);
            int AppOperTimeout = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameters in a specific object
            _AppDwnDeviceInfo = new ApplicationDownloadDeviceInfo(AppStartAddress, AppOperTimeout, ApplicationByteStream);
        }

        /// <summary>
        /// Begin reads NetworkStatus from this device; if it is not Online, no download runs, the
        /// exit code stays DeviceHasNoReplied, and DeviceOfflineEvent is raised.
        /// </summary>
        public FxDevice Device
        {
            get
            {
                return (_Device);
            }
        }

        public ApplicationDownloadDeviceInfo AppDwnDeviceInfo
        {
            get
            {
                return (_AppDwnDeviceInfo);
            }
        }
        
        public int DownloadTimeout
        {
            get
            {
                return (_timeout);
            }
        }
    }

    /// <summary>
    /// For low devices Begin passes both this display info and the inherited application info to
    /// LowDeviceDownload, but only the application OperationCompleteTimeOut sets the later restart
    /// wait.
    /// </summary>
    internal class LowDeviceApplicationDownloadProcedureParams : StdDeviceApplicationDownloadProcedureParams
    {
        private DisplayDownloadDeviceInfo   _DpyDwnDeviceInfo;

        /// <summary>
        /// Calls the standard base without a timeout, so this form also gets 25 and 3 retries
        /// before the display values are added.
        /// </summary>
        public LowDeviceApplicationDownloadProcedureParams(FxDevice Device, byte[] ApplicationByteStream, byte[] DisplayByteStream) : base(Device, ApplicationByteStream)
        {
            Utils.GetResxRecordLength(Device.FamilyID);
            
            int DpyStartAddress   = Utils.GetResxDisplayStartAddress(Device.FamilyID);
            Utils.GetResxDisplayStopAddress(Device.FamilyID);
            int DpyOperTimeout    = Utils.GetResxDisplayOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameters in a specific object
            _DpyDwnDeviceInfo = new DisplayDownloadDeviceInfo(DpyStartAddress, DpyOperTimeout, DisplayByteStream);
        }

        public LowDeviceApplicationDownloadProcedureParams(FxDevice Device, byte[] ApplicationByteStream, byte[] DisplayByteStream, int TimeOut)
            : base(Device, ApplicationByteStream, TimeOut)
        {
            Utils.GetResxRecordLength(Device.FamilyID);
            
            int DpyStartAddress   = Utils.GetResxDisplayStartAddress(Device.FamilyID);
            Utils.GetResxDisplayStopAddress(Device.FamilyID);
            int DpyOperTimeout    = Utils.GetResxDisplayOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameters in a specific object
            _DpyDwnDeviceInfo = new DisplayDownloadDeviceInfo(DpyStartAddress, DpyOperTimeout, DisplayByteStream);
        }

        public LowDeviceApplicationDownloadProcedureParams(FxDevice Device, byte[] ApplicationByteStream, byte[] DisplayByteStream, int TimeOut, int NumberOfRetries)
            : base(Device, ApplicationByteStream, TimeOut, NumberOfRetries)
        {
            Utils.GetResxRecordLength(Device.FamilyID);
            
            int DpyStartAddress   = Utils.GetResxDisplayStartAddress(Device.FamilyID);
            Utils.GetResxDisplayStopAddress(Device.FamilyID);
            int DpyOperTimeout    = Utils.GetResxDisplayOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameters in a specific object
            _DpyDwnDeviceInfo = new DisplayDownloadDeviceInfo(DpyStartAddress, DpyOperTimeout, DisplayByteStream);
        }

        /// <summary>
        /// Holds the display start record, completion timeout and stream; Begin casts its
        /// StartRecord to ushort just like the application one.
        /// </summary>
        public DisplayDownloadDeviceInfo DpyDwnDeviceInfo
        {
            get
            {
                return (_DpyDwnDeviceInfo);
            }
        }
    }
}
