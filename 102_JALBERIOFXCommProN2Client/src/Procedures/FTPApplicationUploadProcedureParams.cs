using JALBERIO.FXCommProN2.Server;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Arguments for reading a file back from a device. Unlike the download classes, this one keeps
    /// the record length the upload needs.
    /// </summary>
    internal class FTPApplicationUploadProcedureParams : ProcedureParams
    {
        private FxDevice _Device;
        private eJalberioFileTypeID _FileToUpload;
        private ApplicationDeviceInfo _ApplicationUploadDeviceInfo;
        private string  _FileName;

        // Record length required by the operation
        private int     _recordLength;

        public FTPApplicationUploadProcedureParams(FxDevice Device, string FileName, eJalberioFileTypeID FileID) : base()
        {
            // Keep the passed values
            _Device = Device;
            _FileToUpload = FileID;

            // Keep the Record Length as the operation requires it
            _recordLength = Utils.GetResxRecordLength(Device.FamilyID);

            int AppStartAddress = Utils.GetResxApplicationStartAddress(Device.FamilyID);
            int AppOperTimeout = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameter in a specific object
            _ApplicationUploadDeviceInfo = new ApplicationDeviceInfo(AppStartAddress, AppOperTimeout);
            _FileName = FileName;
        }

        public FTPApplicationUploadProcedureParams(FxDevice Device, string FileName, eJalberioFileTypeID FileID, int TimeOut) : base(TimeOut)
        {
            // Keep the passed values
            _Device = Device;
            _FileToUpload = FileID;

            // Keep the Record Length as the operation requires it
            _recordLength = Utils.GetResxRecordLength(Device.FamilyID);

            int AppStartAddress = Utils.GetResxApplicationStartAddress(Device.FamilyID);
            int AppOperTimeout  = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameter in a specific object
            _ApplicationUploadDeviceInfo = new ApplicationDeviceInfo(AppStartAddress, AppOperTimeout);
            _FileName = FileName;
        }

        public FTPApplicationUploadProcedureParams(FxDevice Device, string FileName, eJalberioFileTypeID FileID, int TimeOut, int NumberOfRetries) : base(TimeOut, NumberOfRetries)
        {
            // Keep the passed values
            _Device = Device;
            _FileToUpload = FileID;

            // Keep the Record Length as the operation requires it
            _recordLength = Utils.GetResxRecordLength(Device.FamilyID);

            int AppStartAddress = Utils.GetResxApplicationStartAddress(Device.FamilyID);
            int AppOperTimeout  = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameter in a specific object
            _ApplicationUploadDeviceInfo = new ApplicationDeviceInfo(AppStartAddress, AppOperTimeout);
            _FileName = FileName;
        }

        /// <summary>
        /// Returns the base time-out given to the constructor, in seconds. The default is 25.
        /// </summary>
        public int DownloadTimeout
        {
            get { return (_timeout); }
        }

        public FxDevice Device
        {
            get { return (_Device); }
        }

        public ApplicationDeviceInfo ApplicationUploadDeviceInfo
        {
            get { return (_ApplicationUploadDeviceInfo); }
        }

        public string FileName
        {
            get { return  _FileName; }
        }

        public eJalberioFileTypeID FileToUpload
        {
            get { return (_FileToUpload); }
        }

        public int RecordLength
        {
            get { return (_recordLength); }
        }
    }
}
