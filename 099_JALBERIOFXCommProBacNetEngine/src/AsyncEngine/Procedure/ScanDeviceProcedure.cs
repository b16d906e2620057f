/*
 * Discovers BACnet controllers on one network and adds any that are not already known to the
 * current site. Begin runs a master scan, a slave scan, or both in that order. The master scan
 * broadcasts WhoIs and waits while moving progress toward 50. It then filters the replies by MAC
 * range and network, probes each device for a family ID, and builds an FX or third-party
 * controller. The slave scan reads each MAC in the range directly. Both scans use _IsIdentified to
 * skip addresses the site already holds. Each new controller has its device details read before it
 * is stored in the site and in the parameters.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Threading;

using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.Threading;

using JALBERIO.BACnet.Core;

using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FXCommProBacNet.Engine.Core;
using ISite = JALBERIO.FXCommProBacNet.Engine.Core.ISite;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker;
using JALBERIO.FXCommProBacNet.Engine.Services;


namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Runs synchronously on the BackgroundWorker thread given to Begin. Cancellation is polled
    /// from that worker during the WhoIs wait, after each new master controller and after each
    /// slave read.
    /// </summary>
    class ScanDeviceProcedure : ProgressReportProcedure 
    {
        #region Constants

        const float PB_PERCENT = 100;

        /// <summary>
        /// Serves both as the progress reached at the end of the WhoIs wait and as the device-count
        /// threshold that decides between one progress step per device and one step per group of
        /// devices.
        /// </summary>
        const float PB_PERCENT_OFFSET_MASTER_ONLY = 50f;  //NOTE: 50% starting ... (2 of 4 phases) 

        #endregion Constants

        #region Constructor and destructor 

        /// <summary>
        /// Takes the remote-device-management and object-access services from the driver by cast,
        /// so the driver must return services implementing those interfaces. The ControllerMaker
        /// built here shares the same driver.
        /// </summary>
        public ScanDeviceProcedure(IBACnetDriver IDriver, ISite site)
        {
            _remoteDeviceService = (IRemoteDeviceManagementService)IDriver.GetService(ServiceTypeEnum.RemoteDeviceManagement);
            
            _objectAccessService = (IObjectAccessService)IDriver.GetService(ServiceTypeEnum.objectAccess);

            _controllerFactory = new ControllerMaker(IDriver);
            
            _currentSite = site;
        }

        #endregion Constructor and destructor 

        #region Public functions

        /// <summary>
        /// Replaces the site that receives new controllers and that the duplicate checks search;
        /// call it before Begin to scan into another site.
        /// </summary>
        public void CurrentSite(ISite site)
        {
            _currentSite = site;
        }
        //----------------------------------------------------------------
        public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
		{
            // Stays true when the driver is disconnected or cancellation is already pending, so
            // Begin then reports success without scanning.
            bool ok = true;

			_worker = worker;  //NOTE: This is a synchronous wrapper procedure ... all fine.

            // Kept so that Cancel can flag the same event args; Cancel relies on Begin having
            // stored them first.
            _eDoWorkEventArgs = e;
            
            if (_remoteDeviceService.IsConnected && !worker.CancellationPending)
            {
                _eDoWorkEventArgs.Cancel = false;

                // e.Argument must be a ScanDeviceProcedureParams, or the cast throws. The same
                // object supplies the address range and network settings and collects the results.
                ScanDeviceProcedureParams scan_params = (ScanDeviceProcedureParams)(e.Argument);

                if((scan_params.ScanType == eScanFor.Master) || (scan_params.ScanType == eScanFor.Both))
                {
                    ok = _scanForMasterControllers(scan_params);
                }

                // For a Both scan, slave probing runs after the master pass, so _IsIdentified
                // already sees the controllers that pass added and skips their MACs.
                if (ok)
                {
                    if ((scan_params.ScanType == eScanFor.Slave) || (scan_params.ScanType == eScanFor.Both))
                    {
                        ok = _scanForSlaveControllers(scan_params);
                    }
                }
            }

            return ok;
		}
        //----------------------------------------------------------------
        public override void Cancel()
        {
            // Only flags the event args; the running scan stops by polling
            // worker.CancellationPending, not this flag.
            _eDoWorkEventArgs.Cancel = true;

            LogTracer.WriteWarning("ScanDeviceProcedureParams::Cancel");
        }

        #endregion Public functions

        #region Protected and Private functions

        //----------------------------------------------------------------
        protected bool _scanForMasterControllers(ScanDeviceProcedureParams pars)
        {
            // Returns true on every path that does not throw; failures for single devices are
            // logged and skipped.
            bool ok = true;

            float pb_step = 0;  //0%
			
            //NOTE: WhoIsRequest for MASTER DEVICES
			_remoteDeviceService.WhoIs(0, 4194302);

            HiPerformanceTimer timer = new HiPerformanceTimer();

            // Expressed in the units HiPerformanceTimer.ElapsedTime returns; the loop waits for
            // the full period unless cancelled, whatever number of replies arrives.
            double timeout = pars.NetworkParams.WhoIsWaitTimeOut;

            bool while_boolean = true;

            timer.Start();

            while (while_boolean)
            {
                if ((timer.ElapsedTime() > timeout) || (_worker.CancellationPending))
                {
                    while_boolean = false;
                }
                else
                {
                    // The target is elapsed/timeout scaled to 50, and the step is its gap to the
                    // current ProgressValue. Example: timeout 2000, elapsed 500 and ProgressValue
                    // 10 give 500*50/2000 - 10 = 2.5.
                    if (pars.ScanType == eScanFor.Master)
                    {
                        pb_step = (Convert.ToSingle(timer.ElapsedTime()) * PB_PERCENT_OFFSET_MASTER_ONLY / Convert.ToSingle(timeout))
                            - ProgressValue;
                    }
                    else if (pars.ScanType == eScanFor.Both)
                    {
                        pb_step = (Convert.ToSingle(timer.ElapsedTime()) * PB_PERCENT_OFFSET_MASTER_ONLY / Convert.ToSingle(timeout))
                              - ProgressValue;
                    }

                    _updateProgressBar(pb_step, ProcedureProgressState.eNoState);

                    // Polls every 100 ms so that cancellation and progress respond during the
                    // wait.
                    System.Threading.Thread.Sleep(100);
                }
            }

            timer.Stop();

            // Snapshot of the devices that answered; it is filtered below by MAC range, network
            // number and site membership.
            List<IBACnetDeviceInfo> rawControllers = _remoteDeviceService.GetIdentifiedDevicesInfo();
            
            int pb_total_steps = 1;
            int pb_count = 1;

			// Splits the remaining 50 points over the devices for a master-only scan. With 8
			// devices, each device adds 50/8 = 6.25. With 120 devices, pb_total_steps is 120/50 =
			// 2, so progress moves once every 2 devices by the last wait-loop step. For a Both
			// scan, the step stays the last wait-loop value.
			if (pars.ScanType == eScanFor.Master)
			{
				if (rawControllers.Count <= PB_PERCENT_OFFSET_MASTER_ONLY)
				{
					pb_step = PB_PERCENT_OFFSET_MASTER_ONLY / rawControllers.Count;
				}
				else
				{			
					pb_total_steps = (rawControllers.Count / (int)PB_PERCENT_OFFSET_MASTER_ONLY);
				}
			}

            ushort family_id;
            bool is_fx_device;
            bool identified;
            
            foreach (IBACnetDeviceInfo devinfo in rawControllers)
            {
                int mac_address = devinfo.MacAddress;   //NOTE: "MacAddress" is "vmac" ...

                // Both bounds are inclusive. Devices outside the range or on another network
                // number are skipped but still counted for progress.
                if ((mac_address >= pars.SAddress) && (mac_address <= pars.EAddress))
                {
                    if (pars.NetworkParams.NetworkNumber == devinfo.NetworkNumber)
                    {
                        is_fx_device = false;
                        family_id = 0;

                        // A failed family-ID probe is logged and treated as non-FX, so one device
                        // that cannot be read does not stop the scan.
                        try
                        {
                            is_fx_device = _isFxDevice(devinfo.DeviceInstance, ref family_id);
                        }
                        catch (Exception e)
                        {
                            LogTracer.WriteException("Scan Failed identification Controller " + devinfo.MacAddress, e);
                            is_fx_device = false;
                        }

                        if (is_fx_device)
                        {
                            // Skips a device whose MAC and network already match a site
                            // controller, so rescanning does not add duplicates.
                            identified = _IsIdentified(mac_address, devinfo.NetworkNumber);
                            
                            if (!identified)
                            {
                                try
                                {
                                    IController controller = null;

                                    // A zero family ID, whether from an unparsable value or from
                                    // the error case in _isFxDevice, yields a third-party
                                    // controller instead of an FX one.
                                    if (is_fx_device && family_id != 0)
                                    {
                                        controller = _controllerFactory.makeFxController(devinfo.DeviceInstance, devinfo.MacAddress, 
                                                                                         devinfo.NetworkNumber, family_id);
                                    }
                                    else 
                                    {
                                        controller = _controllerFactory.make3rdPartyController(devinfo.DeviceInstance, devinfo.MacAddress, 
                                                                                               devinfo.NetworkNumber);
                                    }

                                    // postcondition: the controller object can't be null
                                    Check.Require(controller != null);


                                    // Device details are read before the controller is added, so a
                                    // controller whose detail read throws is logged and never
                                    // reaches the site.
                                    _retriveControllernInfo(controller);

                                    _currentSite.Controllers().Add(controller);

                                    pars.FoundControllers = true;

                                    pars.DiscoveredController.Add(controller);

                                    // Cancellation is checked only after a controller has been
                                    // added; skipped devices do not end the loop early.
                                    if (_worker.CancellationPending)
                                    {
                                        break;
                                    }
                                }
                                catch (Exception e)
                                {
                                    LogTracer.WriteException("Failed Creating Controller " + devinfo.MacAddress, e);
                                }
                            }
                        }
                    }
                
                }

                // Counts every device, filtered or not, and fires a progress update each time
                // pb_count reaches pb_total_steps, then restarts the count.
                if (pb_total_steps == pb_count)
                {
                    _updateProgressBar(pb_step, ProcedureProgressState.eNoState);
                    pb_count = 1;
                }
                else
                {
                    pb_count++;
                }
            }

            System.Threading.Thread.Sleep(500);

            return ok;
        }
        //----------------------------------------------------------------
        protected bool _scanForSlaveControllers(ScanDeviceProcedureParams pars)
        {
            // Returns false only on cancellation; a failed read simply skips that MAC.
            bool ok = true;   

            // Probes the inclusive MAC range one address at a time, giving each read
            // PingWaitTimeOut.
            for (int mac = pars.SAddress; mac <= pars.EAddress; mac++)
            {
                // Reads the object-identifier property of a Device object addressed with
                // kDEVMAXInstance; the reply carries the real device instance at that MAC.
                int devobjid = BACnetUtility.MakeObjIdentifier((int)eBACnetObjectTypes.Device, BACnetUtility.kDEVMAXInstance);
                
                IPropertyData data = new PropertyData(devobjid, (int)BACnetUtility.eBACnetPropertyIdentifier.kOBJIDProperty);


                // MACs the site already holds on this network are skipped before any read is sent.
                if (!_IsIdentified(mac, pars.NetworkParams.NetworkNumber))
                {
                    // Copies the configured direct-address settings and overrides only the MAC for
                    // this probe.
                    DirectAddressParameter directAdd = new DirectAddressParameter(pars.DirectAddressPars);

                    directAdd.Mac = mac;

                    int rlt = _objectAccessService.ReadProperty(directAdd, ref data, pars.NetworkParams.PingWaitTimeOut);
   
                    // Cancellation returns false, which Begin passes on; controllers added before
                    // this point stay in the site.
                    if (_worker.CancellationPending)
                    {
                        return false;
                    }

                    if (rlt == BACnetUtility.kNoError)
                    {
                        // The returned value is an object identifier; only its instance part is
                        // kept for building the controller.
                        int devInfo = Convert.ToInt32(data.Value);

                        int devinstance = BACnetUtility.GetObjInstanceFromObjIdentifier(devInfo);

                        IController controller = _controllerFactory.make3rdPartySlaveController(devinstance, directAdd);

                        Check.Require(controller != null);


                        this._retriveControllernInfo(controller);

                        // Overrides whatever _retriveControllernInfo read, so slave controllers
                        // are always stored as not supporting segmentation.
                        controller.DeviceObject().SegmentationSupported.Value = ((int)eBACnetSegmentation.NoSegmentation).ToString();


                        _currentSite.Controllers().Add(controller);

                        pars.FoundControllers = true;

                        pars.DiscoveredController.Add(controller);
                    }
                }
            }

            return ok;
        }
        //----------------------------------------------------------------
        protected void _retriveControllernInfo(IController c)
        {
            int dev_id =  c.DeviceId;

            // Reads segmentation support first for every kind of controller. When the read fails,
            // it falls back to NoSegmentation stored as its integer text; the type-specific reader
            // then adds further device properties.
            int id = c.DeviceObject().SegmentationSupported.BACnetPropertyIdentifier;

            IPropertyData data = new PropertyData(c.DeviceObject().BACnetObjectIdentifier(), id);

            int re = ReadPropertySingle.ReadProperty(_objectAccessService, c, ref data);
                    
            if (re == BACnetUtility.kNoError)
            {
                c.DeviceObject().SegmentationSupported.Value = data.Value;
            }
            else
            {
                c.DeviceObject().SegmentationSupported.Value = ((int)eBACnetSegmentation.NoSegmentation).ToString();
            }

            // IFxController instances get one multi-property read; all others get separate single
            // reads.
            if (c is IFxController)
            {
                _retriveFxControllerInfo(c);
            }
            else
            {
                _retriveStdControllerInfo(c);
            }
        }
        //---------------------------------------------------------------- 
        protected bool _isFxDevice(int deviceId, ref ushort familyID)
        {
            // Returns true when the device answers the family-ID read, or when the read fails with
            // result -118 and error code 32. familyID is written only in those cases, so callers
            // set it beforehand.
            bool ok = false;

            int property = 9000;  /* FamilyID */

            int dKey = BACnetUtility.MakeObjIdentifier((int)eBACnetObjectTypes.Device, deviceId);

            IPropertyData data = new PropertyData(dKey, property);

            int ret = _objectAccessService.ReadProperty(deviceId, ref data);

            if (ret == BACnetUtility.kNoError && data.IsValid() && data.Value.Length > 0 )
            {
                try
                {
                    // Convert.ToUInt16 parses decimal text, so "12" gives 12. Non-numeric text or
                    // a value above 65535 throws and drops to 0 below, and the device still counts
                    // as FX.
                    familyID = Convert.ToUInt16(data.Value);
                }
                catch (Exception)
                {
                    familyID = 0; //NOTE: Specific Engineering Device! -> 371e and 371pc
                }

                ok = true;
            }
            else if (ret == -118)
            {
                if ((data.ErrorCode == 32))
                {
                    ok = true;
                    familyID = 0;
                }
            }

            data = null;

            return ok;
        }
        //----------------------------------------------------------------
        protected bool _IsIdentified(int deviceMac, int networkNum)
        {
            bool contain = false;
            
            // Linear search over the site's controllers. A match needs both the MAC and the
            // network number, so the same MAC on another network counts as new.
            foreach (IController controller in _currentSite.Controllers())
            {
                if ((controller.MacAddress == deviceMac) && (controller.NetworkNumber == networkNum))
                {
                    contain = true;

                    break;
                }
            }

            return contain;
        }
        //----------------------------------------------------------------
        private void _retriveFxControllerInfo(IController controller) 
        {            
			// Batches five device-object properties into one ReadPropertyMultiple: segmentation,
			// properties 9002 and 9001, max APDU length and property 44. If that call fails, none
			// are stored and the earlier values remain.
			int deviceId = controller.DeviceId;

            int properyId;
            
            List<IPropertyData> readDataList = new List<IPropertyData>();
            int devInstObjID = controller.DeviceObject().BACnetObjectIdentifier();

            properyId = (int)BACnetUtility.eBACnetPropertyIdentifier.kOBJSegmentation;
            IPropertyData data = new PropertyData(devInstObjID, properyId);
            readDataList.Add(data);

            properyId = 9002;
            data = new PropertyData(devInstObjID, properyId);
            readDataList.Add(data);

            properyId = 9001;
            data = new PropertyData(devInstObjID, properyId);
            readDataList.Add(data);
                        
            properyId = Convert.ToInt32(BACnetUtility.eBACnetPropertyIdentifier.kOBJMaxAPDULength);
            data = new PropertyData(devInstObjID, properyId);
            readDataList.Add(data);

            properyId = 44;
            data = new PropertyData(devInstObjID, properyId);
            readDataList.Add(data);

            int rlt = _objectAccessService.ReadPropertyMultiple(deviceId, ref readDataList);
            
            if (rlt == BACnetUtility.kNoError)
            {
                // Values are written back by property ID through SetData, in request order.
                _setPropertyValues(controller.DeviceObject(), readDataList);
            }
        }
        //----------------------------------------------------------------
        private void _retriveStdControllerInfo(IController controller)
        {
            // Issues three single reads with one PropertyData, changing only PropertyId between
            // them. Only segmentation gets a fallback; failed CustomerID or MaxAPDULength reads
            // leave the previous values.
            int deviceId = controller.DeviceId;

            IPropertyData data = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(), 
                                                  controller.DeviceObject()[eBACnetPropertyIdentifier.SegmentationSupported].BACnetPropertyIdentifier);

            int re = ReadPropertySingle.ReadProperty(_objectAccessService, controller, ref data);
                    
            if (re == BACnetUtility.kNoError)
            {
                controller.DeviceObject()[eBACnetPropertyIdentifier.SegmentationSupported].Value = data.Value;
            }
            else
            {
                controller.DeviceObject()[eBACnetPropertyIdentifier.SegmentationSupported].Value = ((int)eBACnetSegmentation.NoSegmentation).ToString();
            }

            data.PropertyId = controller.DeviceObject()[eBACnetPropertyIdentifier.CustomerID].BACnetPropertyIdentifier;

            re = ReadPropertySingle.ReadProperty(_objectAccessService, controller, ref data);

            if (re == BACnetUtility.kNoError)
            {
                controller.DeviceObject().CustomerID.Value = data.Value;
            }

            data.PropertyId = controller.DeviceObject()[eBACnetPropertyIdentifier.MaxAPDULength].BACnetPropertyIdentifier;
            
            re = ReadPropertySingle.ReadProperty(_objectAccessService, controller, ref data);

            if (re == BACnetUtility.kNoError)
            {
                controller.DeviceObject().MaxAPDULength.Value = data.Value;
            }
        }
        //----------------------------------------------------------------
        void _setPropertyValues(ICommProObject commProObj, List<IPropertyData> readDataList)
        {
            // A null object makes this a no-op, although the list is still walked.
            foreach(IPropertyData data in readDataList)
            {
                if (commProObj != null)
                {
                    commProObj.SetData(data.PropertyId, data.Value);
                }
            }
        }
        //----------------------------------------------------------------

        #endregion Protected and Private functions

        #region Private Data Members

        IRemoteDeviceManagementService _remoteDeviceService;
        
        /// <summary>
        /// Used for every property read in both scans and for the controller detail reads.
        /// </summary>
        IObjectAccessService _objectAccessService;

        /// <summary>
        /// Receives new controllers and is searched by _IsIdentified; it can be replaced through
        /// CurrentSite.
        /// </summary>
        ISite _currentSite;

        /// <summary>
        /// Builds FX, third-party and slave controller objects bound to the same driver.
        /// </summary>
        ControllerMaker _controllerFactory;

        #endregion Private Data Members
    }
}
