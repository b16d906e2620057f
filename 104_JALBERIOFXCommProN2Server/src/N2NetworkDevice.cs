using System;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Server
{
    /// <summary>
    /// Representa un dispositivo de la red, un dispositivo N2 es identificado por su dirección en la red.
    /// </summary>
    public class N2NetworkDevice : IN2NetworkDevice
    {
        /// <summary>
        /// Main processor Firmware version.
        /// </summary>
        public const ushort FW_VERSION = 65533;

        /// <summary>
        /// Main processor Firmware version, minor version.
        /// </summary>
        public const ushort FW_BUILD_NUMBER_VERSION = 65529;

        /// <summary>
        /// Supported operations.
        /// </summary>
        public const ushort SUPPORTED_OPERATION = 65527;
	
	    /// <summary>
	    /// Board identification record.
	    /// </summary>
	    private const ushort BOARD_ID = 65534;

        /// <summary>
        /// Board ID length for command 65534
        /// </summary>
        private const ushort BOARD_ID_MSG_LEN = 14;

        /// <summary>
        /// Main processor Firmware version length for command 65533
        /// </summary>
        private const ushort FW_VERSION_MSG_LEN = 2;

        /// <summary>
        /// Firmware supported operation length for command 65527
        /// </summary>
        private const ushort FW_SUPPORTED_OPERATION_MSG_LEN = 2;

	    /// <summary>
	    /// Vendor Id for JALBERIO
	    /// </summary>
	    private const byte JC_VENDOR_ID = 0x10;

        /// <summary>
        /// Bits set in a driver result that signal an N2 error.
        /// </summary>
        private const int N2_ERROR_MASK = -1610612736;

        /// <summary>
        /// Driver result that signals a denied permission.
        /// </summary>
        private const int N2_PERMISSION_DENIED = -1073741816;

        private const string STR_DEVICE_DISPOSE = "N2NetworkDevice";

        /// <summary>
        /// Indicate whether the object instance has been disposed.
        /// </summary>
        private bool bDisposed = false;

        /// <summary>
        /// Reference to the network driver associated with the device.
        /// </summary>
        private Interfaces.IN2NetworkDriver _driver = null;

        /// <summary>
        /// Handle to the open communication interface on the device.
        /// </summary>
        private int _interfaceHandle;

        /// <summary>
        /// Address of the device on the network.
        /// </summary>
        private byte _n2Address;

        /// <summary>
        /// Status information for the device on the network 
        /// </summary>
        private N2DeviceStatus _status;

        /// <summary>
        /// The device's family identfier assigned to it at manufacturing.
        /// </summary>
        private ushort _familyID;

        /// <summary>
        /// The device's customer identfier assigned to it at manufacturing.
        /// </summary>
        private ushort _customerID;

        /// <summary>
        /// Raw bytes of the supported operations of the device.
        /// </summary>
        private byte[] _rawSupportedOperation;

        /// <summary>
        /// Raw bytes of the firmware version of the device.
        /// </summary>
        private byte[] _fwVersionStream;

        /// <summary>
        /// Name string associated with the device
        /// </summary>
        private string _name;

        /// <summary>
        /// Device is either an FX device or legacy N2 device
        /// </summary>
        private bool _isFxDevice;

        /// <summary>
        /// Vendor Identification for the device
        /// </summary>
        private byte _VendorID;

        /// <summary>
        /// HexProtocol is supported.
        /// </summary>
        private bool _hexProtocolSupported;
        
        /// <summary>
        /// Buffer length of the device (used for FX devices that can accept messages larger than 255 bytes).
        /// </summary>
        private eBufferLength _CurrentBufferLength = eBufferLength.BufferLength_32;

        /// <summary>
        /// Initialize a new instance o the N2NetworkDevice
        /// </summary>
        /// <param name="driver"></param>
        /// <param name="interfaceHandle"></param>
        /// <param name="n2Address"></param>
        /// <param name="VendorID">
        /// Vendor ID of device. If Vendor ID is not 0x10, the device is assumed to be not FX device ie TEC Device.
        /// </param>
        public N2NetworkDevice(Interfaces.IN2NetworkDriver driver, Common.Types.ITypeBuilder typeBuilder,
            Int32 interfaceHandle, byte n2Address, int VendorID) 
        {
            // Unless told otherwise, construction queries the device over the network to learn its
            // IDs and firmware.
            _N2NetworkDevice(driver, typeBuilder, interfaceHandle, n2Address, VendorID, false);
        }
        /// <summary>
        /// Initialize a new instance o the N2NetworkDevice
        /// </summary>
        /// <param name="driver"></param>
        /// <param name="interfaceHandle"></param>
        /// <param name="n2Address"></param>
        /// <param name="VendorID">
        /// Vendor ID of device. If Vendor ID is not 0x10, the device is assumed to be not FX device ie TEC Device.
        /// </param>
        /// <param name="withoutSerialBoardRead">
        /// Do not read the serial number and other information to determine if this is an FX device or not.
        /// This should be set by the scanner if it knows ahead of time that the device is FX or not (e.g. if serial number not supported).
        /// </param>
        public N2NetworkDevice(Interfaces.IN2NetworkDriver driver, Common.Types.ITypeBuilder typeBuilder,
            Int32 interfaceHandle, byte n2Address, int VendorID, bool withoutSerialBoardRead) 
        {
            // Passing true for withoutSerialBoardRead skips all network traffic and marks the
            // device as FX.
            _N2NetworkDevice(driver, typeBuilder, interfaceHandle, n2Address, VendorID, withoutSerialBoardRead);
        }
        public N2NetworkDevice(
            Interfaces.IN2NetworkDriver driver,
            Common.Types.ITypeBuilder typeBuilder,
            Int32 interfaceHandle,
            byte n2Address,
            string name,
            ushort familyId,
            byte[] fwVersion,
            ushort customerId,
            bool isFxDevice,
            bool hexProtocolSupported,
            byte[] supportedOperation
        )
        {
            // Builds the device from values already known, with no network traffic. The vendor is
            // always set to the JALBERIO vendor ID, whatever the origin of the data.
            if (driver == null)
                throw new ApplicationException("A valid IN2NetworkDriver reference is required");
            _interfaceHandle = interfaceHandle;
            _driver = driver;
            _n2Address = n2Address;
            Name = name;
            bDisposed = false;
            _VendorID = JC_VENDOR_ID;
            _familyID = familyId;
            _fwVersionStream = fwVersion;
            _customerID = customerId;
            _isFxDevice = isFxDevice;
            _hexProtocolSupported = hexProtocolSupported;
            _rawSupportedOperation = supportedOperation;
        }

        /// <summary>
        /// Initialize a new instance o the N2NetworkDevice
        /// </summary>
        /// <param name="driver"></param>
        /// <param name="interfaceHandle"></param>
        /// <param name="n2Address"></param>
        /// <param name="VendorID">
        /// Vendor ID of device. If Vendor ID is not 0x10, the device is assumed to be not FX device ie TEC Device.
        /// </param>
        /// <param name="withoutSerialBoardRead">
        /// Do not read the serial number and other information to determine if this is an FX device or not.
        /// This should be set by the scanner if it knows ahead of time that the device is FX or not (e.g. if serial number not supported).
        /// </param>
        private void _N2NetworkDevice(Interfaces.IN2NetworkDriver driver, Common.Types.ITypeBuilder typeBuilder, 
            Int32 interfaceHandle, byte n2Address, int VendorID, bool withoutSerialBoardRead) 
        {
            if (driver == null)
                throw new ApplicationException("A valid IN2NetworkDriver reference is required");
            _interfaceHandle = interfaceHandle;
            _driver = driver;
            _n2Address = n2Address;
            // The default name is the decimal address, for example "Device (12)".
            Name = "Device (" + n2Address.ToString() + ")";
            bDisposed = false;
            // Only the low 8 bits of VendorID are kept.
            _VendorID = (byte) VendorID;
            if (withoutSerialBoardRead)
            {
                // The FX flag is assumed true here, and family, customer and firmware are left
                // unset.
                _isFxDevice = true;            
            }
            else
            {
            _isFxDevice = GetIDs();
        }
        }

        /// <summary>
        /// Method responsable for refrech the firmware number of the device associated
        /// </summary>
        public void ReSetFwVersion()
        {
            // Re-reads the IDs and firmware and replaces the FX flag with the result.
            _isFxDevice = GetIDs();
        }

        /// <summary>
        /// Attempt to get the family, customer, and firmware identfiers from the device
        /// </summary>
        /// <returns>true if the device stays that it as an FX device</returns>
        private bool GetIDs() 
        {	
		    // Returns true only when both the board record and the firmware record read back with
		    // the expected lengths, and only for the JALBERIO vendor ID.
		    bool bRetVal = false;
		    // Family ID and supported operations are cleared first, so a failed read leaves them
		    // at 0 and null. Customer ID and firmware stream are not reset here.
		    _familyID = 0;
            _rawSupportedOperation = null;

            byte[] value;
            bool bLastRecord;

		    if (_VendorID == JC_VENDOR_ID) 
		    {	
			    int ret = _driver.UploadRecord(_interfaceHandle, 
				    _n2Address, BOARD_ID, out value, out bLastRecord);
			    if(ret == 0) 
			    {
				    // A board record of 14 to 18 bytes is accepted; any other length leaves the
				    // device non-FX.
				    if((value.Length >= BOARD_ID_MSG_LEN) && 
					    (value.Length <= (BOARD_ID_MSG_LEN + 4))) 
				    {
					    // Family and customer IDs are big-endian pairs at bytes 6-7 and 8-9. For
					    // example, 0x02, 0x10 gives 528.
					    _familyID = (ushort) (((value[6] & 0xFF) << 8) + (value[7] & 0xFF));
					    _customerID = (ushort) (((value[8] & 0xFF) << 8) + (value[9] & 0xFF));
					    ret = _driver.UploadRecord(_interfaceHandle, 
						    _n2Address, FW_VERSION, out value, out bLastRecord);
					    // The main firmware record must be exactly 2 bytes.
					    if((ret == 0) && (value.Length == FW_VERSION_MSG_LEN)) 
					    {
						    _fwVersionStream = value;
							// The build number must be appended before the result is set. The
							// family ID read just above decides whether that command is sent.
							_readNewFwVersion();
						    bRetVal = true;
						    // A failed supported-operations read does not change the FX result.
						    _readSupportedOperation();
					    }
				    }						    
			    }			    
		    }
		    return bRetVal;
        }       

        /// <summary>
        /// Method responsable for read the supported operation
        /// </summary>
        private void _readSupportedOperation()
        {
            try
            {
                byte[] value;
                bool bLastRecord;

                // Families listed in _DeviceSupportsThisCommand are never asked for this record
                // and keep a null stream.
                if (_DeviceSupportsThisCommand(_familyID))
                {
                    int ret = _driver.UploadRecord(
                            _interfaceHandle,
                            _n2Address,
                            SUPPORTED_OPERATION,
                            out  value,
                            out bLastRecord);

                    if ((ret == 0) && (value.Length == FW_SUPPORTED_OPERATION_MSG_LEN))
                    {
                        // Only a 2-byte answer is stored. Any other length leaves the stream null,
                        // so SupportedOperation reads 0.
                        _rawSupportedOperation = value;
                    }
                }
            }
            catch(WrongParseException)
            {
                // A parse failure leaves two zero bytes: SupportedOperation reads 0 but the stream
                // is non-null.
                _rawSupportedOperation = new byte[FW_SUPPORTED_OPERATION_MSG_LEN];
            }
        }

        /// <summary>
        /// Method responsable for read the firmware version
        /// </summary>
        private void _readNewFwVersion()
        {
            try
            {
                byte[] value;
                bool bLastRecord;

                if (_DeviceSupportsThisCommand(_familyID))
                {
                    int ret = _driver.UploadRecord(
                            _interfaceHandle,
                            _n2Address,
                            FW_BUILD_NUMBER_VERSION,
                            out  value,
                            out bLastRecord);

        		    // device is expected to return 1 or 2 bytes
			        if ((ret == 0) && (_fwVersionStream != null) && ((value.Length == 1) || (value.Length == 2)))
			        {
				        // The 2-byte main version gets one or two build-number bytes appended,
				        // giving 3 or 4 bytes. FwVersion still reads only the first two.
				        int mainLength = Math.Min(_fwVersionStream.Length, (int)FW_VERSION_MSG_LEN);
				        byte[] newFwVersion = new byte[mainLength + value.Length];

				        //copy original (truncated) fw version first
				        System.Array.Copy(_fwVersionStream, newFwVersion, mainLength);
				        // append the minor version bytes
				        System.Array.Copy(value, 0, newFwVersion, mainLength, value.Length);

				        // the stream now contains the minor version as well
				        _fwVersionStream = newFwVersion;
					}	
                }
            }
            catch (WrongParseException)
            {
                throw;
            }
        }


        /// <summary>
        /// Method responsable for determine if device supports this commands
        /// </summary>
        /// <param name="FamilyID"></param>
        /// <returns></returns>
        private bool _DeviceSupportsThisCommand(ushort FamilyID)
        {
            // The listed families do not answer the build-number and supported-operations records.
            // Every other family, including 0, is treated as supporting them.
            switch (FamilyID)
            {
                case 528: //DMCC:
                case 529: //DMC:
                case 530: //AS:
                case 531: //TR:
                case 532: //SVU:
                case 533: //VF:
                case 534: //NAE1: NAE Family/Product ID = 534 as in N1 FAC
                case 535: //NAE2:
                case 536: //TR_PEGASUS:
                case 769: //NCE:
                case 785: //NIE:
                    return false;
                default:
                    return true;
            }
        }
        #region IN2NetworkDevice Members

        #region ApplicationName
        /// <summary>
        /// Name of the N2 application program loaded in to the device.
        /// </summary>
        public string ApplicationName
        {
            get
            {
                if(bDisposed)
                    throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
                // Always throws: the application name cannot be read through this class.
                throw new NotSupportedException("The application name cannot be read from the device");
            }
        }
        #endregion // ApplicationName

        #region PhysicalAddress
        /// <summary>
        /// Physical address of the device on the network, the decimal (string) representation
        /// of its N2 address.
        /// </summary>
        public string PhysicalAddress
        {
            get
            {
                if(bDisposed)
                    throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
                // The decimal text of the N2 address, for example address 5 gives "5".
                return _n2Address.ToString();
            }
        }

        #endregion //PhysicalAddress

        #region Name
        /// <summary>
        /// Name programmed or associated with the device in the device parameterization software, probably assigned 
        /// by the system integrator.
        /// </summary>
        public string Name
        {
            get
            {
                if(bDisposed)
                    throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        #endregion //Name

        #region LogicalAddress
        /// <summary>
        /// Logical Address of a device, for N2 this is the N2 Address of the device, equal to the physical address.
        /// </summary>
        public string LogicalAddress
        {
            get
            {
                if(bDisposed)
                    throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
                return _n2Address.ToString();
            }
        }

        #endregion //LogicalAddress

        #region BeginFirmwareMode
        /// <summary>
        /// Valid only for FX devices. Method is to be called each time before download firmware or sending firmware command
        /// </summary>
        public void BeginFirmwareMode()
        {
            // Does not check the disposed flag; it passes straight to the driver for this
            // interface handle.
            _driver.BeginFirmwareMode(_interfaceHandle);
        }
        #endregion

        #region EndFirmwareMode
        ///<summary>
        /// Valid only for FX devices. Method is to be called each time after download firmware or sending firmware command
        ///</summary>
        public void EndFirmwareMode()
        {
            _driver.EndFirmwareMode(_interfaceHandle);
        }
        #endregion //EndFirmwareMode

        #region BeginUpload
        ///<summary>
        ///Begin operations to read the device database records over the network. 
        ///</summary>
        public bool BeginUpload()
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);

            bool bLast;
            // Any non-zero result is turned into N2Exception carrying that code. On success the
            // driver's last-record flag is returned.
            int res = _driver.UploadRequest(_interfaceHandle, _n2Address, out bLast);
            if(res == 0)
                return bLast;

            // throw the appropriate exception...
            throw new N2Exception(res);
        }
        #endregion //BeginUpload

        #region UploadRecord
        ///<summary>
        ///Upoload (read) the specified record from a device. It is expected that the caller has 
        ///established communication with the device through the BeginUpload method call.
        ///</summary>
        public byte[] UploadRecord(ushort recordID)
        {
            bool bLast;
            return UploadRecord(recordID, out bLast);
        }

        public byte[] UploadRecord(ushort recordID, out bool bLastRecord)
        {
            // With no separate retry identifier, a retry asks for the same record again.
            return UploadRecord(recordID, recordID, out bLastRecord);
        }

        public byte[] UploadRecord(ushort recordID, ushort RetryRecordID, out bool bLastRecord)
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            byte[] data;
            // Any non-zero result throws N2Exception; data is returned only on success.
            int res = _driver.UploadRecord(_interfaceHandle, _n2Address, (int)recordID, (int)RetryRecordID, out data, out bLastRecord);
            if(res == 0)
                return data;

            // throw the appropriate exception...
            throw new N2Exception(res, "Unsupported command");
        }

        #endregion //UploadRecord

        #region EndUpload
        ///<summary>Indicate that upload (read operations) are complete.</summary>
        public bool EndUpload()
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            // Returns false on any non-zero driver result rather than throwing.
            return (_driver.UploadComplete(_interfaceHandle, _n2Address) == 0);
        }
        #endregion //EndUpload

        #region IdentifyDevice
        /// <summary>Wink LED of device, on FX Devices, return serial number family and customer IDs</summary>
        public int IdentifyDevice(out int model, int TimeOut)
        {
            return _driver.IdentifyDevice(_interfaceHandle, _n2Address, out model, TimeOut);
        }
        #endregion


        #region UpdateSupportedOperation
        /// <summary>
        /// Method responsable for forces a read the supported operation
        /// </summary>
        public void UpdateSupportedOperation()
        {
            _readSupportedOperation();
        }       
        #endregion

        #region UpdateNewFwVersion
        /// <summary>
        /// Method responsable for forces a read the fw version
        /// </summary>
        public void UpdateNewFwVersion()
        {
            _readNewFwVersion();
        }      
        #endregion

        #region BeginDownload
        ///<summary>
        ///Begin operations to Load a record into the device. 
        ///</summary>
        public bool BeginDownloadFw()
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);

            // Firmware downloads use sub-command 0x01; ordinary downloads use 0x00.
            return BeginDownload(3, 250, 0x01);
        }

        public bool BeginDownload()
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);

            return BeginDownload(3, 250);
        }

        public bool BeginDownload(int nRetries, int msBeetweenRetries)
        {
            return BeginDownload(nRetries, msBeetweenRetries, 0x00);
        }

        public bool BeginDownload(int nRetries, int msBeetweenRetries, byte subCommand)
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);

            bool bLast;
            int res = _driver.DownloadRequest(_interfaceHandle, _n2Address, subCommand, out bLast);
            if (res == 0)
                return bLast;

            // throw the appropriate exception...
            throw new N2Exception(res);
        }
        #endregion //BeginDownload

        #region DownloadRecord
        ///<summary>
        ///Download (write) the specified record to the device. It is expected that the caller 
        ///has already established communication with the device through the BeginDownload method call.
        ///</summary>
        public void DownloadRecord(ushort recordID, string recordAsAsciiString)
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            //Convert to Bytes the dataAscii String
            byte[] bRecord = AsciiByteConverter.convertAsciiHex2Bytes(recordAsAsciiString);
            //Write value into Instance
            DownloadRecord(recordID, bRecord);

        }
        public void DownloadRecord(ushort recordID, string recordAsAsciiString, bool bLast)
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            //Convert to Bytes the dataAscii String
            byte[] bRecord = AsciiByteConverter.convertAsciiHex2Bytes(recordAsAsciiString);
            //Write value into Instance
            DownloadRecord(recordID, bRecord, bLast);

        }
        public void DownloadRecord(ushort recordID, byte[] record)
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            // Sends the whole array as one record flagged as the last one.
            DownloadRecord(recordID, record, 0, record.Length, true);
        }

        public void DownloadRecord(ushort recordID, byte[] buffer, int offset, int nBytes)
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            DownloadRecord(recordID, buffer, offset, nBytes, true);
        }
        public void DownloadRecord(ushort recordID, byte[] record, bool bLast)
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            DownloadRecord(recordID, record, 0, record.Length, bLast);
        }
        public void DownloadRecord(ushort recordID, byte[] buffer, int offset, int nBytes, bool bLast)
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);

			// The outcome is mapped to exceptions by _parserDownloadRecordResult; 0 is the only
			// success.
			int res = _driver.DownloadRecord(_interfaceHandle, _n2Address, (int)recordID, buffer, offset, nBytes, bLast);
			_parserDownloadRecordResult(res);
        }
		public void DownloadRecord(byte N2CMD, ushort recordID, byte[] record, bool bLast)
		{
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);

			// Same as the other overloads, but the caller chooses the N2 command byte.
			int res = _driver.DownloadRecord(_interfaceHandle, _n2Address, N2CMD, (int)recordID, record, 0, record.Length, bLast);
			_parserDownloadRecordResult(res);
		}
        /// <summary>
        /// Download (write) a record addressed by a custom record identifier.
        /// </summary>
        /// <param name="recordID"></param>
        /// <param name="record"></param>
        /// <param name="bLast"></param>
        /// <param name="lengthType">
        /// This is to set the N2CMD as 0x25 because Database id's larger than 0xF8          
        /// lengthType: Possible values are: 0x00, 0x01, 0x02. 
        ///  0x00 - CommandLengthStandard mode (Command Length max. 255 bytes)
        ///  0x01 - CommandLengthExtendedToggle (toggle the Command Length bit).
        ///  0x02 - CommandLengthAdvanced (Command Length max. 4907 bytes)                
        /// </param>
        public void DownloadCustomRecord(Byte[] recordID, byte[] record, bool bLast, int lengthType)
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            
            // The record ID is passed as raw bytes so identifiers that need the extended command
            // can be addressed.
            int res = _driver.DownloadCustomRecord(_interfaceHandle, 
                _n2Address, recordID, record, 0, record.Length, 
                bLast, lengthType);
            _parserDownloadRecordResult(res);
        }
        /// <summary>
        /// Translate the driver result of a download into an exception when it signals a failure.
        /// </summary>
        /// <param name="res"></param>
        private void _parserDownloadRecordResult(int res)
        {
            if (res == 0)
            {
                return;
            }
            else if (res == (N2_ERROR_MASK | res))
            {
                throw new N2Exception(true, res & 0xFF);
            }
            else if (res == N2_PERMISSION_DENIED)
            {
                throw new N2Exception(false);
            }
            // Any other non-zero result throws IndexOutOfRangeException.
            throw new System.IndexOutOfRangeException();
        }

        #endregion //DownloadRecord

        #region EndDownload
        ///<summary>Indicate that download (write operations) are complete.</summary>
        public bool EndDownload()
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            return (_driver.DownloadComplete(_interfaceHandle, _n2Address) == 0);
        }

        #endregion //EndDownload

        #region SendTimeSynch
        ///<summary>
        ///Send a global time sync message on the LON.
        ///</summary>
        public bool SendTimeSynch()
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            // Returns false on any non-zero driver result rather than throwing.
            return (_driver.SendTimeSynch(_interfaceHandle, _n2Address) == 0);

        }

        #endregion //SendTimeSynch

        #region GetNetworkParameters
        ///<summary>Time value, in milliseconds, the driver will pause between transactions</summary>
        public void GetNetworkParameters(out int TimeOut, out int nRetries)
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            // Timeout and retries are the driver's settings for this interface handle, not per
            // device.
            _driver.GetNetworkParameters(_interfaceHandle, out TimeOut, out nRetries);
        }

        public int GetTimeout()
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            int timeout;
            int retries;
            _driver.GetNetworkParameters(_interfaceHandle, out timeout, out retries);
            return timeout;
        }        
        #endregion //GetNetworkParameters

        #region SetNetworkParameters
        ///<summary>Time value, in milliseconds, the driver will pause between transactions</summary>
        ///<returns>0 if success, -1 if case not found</returns> 
        public int SetNetworkParameters(int TimeOut, int nRetries)
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            // Changes apply to the interface handle and therefore to every device sharing it.
            return _driver.SetNetworkParameters(_interfaceHandle, TimeOut, nRetries);
        }
        #endregion //SetNetworkParameters

        #region RuntimeBaudRate
        public int RuntimeBaudRate
        {
            get
            {
                return _driver.RuntimeBaudRate(_interfaceHandle);
            }
        }
        #endregion //RuntimeBaudRate

        #region ChangeRuntimeBaudRate
        public bool ChangeRuntimeBaudRate(int newBaudRate)
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            return _driver.ChangeRuntimeBaudRate(_interfaceHandle, newBaudRate);
        }

        #endregion //ChangeRuntimeBaudRate

        #region Ping
        /// <summary>Determine network presence of the device</summary>
        public bool Ping(int TimeOut)
        {
            if (bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);
            int family;
            // Any non-zero result counts as absent, and the family returned by the driver is
            // discarded.
            return (_driver.IdentifyDevice(_interfaceHandle, _n2Address, out family, TimeOut) == 0);
        }

        #endregion //Ping

        #region DeviceChangedStatus
        ///<summary>Current device status.</summary>
        public bool ChangedStatus()
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);

            byte[] raw;
            // The stored status is replaced only when the new one differs, so true means a change
            // since the last stored status.
            int res = _driver.StatusUpdateRequest(_interfaceHandle, _n2Address, out raw);
            if(res == 0)
            {
                N2DeviceStatus status = new N2DeviceStatus(raw);
                if(!status.Equals(_status))
                {
                    _status = status;
                    return true;
                }
                return false;
            }
            else
                throw new System.Exception("Failed to read device status");
        }

        #endregion //DeviceChangedStatus

        #region ReadStatus
        ///<summary>Current device status.</summary>
        public N2DeviceStatus ReadStatus()
        {
            if(bDisposed)
                throw new ObjectDisposedException(STR_DEVICE_DISPOSE);

            byte[] raw;
            // Unlike ChangedStatus, this does not update the stored status.
            int res = _driver.StatusUpdateRequest(_interfaceHandle, _n2Address, out raw);
            if(res == 0)
                return new N2DeviceStatus(raw);
            else
                throw new N2Exception(false, 18, "Failed to read device status");
        }
        #endregion //ReadStatus

        #region DriverHandle
        ///<summary>
        /// Handle returned by N2NetworkDriver.Open represents
        /// the open communication path on the device.
        ///</summary>
        public int DriverHandle
        {
            get
            {
                return _interfaceHandle;
            }
        }
        #endregion //DriverHandle

        #region Address
        ///<summary>Network address of the device.</summary>
        public byte Address
        {
            get
            {
                return _n2Address;
            }
        }
        #endregion //Address
        #region Status
        ///<summary>Current device status.</summary>
        public N2DeviceStatus Status
        {
            get
            {
                return _status;
            }
            set
            {
                _status = value;
            }
        }
        #endregion //Status

        #region FamilyID
        /// <summary>
        /// Returns the family ID of the device.
        /// </summary>
        public ushort FamilyID
        {
            get
            {
                return _familyID;
            }
        }
        #endregion

        #region FwVersion
        /// <summary>
        /// Returns the firmware version of the device.
        /// </summary>
        public ushort FwVersion
        {
            get
            {
                ushort FwVersion = 0;
                if(_fwVersionStream!=null)
                {
                    // The first two bytes are read big-endian, for example {0x03, 0x05} gives 773.
                    // A null stream gives 0, and a stream shorter than 2 bytes throws.
                    FwVersion = (ushort)(((_fwVersionStream[0] & 0xFF) << 8) + (_fwVersionStream[1] & 0xFF));
                }
                return FwVersion;
            }
        }

        #endregion

        #region FwVersionStream
        /// <summary>
        /// Raw byte of the firmware version of the device.
        /// </summary>
        public byte[] FwVersionStream
        {
            get
            {
                return _fwVersionStream;
            }
            set
            {
                // The value is stored as given; FwVersion then needs at least 2 bytes.
                _fwVersionStream = value;
            }
        }
        #endregion

        #region CustomerID
        /// <summary>
        /// Returns the customer ID of the device.
        /// </summary>
        public ushort CustomerID
        {
            get
            {
                return _customerID;
            }
            set 
            {
                _customerID = value;
            }
        }
        #endregion

        #region VendorID
        /// <summary>
        /// Returns the vendor ID of the device.
        /// </summary>
        public byte VendorID
        {
            get
            {
                return _VendorID;
            }
        }

        #endregion

        #region SupportedOperation
        /// <summary>
        /// Returns the supported operation of the device.
        /// </summary>
        public ushort SupportedOperation
        {
            get
            {
                ushort SuppOp = 0;
                if(_rawSupportedOperation!=null)
                {
                    // Big-endian over the first two bytes, for example {0x00, 0x0C} gives 12. A
                    // null stream gives 0.
                    SuppOp = (ushort)(((_rawSupportedOperation[0] & 0xFF) << 8) + (_rawSupportedOperation[1] & 0xFF));
                }
                return SuppOp;
            }

        }

        #endregion

        #region SupportedOperationStream
        /// <summary>
        /// Returns the raw bytes of the supported operation of the device.
        /// </summary>
        public byte[] SupportedOperationStream
        {
            get
            {
                return _rawSupportedOperation;
            }
        }
        #endregion

        #region IsFxDevice
        /// <summary>
        /// Indicates whether the device is FX or not.
        /// </summary>
        public bool IsFxDevice
        {
            get
            {
                return _isFxDevice;
            }
        }
        #endregion

        #region HexProtocolSupported
        /// <summary>
        /// Indicates whether the device supports the Hex protocol.
        /// If not, will need to resort back to the legacy database commands.
        /// </summary>
        public bool HexProtocolSupported
        {
            get
            {
                return _hexProtocolSupported;
            }
        }
        #endregion

        #region CurrentBufferLength
        /// <summary>
        /// Buffer length of the device (used for FX devices that can accept messages larger than 255 bytes).
        /// </summary>
        public eBufferLength CurrentBufferLength
        {
            get
            {
                // Starts at the standard length; this class never changes it.
                return _CurrentBufferLength;
            }
            set
            {
                _CurrentBufferLength = value;
            }
        }
        #endregion

        #region IN2NetworkDevice Members


        public N2PhysicalMedium PhysicalMedium
        {
            get { return _driver.PhysicalMedium; }
        }

        #endregion

        #endregion //IN2NetworkDevice Members

        #region IDisposable Members
        public void Dispose()
        {
            // Only marks the instance as disposed. The driver and its interface handle are left
            // open for their owner.
            bDisposed = true;
        }

        #endregion
    }
}
