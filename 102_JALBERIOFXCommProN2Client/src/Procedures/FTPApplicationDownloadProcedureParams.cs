/*
 * Bundles what an FTP-based application download needs: the target device, the application byte
 * stream, and a list of further streams tagged by file type. The three constructors differ only in
 * what they pass to ProcedureParams: with no arguments it uses a 25 timeout and 3 retries, with a
 * timeout alone it keeps 3 retries, and with both it sets both. Each constructor looks up the
 * application start address and completion timeout for the device's FamilyID and stores them in an
 * ApplicationDeviceInfo, which, unlike the standard download parameters, carries no byte stream.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    internal class FTPApplicationDownloadProcedureParams : ProcedureParams
    {
        private FxDevice _Device;
        private ApplicationDeviceInfo _ApplicationDownloadDeviceInfo;
        
        private byte[] _ApplicationByteStream;
        private List<KeyValuePair<eJalberioFileTypeID, byte[]>> _StreamsToDownload;

        /// <summary>
        /// A null Device fails with a NullReferenceException at the first FamilyID lookup, so no
        /// object is returned.
        /// </summary>
        public FTPApplicationDownloadProcedureParams(FxDevice Device, byte[] ApplicationByteStream,
                                                     List<KeyValuePair<eJalberioFileTypeID, byte[]>> ListOfStreamsToDownload) : base()
        {
            // Keep the passed values
            _Device       = Device;

            Utils.GetResxRecordLength(Device.FamilyID);

            int AppStartAddress   = Utils.GetResxApplicationStartAddress(Device.FamilyID);
            Utils.GetResxApplicationStopAddress(Device.FamilyID);
            int AppOperTimeout    = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameter in a specific object
            _ApplicationDownloadDeviceInfo = new ApplicationDeviceInfo(AppStartAddress, AppOperTimeout);

            _ApplicationByteStream = ApplicationByteStream;
            _StreamsToDownload = ListOfStreamsToDownload;
        }

        /// <summary>
        /// The timeout goes to ProcedureParams while retries stay at 3; the family lookups match
        /// the other constructors.
        /// </summary>
        public FTPApplicationDownloadProcedureParams(FxDevice Device, byte[] ApplicationByteStream,
                                                     List<KeyValuePair<eJalberioFileTypeID, byte[]>> ListOfStreamsToDownload, int TimeOut) : base(TimeOut)
        {
            // Keep the passed values
            _Device       = Device;

            Utils.GetResxRecordLength(Device.FamilyID);

            int AppStartAddress   = Utils.GetResxApplicationStartAddress(Device.FamilyID);
            Utils.GetResxApplicationStopAddress(Device.FamilyID);
            int AppOperTimeout    = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameter in a specific object
            _ApplicationDownloadDeviceInfo = new ApplicationDeviceInfo(AppStartAddress, AppOperTimeout);

            _ApplicationByteStream = ApplicationByteStream;
            _StreamsToDownload = ListOfStreamsToDownload;
        }

        public FTPApplicationDownloadProcedureParams(FxDevice Device, byte[] ApplicationByteStream, 
                                                     List<KeyValuePair<eJalberioFileTypeID, byte[]>> ListOfStreamsToDownload, int TimeOut, int NumberOfRetries) : base(TimeOut, NumberOfRetries)
        {
            // Keep the passed values
            _Device       = Device;

            Utils.GetResxRecordLength(Device.FamilyID);

            int AppStartAddress   = Utils.GetResxApplicationStartAddress(Device.FamilyID);
            Utils.GetResxApplicationStopAddress(Device.FamilyID);
            int AppOperTimeout    = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            // Keep the application related parameter in a specific object
            _ApplicationDownloadDeviceInfo = new ApplicationDeviceInfo(AppStartAddress, AppOperTimeout);

            _ApplicationByteStream = ApplicationByteStream;
            _StreamsToDownload = ListOfStreamsToDownload;
        }

        /// <summary>
        /// Shares its backing field with the inherited Timeout, so a value set through Timeout
        /// after construction is what this returns.
        /// </summary>
        public int DownloadTimeout
        {
            get { return (_timeout); }
        }

        public FxDevice FXDevice
        {
            get { return (_Device); }
        }

        public ApplicationDeviceInfo ApplicationDownloadDeviceInfo
        {
            get { return (_ApplicationDownloadDeviceInfo); }
        }

        /// <summary>
        /// Kept apart from ApplicationDownloadDeviceInfo, because ApplicationDeviceInfo has no
        /// stream field.
        /// </summary>
        public byte[] ApplicationByteStream
        {
            get { return (_ApplicationByteStream); }
        }

        /// <summary>
        /// Each entry pairs an eJalberioFileTypeID with the bytes to send for it; the caller's list
        /// is kept by reference, so items added to it later also appear here.
        /// </summary>
        public List<KeyValuePair<eJalberioFileTypeID, byte[]>> StreamsToDownload
        {
            get { return (_StreamsToDownload); }
        }
    }
}
