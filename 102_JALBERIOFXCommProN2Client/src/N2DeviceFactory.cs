/*
 * Builds the client-side objects for devices found on an N2 network: FX devices (plain or master),
 * slaves, gateways and third-party or foreign gateways. Each Build method starts two fresh lists,
 * fills them through the private Add helpers according to the family ID and the
 * supported-operations bitmask, and passes them to the device constructor with the current timeout
 * and retry count. The lists are instance fields shared by all builds, so two builds on one
 * factory must not run at the same time. SetNetworkParameters and SetValueProvider only affect
 * devices built after they are called. The FX, slave and gateway wrappers also queue an initial
 * device-ID update on the worker.
 */
using System;
using System.Collections.Generic;

using JALBERIO.FXCommProN2;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FXCommProN2.Client.Firmware;

namespace JALBERIO.FXCommProN2.Client
{
	/// <summary>
	/// Not thread-safe: every build writes the shared _IProcList and _StringProcList fields before
	/// passing them to the new device.
	/// </summary>
	internal class N2DeviceFactory
	{
		//Default Network Parameters
		private const int OPERATION_TIMEOUT = 300;
		/// <summary>
		/// Used as _numRetries until SetNetworkParameters replaces it.
		/// </summary>
		private const int OPERATION_NUMBER_OF_RETRIES = 3;// default

		//Slave Network Parameters
		private const int SLAVE_TIMEOUT_MULTIPLIER = 5;

        /// <summary>
        /// Receives the initial device-ID update request from BuildFxDevice, BuildFxSlaveDevice and
        /// BuildFxGatewayDevice. The other builders do not use it.
        /// </summary>
        private Worker _worker;

        /// <summary>
        /// Procedure objects that the device under construction can run. It is rebuilt from empty
        /// by each Build method.
        /// </summary>
        private List<IProcedure> _IProcList;
        /// <summary>
        /// Operation keys the device advertises. It is not index-aligned with _IProcList: some
        /// helpers add only a procedure (polling, device-ID update, attach/detach) and one adds
        /// only a key (graphic commissioning).
        /// </summary>
        private List<eKeyDeviceOperation> _StringProcList;

		/// <summary>
		/// Base timeout handed to FX and third-party devices. Slave and gateway builders multiply
		/// it by 5.
		/// </summary>
		private int _timeout;
		private int _numRetries;

		/// <summary>
		/// Passed to every device except FxSlaveDevice. It stays null until SetValueProvider is
		/// called.
		/// </summary>
		private ICommProN2ValueProvider _valueProvider;

		#region Public

        #region Construction
		/// <summary>
		/// Starts with the default timeout and retries. The value provider is left unset.
		/// </summary>
		public N2DeviceFactory(Worker worker)
		{
			_timeout = OPERATION_TIMEOUT;
			_numRetries = OPERATION_NUMBER_OF_RETRIES;
			_worker = worker;
		}
        #endregion

		/// <summary>
		/// Changes the timeout and retries for all later builds. Devices already built keep the
		/// values they were given.
		/// </summary>
		public void SetNetworkParameters(int TimeoutMultiplier, int NumberOfRetries)
		{
			_numRetries = NumberOfRetries;
			// A multiplier of 1 keeps the default 300. Any other value is also doubled: 2 gives
			// 2*300*2 = 1200, and 0 gives 0.
			if (TimeoutMultiplier != 1)
			{
				_timeout = 2 * OPERATION_TIMEOUT * TimeoutMultiplier;
			}
			else
			{
				_timeout = OPERATION_TIMEOUT * TimeoutMultiplier;
			}
		}

        /// <summary>
        /// Sets the Value Provider
        /// </summary>
        /// <param name="valueProvider"></param>
		public void SetValueProvider(ICommProN2ValueProvider valueProvider)
		{
			// Stored without a null check and passed unchanged to later devices.
			_valueProvider = valueProvider;
		}

		/// <summary>
		/// Builds the client side device. If the device supports pass-through it will return
		/// an FxMasterDevice else it will return an FxDevice.
		/// </summary>
		/// <param name="netDev">The N2 Network device</param>
		/// <param name="SupportedOperations">Operations supported list</param>
		/// <returns>FxMasterDevice if pass-through is supported else an FxDevice</returns>
		public IFxDevice BuildFxDeviceBase(IN2NetworkDevice netDev, UInt16 SupportedOperations)
		{
            // Fresh lists ensure a later build never appends to lists already handed to an earlier
            // device.
            _IProcList = new List<IProcedure>();
            _StringProcList = new List<eKeyDeviceOperation>();

            //--- Device Polling Procedures 
            AddTimeSynchFunctionality();
			// Time sync, device-ID update, polling and graphic commissioning are added for every
			// FX device, whatever its family or bitmask.
			AddUpdateDeviceIDsFunctionality();

            //--- Ticket#1073 GET Data (AI,AO,AV,BI,BO,BV) on all controllers every scan
            AddDevicePollingFunctionality();

            //--- Graphic Commissioning Procedures
            AddGraphicCommissioningFunctionality();

			//--- Operation list based on family service code
			bool EnableOpenCloseSubNet = false;
            // If the family cannot report supported operations, the SupportedOperations bitmask is
            // ignored entirely and the device gets standard download only, never pass-through.
            if (Utils.CanManageSupportedOperations(netDev.FamilyID))
            {
				// The pass-through bit alone decides between FxMasterDevice and FxDevice at the
				// end of the method.
				EnableOpenCloseSubNet = Utils.IsServiceSupported(SupportedOperations, eServicesList.PassThru);
                // uses file transfer if enabled
                if (Utils.IsServiceSupported(SupportedOperations, eServicesList.FileSystem) &&
                    Utils.IsServiceSupported(SupportedOperations, eServicesList.FileTransfer))
                {	// Ticket#969 - Replace Standard Download with ASP Download if supported
                    // FTP download needs both the file-system and the file-transfer bits. With
                    // only one of them set, the device falls back to standard download below.
                    AddFTPDownloadFunctionality();

                    // then upload application
                    AddUploadFunctionality();
                }
                else// uses simple download
                {
                    // Exactly one download procedure is added in each branch, so a device never
                    // has both standard and FTP download.
                    AddStdDownloadFunctionality();
                }

                // upload trend data
                if (Utils.IsServiceSupported(SupportedOperations, eServicesList.Trends))
                {
                    // Trend upload is independent of the download choice and is only checked for
                    // families that can report supported operations.
                    AddTrendUploadFunctionality();
                }

            }
			else
			{	// Device Service Code not set so use Standard Download
				AddStdDownloadFunctionality();
			}



            //--- Building an fwDevice
            if (Firmware.FwUtils.FwCanDownload(netDev.FamilyID))
            {
                // Firmware download depends on the family alone, not on the bitmask.
                AddDownloadFwFunctionality();
            }
            // The error table is chosen by family and may be empty; see AddErrorCodesTab.
            List<KeyValuePair<byte, eDeviceErrors>> ErrorCodesTab = AddErrorCodesTab(netDev.FamilyID);

			// Ticket #580 - Device Communication does not Upload or Download to FX /LAC device 
			int iResxRecordLength = Utils.GetResxRecordLength("0x" + netDev.FamilyID.ToString("X4"));
			// The family ID is formatted as "0x" plus four uppercase hex digits before lookup,
			// e.g. 418 becomes "0x01A2". The record length found is converted to the buffer length
			// and written back onto netDev.
			netDev.CurrentBufferLength = Utils.GetBufferLenFromInt(iResxRecordLength);

            // Master-only procedures are appended last, after download, trend and firmware, so
            // they sit at the end of both lists.
            if (EnableOpenCloseSubNet)
            {
				AddForceApplicationRunStatusFunctionality();
				AddOpenCloseSubNetFunctionality();
                AddAttachDetachFromSubNetFunctionality();

                // FxMasterDevice and FxDevice receive identical arguments. Only the class differs.
                return new FxMasterDevice(netDev, _valueProvider, _IProcList, _StringProcList, ErrorCodesTab, _timeout, _numRetries);
            }
            else
            {
                return new FxDevice(netDev, _valueProvider, _IProcList, _StringProcList, ErrorCodesTab, _timeout, _numRetries);
            }
        }

		/// <summary>
		/// Both branches do the same work. A device-ID update request built with argument 0 is
		/// handed to the worker before the device is returned.
		/// </summary>
		public IFxDevice BuildFxDevice(IN2NetworkDevice netDev, UInt16 SupportedOperations)
		{
			IFxDevice FxDev = null;
			FxDev = BuildFxDeviceBase(netDev, SupportedOperations);
			if (FxDev is FxMasterDevice)
			{
				FxMasterDevice FxMasDev = (FxMasterDevice)FxDev;
				// The request is queued, not awaited, so the returned device may not have its IDs
				// updated yet.
				_worker.Enqueue(FxMasDev.CreateUpdateDeviceIDsRequest(0));
				return FxMasDev;
			}
			else
			{
				FxDevice theFxDev = (FxDevice)FxDev;
				WorkerRequest wRequest = theFxDev.CreateUpdateDeviceIDsRequest(0);
				_worker.Enqueue(wRequest);
				return theFxDev;
			}

		}

		/// <summary>
		/// Builds a 3rdPartyDevice.
		/// </summary>
		/// <param name="netDev">The N2 Network device</param>
		/// <returns>3rdPartyDevice</returns>
		public I3rdPartyDevice Build3rdPartyDevice(IN2NetworkDevice netDev)
		{
			// A third-party device gets time sync and polling only, with no device-ID update, no
			// download and no error table.
			_IProcList = new List<IProcedure>();
			_StringProcList = new List<eKeyDeviceOperation>();

			AddTimeSynchFunctionality();

            //--- Ticket#1073 GET Data (AI,AO,AV,BI,BO,BV) on all controllers every scan
            AddDevicePollingFunctionality();

			// Unlike slaves and gateways, it uses the unscaled _timeout.
			return new ThirdPartyDevice(netDev, _valueProvider, _IProcList,_StringProcList, _timeout, _numRetries);
		}

		/// <summary>
		/// A slave gets polling, device-ID update and optionally uploads. It never gets download,
		/// time sync, firmware or subnet procedures, and it receives no value provider.
		/// </summary>
		public IFxSlaveDevice BuildFxSlaveDeviceBase(IN2NetworkDevice netDev, UInt16 SupportedOperations
										, string MasterAddress, bool IsAttached, bool IsAttachable)
		{
			_IProcList = new List<IProcedure>();
			_StringProcList = new List<eKeyDeviceOperation>();

            //--- Ticket#1073 GET Data (AI,AO,AV,BI,BO,BV) on all controllers every scan
            AddDevicePollingFunctionality();
            AddUpdateDeviceIDsFunctionality();

			// Ticket #580 - Device Communication does not Upload or Download to FX /LAC device 
			int iResxRecordLength = Utils.GetResxRecordLength("0x" + netDev.FamilyID.ToString("X4"));
			// Same family-ID lookup as in BuildFxDeviceBase, done here before the operation
			// checks.
			netDev.CurrentBufferLength = Utils.GetBufferLenFromInt(iResxRecordLength);

			if (Utils.CanManageSupportedOperations(netDev.FamilyID))
			{
					// uploads application
					if (Utils.IsServiceSupported(SupportedOperations, eServicesList.FileSystem) && 
						Utils.IsServiceSupported(SupportedOperations, eServicesList.FileTransfer))
                    {
                        // Upload is added only when both the file-system and file-transfer bits
                        // are set. No fallback procedure is added otherwise.
                        AddUploadFunctionality();
                    }
                if (Utils.IsServiceSupported(SupportedOperations, eServicesList.Trends))
                {
                    AddTrendUploadFunctionality();
                }
			}


            // Default 300 becomes 1500. The literal 5 equals SLAVE_TIMEOUT_MULTIPLIER, but
            // changing the constant alone does not change this result. Multiplying retries by 1
            // leaves them unchanged.
            int timeoutInMS = _timeout * 5;
            int numRetries = _numRetries * 1;

            List<KeyValuePair<byte, eDeviceErrors>> ErrorCodesTab = AddErrorCodesTab(netDev.FamilyID);

			return new FxSlaveDevice(netDev, _IProcList,_StringProcList, ErrorCodesTab, IsAttached,
				IsAttachable, MasterAddress, timeoutInMS, numRetries);
		}

		public IFxSlaveDevice BuildFxSlaveDevice(IN2NetworkDevice netDev, UInt16 SupportedOperations,
										string MasterAddress, bool IsAttached, bool IsAttachable)
		{
			// The cast relies on BuildFxSlaveDeviceBase always returning an FxSlaveDevice.
			FxSlaveDevice FxSlDev = (FxSlaveDevice)BuildFxSlaveDeviceBase(netDev, SupportedOperations, MasterAddress, IsAttached, IsAttachable);
			WorkerRequest wRequest = FxSlDev.CreateUpdateDeviceIDsRequest(0);


			_worker.Enqueue(wRequest);

			return FxSlDev;
		}

		/// <summary>
		/// Gateways follow the FX download and trend rules but without time sync, graphic
		/// commissioning, firmware or pass-through. They keep the scaled slave timeout.
		/// </summary>
		public IFxGatewayDevice BuildFxGatewayDeviceBase(IN2NetworkDevice netDev, UInt16 SupportedOperations,
										string MasterAddress, bool IsAttached, bool IsAttachable)
		{
			_IProcList = new List<IProcedure>();
            _StringProcList = new List<eKeyDeviceOperation>();

            //--- Ticket#1073 GET Data (AI,AO,AV,BI,BO,BV) on all controllers every scan
            AddDevicePollingFunctionality();

			AddUpdateDeviceIDsFunctionality();

			// Ticket #580 - Device Communication does not Upload or Download to FX /LAC device 
			int iResxRecordLength = Utils.GetResxRecordLength("0x" + netDev.FamilyID.ToString("X4"));
			netDev.CurrentBufferLength = Utils.GetBufferLenFromInt(iResxRecordLength);

			// When the family cannot report supported operations, standard download is used and
			// the bitmask is ignored, as in BuildFxDeviceBase.
			if (Utils.CanManageSupportedOperations(netDev.FamilyID))
			{
				// uses file transfer if enabled
				if (Utils.IsServiceSupported(SupportedOperations, eServicesList.FileSystem) &&
					Utils.IsServiceSupported(SupportedOperations, eServicesList.FileTransfer))
				{
                    AddFTPDownloadFunctionality();

					// uploads application
					AddUploadFunctionality();
				}
				else// uses simple download
				{
					AddStdDownloadFunctionality();
				}
				// upload trend data
				if (Utils.IsServiceSupported(SupportedOperations, eServicesList.Trends))
				{
					AddTrendUploadFunctionality();
				}
			}
			else
			{
				// For devices which do not define the SupportedOperations class parameters
				// (old FX and VP minor 6-12, SC10 and SC20 minor 0)
				AddStdDownloadFunctionality();
			}

            // Scaled the same way as slaves, e.g. 300 becomes 1500.
            int timeoutInMS = _timeout * 5;
            int numRetries = _numRetries * 1;

            List<KeyValuePair<byte, eDeviceErrors>> ErrorCodesTab = AddErrorCodesTab(netDev.FamilyID);

			return new FxGatewayDevice(netDev, _valueProvider, _IProcList, _StringProcList, ErrorCodesTab, IsAttached,
				IsAttachable, MasterAddress, timeoutInMS, numRetries);
		}

		public IFxGatewayDevice BuildFxGatewayDevice(IN2NetworkDevice netDev, UInt16 SupportedOperations, 
										string MasterAddress, bool IsAttached, bool IsAttachable)
		{
			// The cast relies on BuildFxGatewayDeviceBase always returning an FxGatewayDevice.
			FxGatewayDevice FxGtwDev = (FxGatewayDevice)BuildFxGatewayDeviceBase(netDev, SupportedOperations,
				MasterAddress, IsAttached, IsAttachable);
			WorkerRequest wRequest = FxGtwDev.CreateUpdateDeviceIDsRequest(0);


			_worker.Enqueue(wRequest);

			return FxGtwDev;
		}

		/// <summary>
		/// Takes no supported-operations bitmask and adds polling only. The worker is not used.
		/// </summary>
		public I3rdPartyGatewayDevice Build3rdPartyGatewayDevice(IN2NetworkDevice netDev, 
							string MasterAddress, bool IsAttached, bool IsAttachable)
		{
			_IProcList = new List<IProcedure>();
			_StringProcList = new List<eKeyDeviceOperation>();

            //--- Ticket#1073 GET Data (AI,AO,AV,BI,BO,BV) on all controllers every scan
            AddDevicePollingFunctionality();

			int timeoutInMS = _timeout * 5;
			int numRetries = _numRetries * 1;

			return new ThirdPartyGatewayDevice( netDev, _valueProvider, _IProcList, _StringProcList,
					IsAttached, IsAttachable, MasterAddress, timeoutInMS, numRetries);
		}

        /// <summary>
        /// Adds polling only. IsAttached and IsAttachable are accepted but not passed to the
        /// constructor.
        /// </summary>
        public ISystem91GatewayDevice BuildSystem91GatewayDevice(IN2NetworkDevice netDev, 
                            string MasterAddress, bool IsAttached, bool IsAttachable)
        {
            _IProcList = new List<IProcedure>();
            _StringProcList = new List<eKeyDeviceOperation>();

            //--- Ticket#1073 GET Data (AI,AO,AV,BI,BO,BV) on all controllers every scan
            AddDevicePollingFunctionality();

            int timeoutInMS = _timeout * 5;
            int numRetries = _numRetries * 1;

            System91GatewayDevice device = new System91GatewayDevice(netDev, _valueProvider, _IProcList,
                    _StringProcList, MasterAddress, timeoutInMS, numRetries);

            return device;
        }

        /// <summary>
        /// Same shape as BuildSystem91GatewayDevice: polling only, scaled timeout, no attach flags
        /// passed on.
        /// </summary>
        public INotN2GatewayDevice BuildNotN2GatewayDevice(IN2NetworkDevice netDev, string MasterAddress,
                                                        bool IsAttached, bool IsAttachable)
        {
            _IProcList = new List<IProcedure>();
            _StringProcList = new List<eKeyDeviceOperation>();
            
            //--- Ticket#1073 GET Data (AI,AO,AV,BI,BO,BV) on all controllers every scan
            AddDevicePollingFunctionality();

            int timeoutInMS = _timeout * 5;
            int numRetries = _numRetries * 1;

            NotN2GatewayDevice device = new NotN2GatewayDevice(netDev, _valueProvider, _IProcList, 
                        _StringProcList, MasterAddress, timeoutInMS, numRetries);

            return device;
        }
		#endregion


		#region Private

		/// <summary>
		/// Called only from BuildFxDeviceBase, and only for families where firmware download is
		/// possible.
		/// </summary>
		private void AddDownloadFwFunctionality()
		{
			IFirmwareDownloadProcedure FwDlProc = new FirmwareDownloadProcedure();
			_IProcList.Add((IProcedure)FwDlProc);
            _StringProcList.Add(eKeyDeviceOperation.KEY_DOWNLOAD_FW);

		}

        /// <summary>
        /// Called by every builder. It adds a procedure but no operation key, so polling never
        /// appears in _StringProcList.
        /// </summary>
        private void AddDevicePollingFunctionality()
        {
            IDevicePollingProcedure DevicePollingProc = new DevicePollingProcedure();
            _IProcList.Add((IProcedure)DevicePollingProc);
        }

		/// <summary>
		/// Standard and FTP download both go in as IApplicationDownloadProcedure but register
		/// different keys.
		/// </summary>
		private void AddStdDownloadFunctionality()
		{
			IApplicationDownloadProcedure AppDlProc = new ApplicationDownloadProcedure();
			_IProcList.Add((IProcedure)AppDlProc);
            _StringProcList.Add(eKeyDeviceOperation.KEY_STD_DOWNLOAD_APPLICATION);
		}

		private void AddFTPDownloadFunctionality()
		{
		    IApplicationDownloadProcedure AppDlProc = new FTPApplicationDownloadProcedure();
			_IProcList.Add((IProcedure)AppDlProc);
            _StringProcList.Add(eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION);
		}

		private void AddTimeSynchFunctionality()
		{
			ITimeSynchProcedure TimeSynProc = new TimeSynchProcedure();
			_IProcList.Add((IProcedure)TimeSynProc);
            _StringProcList.Add(eKeyDeviceOperation.KEY_TIME_SYNC);
		}

		private void AddUpdateDeviceIDsFunctionality()
		{
			IUpdateDeviceIDsProcedure UpdateDevProc = new UpdateDeviceIDsProcedure();
			_IProcList.Add((IProcedure)UpdateDevProc);
		}

		private void AddUploadFunctionality()
		{
            IFTPApplicationUploadProcedure UlFtpAppProc = new FTPApplicationUploadProcedure();
			_IProcList.Add((IProcedure)UlFtpAppProc);
            _StringProcList.Add(eKeyDeviceOperation.KEY_UPLOAD_APPLICATION);
		}

        /// <summary>
        /// Adds a key with no matching procedure object, so _StringProcList can be longer than the
        /// operations _IProcList supports.
        /// </summary>
        private void AddGraphicCommissioningFunctionality()
        {
            _StringProcList.Add(eKeyDeviceOperation.KEY_GRAPHIC_COMMISSIONING);
        }

		/// <summary>
		/// Only master devices receive this, together with the subnet procedures.
		/// </summary>
		private void AddForceApplicationRunStatusFunctionality()
		{
			IForceApplicationRunStatusProcedure FcAppRunStatus = new ForceApplicationRunStatusProcedure();
		    _IProcList.Add((IProcedure)FcAppRunStatus);
            _StringProcList.Add(eKeyDeviceOperation.KEY_FORCE_APPLICATION_STATUS);
        }

		/// <summary>
		/// Open is appended before close in both lists.
		/// </summary>
		private void AddOpenCloseSubNetFunctionality()
		{
			IOpenSubNetProcedure OpSubNet = new OpenSubNetProcedure();
			_IProcList.Add((IProcedure)OpSubNet);
            _StringProcList.Add(eKeyDeviceOperation.KEY_SUBNET_OPEN);
			ICloseSubNetProcedure ClSubNet = new CloseSubNetProcedure();
			_IProcList.Add((IProcedure)ClSubNet);
            _StringProcList.Add(eKeyDeviceOperation.KEY_SUBNET_CLOSE);
		}

		/// <summary>
		/// Adds attach and detach procedures without operation keys.
		/// </summary>
		private void AddAttachDetachFromSubNetFunctionality()
		{
			IAttachDeviceProcedure AttachDevProc = new AttachDeviceProcedure();
			_IProcList.Add((IProcedure)AttachDevProc);
			IDetachDeviceProcedure DetachDevProc = new DetachDeviceProcedure();
			_IProcList.Add((IProcedure)DetachDevProc);
		}

		private void AddTrendUploadFunctionality()
		{
			ITrendUploadProcedure TrUlProc = new TrendUploadProcedure();
			_IProcList.Add((IProcedure)TrUlProc);
            _StringProcList.Add(eKeyDeviceOperation.KEY_TREND_UPLOAD);
		}

		/// <summary>
		/// Maps device error bytes to eDeviceErrors using a table version looked up by the family
		/// ID formatted as "0x" plus four hex digits.
		/// </summary>
		private List<KeyValuePair<byte, eDeviceErrors>> AddErrorCodesTab(ushort FamilyID)
		{
			List<KeyValuePair<byte, eDeviceErrors>> errorsList = new List<KeyValuePair<byte, eDeviceErrors>>();
			string sErrorVersion = Utils.GetResxErrorListVersion("0x" + FamilyID.ToString("X4"));
			switch(sErrorVersion)
			{
				// Version_1 uses one bit per error (0x01 to 0x40).
				case "Version_1":
					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x01, eDeviceErrors.GenericError));
					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x02, eDeviceErrors.UnknownObject));
					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x04, eDeviceErrors.TooManyObject));
					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x08, eDeviceErrors.TooManyApplication));
					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x10, eDeviceErrors.ObjectConfig_Error));
					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x20, eDeviceErrors.CDB_Error));
					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x40, eDeviceErrors.ChecksumError));
					break;
				// Version_2 uses plain codes, so the same byte can mean something else: 0x02 is
				// UnknownObject under Version_1 but TooManyObject here.
				case "Version_2":
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x01, eDeviceErrors.UnknownObject));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x02, eDeviceErrors.TooManyObject));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x03, eDeviceErrors.ChecksumError));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x04, eDeviceErrors.DDB_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x05, eDeviceErrors.OS_Timeout));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x06, eDeviceErrors.SDB_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x08, eDeviceErrors.ApplicationDB_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x09, eDeviceErrors.RemoteBoard_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x10, eDeviceErrors.EEprom_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x11, eDeviceErrors.Flash_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x12, eDeviceErrors.RTC_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x13, eDeviceErrors.FieldBus_Error));
 					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x14, eDeviceErrors.EventBufferFull));
			        errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x15, eDeviceErrors.OS_HeapMemory_Error));
			        errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x16, eDeviceErrors.TrendBufferFull));
			        errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x17, eDeviceErrors.DownloadFailed));
			        errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x18, eDeviceErrors.ResourceDB_Error));
			        errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x19, eDeviceErrors.TrendCfgDB_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x20, eDeviceErrors.ObjectConfig_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x40, eDeviceErrors.CPdatabase_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x41, eDeviceErrors.DisplayDB_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x42, eDeviceErrors.DisplayCfg_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x43, eDeviceErrors.DisplayLen_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x44, eDeviceErrors.NoApplication));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x50, eDeviceErrors.FxKey_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x51, eDeviceErrors.FxKey_CustomerID_Error));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x52, eDeviceErrors.FxKeyMemoryFull));
 					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x53, eDeviceErrors.FxKeyDeviceID_Error));
 					errorsList.Add(new KeyValuePair<byte, eDeviceErrors>(0x54, eDeviceErrors.FxKeyEmpry));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x60, eDeviceErrors.NoModemFound));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x61, eDeviceErrors.MailSendingFail));
					errorsList.Add(new KeyValuePair<byte,eDeviceErrors>(0x62, eDeviceErrors.SmsSendingFail));
					break;
				// An unknown version or an absent entry yields an empty list rather than null.
				default:
					break;
			}

			return errorsList;
		}
        #endregion 
    }

    #region internal class DevieSerializationInfo
    /// <summary>
    /// Pairs one device with a list of serialization results filled in by its users.
    /// </summary>
    internal class DeviceSerializationInfo : IDeviceSerializationInfo
    {
        #region Privates
        private IN2Device _device;
        /// <summary>
        /// Created once per instance. ReportCodes returns this same list, never null, so callers
        /// add results to it directly.
        /// </summary>
        private List<SerializationResult> _reportCodes = new List<SerializationResult>();
        #endregion

        #region construction
        public DeviceSerializationInfo(IN2Device device)
        {
            _device = device;
        }
        #endregion

        #region properties
        /// <summary>
        /// Gets the IN2Device element.
        /// </summary>
        public IN2Device Device
        {
            get { return _device; }
        }
  
        /// <summary>
        /// Holds the list of ReportCode items
        /// </summary>
        public List<SerializationResult> ReportCodes
        {
            get { return _reportCodes; }
        }
        #endregion
    }
    #endregion
}
