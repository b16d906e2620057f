/*
 * Holds the addresses and timeouts that the download procedure reads from its parameter objects.
 * DeviceInfo carries a start record and a completion timeout, ApplicationDeviceInfo adds nothing
 * to it, and the two leaf classes each add either the application or the display byte stream.
 * Every value is fixed at construction and exposed read-only.
 */
namespace JALBERIO.FXCommProN2.Client.Procedures
{
    internal class DeviceInfo
    {
        private int _StartRecord;
        private int _OperationCompleteTimeOut;

        // Default constructor so all derived classes could use it....
        public DeviceInfo(int StartRecord, int OperationCompleteTimeOut)
        {
            _StartRecord = StartRecord;
            _OperationCompleteTimeOut = OperationCompleteTimeOut;
        }

        /// <summary>
        /// Begin casts this to ushort before passing it to DownloadHelper, so a value above 65535
        /// wraps; 70000 arrives as 4464.
        /// </summary>
        public int StartRecord
        {
            get { return (this._StartRecord); }
        }

        /// <summary>
        /// Treated as seconds for the application info: Begin hands it to StartProtectionTimer,
        /// which multiplies by 1000, so 20 becomes a 20000 ms wait for the device to restart.
        /// </summary>
        public int OperationCompleteTimeOut
        {
            get { return (this._OperationCompleteTimeOut); }
        }
    }

    internal class ApplicationDeviceInfo : DeviceInfo
    {
        public ApplicationDeviceInfo(int StartRecord, int OperationCompleteTimeOut) : 
                                                            base(StartRecord, OperationCompleteTimeOut)
        {
        }
    }

    internal class ApplicationDownloadDeviceInfo : ApplicationDeviceInfo
    {
        private int    _InterBlockTimeOut;
        private byte[] _AppByteStream;

        // Constructor method
        public ApplicationDownloadDeviceInfo(int StartRecord, int OperationCompleteTimeOut, int DownloadBlockSize,
                                             int InterBlockTimeOut, byte[] ByteStream) : 
                                                            base(StartRecord, OperationCompleteTimeOut)
        {
            _InterBlockTimeOut = InterBlockTimeOut;
            _AppByteStream     = ByteStream;
        }

        // Constructor method
        public ApplicationDownloadDeviceInfo(int StartRecord, int OperationCompleteTimeOut, byte[] ByteStream) :
                                                            base(StartRecord, OperationCompleteTimeOut)
        {
            // We are using the same value on every device type, so don't bother ourselves
            // in looking for it. And after that, keep the passed data...
            _InterBlockTimeOut = 30;

            _AppByteStream     = ByteStream;
        }

        /// <summary>
        /// Begin passes this only to StandardDeviceDownload; objects built through the
        /// three-argument constructor always report 30.
        /// </summary>
        public int InterBlockTimeOut
        {
            get { return (this._InterBlockTimeOut); }
        }

        /// <summary>
        /// Returns the caller's array itself, not a copy, so any later change to that array is seen
        /// by the download.
        /// </summary>
        public byte[] AppByteStream
        {
            get { return (this._AppByteStream); }
        }
    }

    internal class DisplayDownloadDeviceInfo : ApplicationDeviceInfo
    {
        private byte[] _DpyByteStream;

        // Constructor method
        public DisplayDownloadDeviceInfo(int StartRecord, int OperationCompleteTimeOut, byte[] ByteStream) : 
                                                            base(StartRecord, OperationCompleteTimeOut)
        {
            _DpyByteStream     = ByteStream;
        }

        public byte[] DpyByteStream
        {
            get { return (this._DpyByteStream); }
        }
    }
}
