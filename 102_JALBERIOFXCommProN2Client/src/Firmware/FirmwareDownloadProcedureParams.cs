/*
 * Packages the inputs of a firmware download: a device plus a file description holding either one
 * file name with its boot-protection flag or a list of typed selected files. Both parameter
 * constructors look up the operation-complete timeout from the device's family ID and pass it to
 * the file description.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware
{
    using System.Collections.Generic;

    using JALBERIO.FXCommProN2.Client;
	using JALBERIO.FXCommProN2.Client.Procedures;

	internal class FirmwareDownloadProcedureParams : ProcedureParams
	{
		private FxDevice                _Device;
		private FirmwareDownloadDeviceInfo     _FwDwnDeviceInfo;
		
        /// <summary>
        /// Single-file form. Device must not be null, since its FamilyID is read for the timeout.
        /// </summary>
        public FirmwareDownloadProcedureParams(FxDevice Device, string FileFirmware, bool BootProtected)
        {
            _Device = Device;

            // take the min time to wait.
            int timeout = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            _FwDwnDeviceInfo = new FirmwareDownloadDeviceInfo(timeout, FileFirmware, BootProtected);
        }

        /// <summary>
        /// List form. The list is stored as given, and FirmwareDownloadDeviceInfo's getters read
        /// only its first entry.
        /// </summary>
        public FirmwareDownloadProcedureParams(FxDevice Device, List<KeyValuePair<eJalberioFileTypeID, sSelectedFile>> fileList)
		{
			_Device = Device;

            // take the min time to wait.
            int timeout = Utils.GetResxApplicationOperationCompleteTimeout(Device.FamilyID);

            _FwDwnDeviceInfo = new FirmwareDownloadDeviceInfo(timeout, fileList);
		}

		public FxDevice Device
		{
			get 
            {
                return _Device;
            }
		}

        public FirmwareDownloadDeviceInfo FwDwnDeviceInfo
		{
			get 
            { 
                return _FwDwnDeviceInfo; 
            } 
		}

        public int DownloadTimeout
        {
            get { return base._timeout; }
        }
    }

	#region [Firmware information classes]
	internal class FirmwareDeviceInfo : DeviceInfo
	{
		/// <summary>
		/// Passes 0 as the first DeviceInfo argument for every firmware info, with the caller's
		/// timeout as the second.
		/// </summary>
		public FirmwareDeviceInfo(int OperationCompleteTimeOut) : base(0, OperationCompleteTimeOut) 
		{
		}
	}

	internal class FirmwareDownloadDeviceInfo : FirmwareDeviceInfo
	{
		/// <summary>
		/// Fixed at 30 with no setter, so every instance reports the same value.
		/// </summary>
		private int _InterBlockTimeOut = 30;

        private bool _BootProtected;

        private List<KeyValuePair<eJalberioFileTypeID, sSelectedFile>> _FileList;

        private bool _SingleFile = true;

        /// <summary>
        /// Empty marks list mode: BootProtected and FileFirmware test this field to choose between
        /// it and the list.
        /// </summary>
        private string _FileFirmware = string.Empty;

        /// <summary>
        /// A non-empty file name is needed here, because with an empty one the getters turn to
        /// _FileList, which this constructor leaves null.
        /// </summary>
        public FirmwareDownloadDeviceInfo(int OperationCompleteTimeOut, string FileFirmware, bool bootProtected)
            : base(OperationCompleteTimeOut)
        {
            _FileFirmware = FileFirmware;
            _BootProtected = bootProtected;
        }

        public FirmwareDownloadDeviceInfo(int OperationCompleteTimeOut, List<KeyValuePair<eJalberioFileTypeID, sSelectedFile>> fileList)
            : base(OperationCompleteTimeOut)
		{
            _FileList = fileList;
            _SingleFile = false;
		}

		public int InterBlockTimeOut
		{
			get { return _InterBlockTimeOut; }
		}

        public bool BootProtected
        {
            get
            {
                // Example: in list mode with entries A then B, this returns A's flag. An empty
                // list throws ArgumentOutOfRangeException at index 0.
                return (_FileFirmware == string.Empty ? _FileList[0].Value.bootProtected : _BootProtected);
            }
        }

		public string FileFirmware
		{
			get 
			{
                return (_FileFirmware == string.Empty ? _FileList[0].Value.fileName : _FileFirmware); 
			}
		}
	}

	internal class DisplayFirmwareDownloadDeviceInfo : FirmwareDeviceInfo
	{
		string _fileFirmware;

        public DisplayFirmwareDownloadDeviceInfo(int StartRecord, int OperationCompleteTimeOut, string fileFirmware)
			: base(OperationCompleteTimeOut)
		{
			_fileFirmware = fileFirmware;
		}

		public string FileFirmware
		{ get { return _fileFirmware; } }
	}

	#endregion
}
