/*
 * Checks a saved session's controllers against the live BACnet network and reports progress to a
 * BackgroundWorker. Begin stores the worker and its arguments and reads the
 * LoadSessionProcedureParams. It then broadcasts WhoIs, sleeps until a timeout passes and collects
 * the devices that answered. Each saved controller is then matched, slaves by a direct read of
 * their object identifier and the rest by MAC address among the discovered devices, and a matched
 * controller is checked property by property. Results go into each controller's network status,
 * its device SystemStatus and its report code in DevicesInfo, and every controller is added to the
 * site; a controller whose application identifier changed loses its profile and watches through
 * the callback given at construction.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Threading;
using JALBERIO.Utilities.Tracer;

using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Core;
using ISite = JALBERIO.FXCommProBacNet.Engine.Core.ISite;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.Utilities.Threading;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// The progress bar is split into 10 points at start, DEVICES_SCANNING_WEIGHT_PERCENT spread
    /// over the WhoIs wait and DEVICES_LOADING_WEIGHT_PERCENT spread over the controllers.
    /// </summary>
    internal class LoadSessionProcedure : ProgressReportProcedure
    {
        #region DATA MEMBERS

        /// <summary>
        /// devices scanning progress bar weight value in %. 
        /// </summary>
        private const int DEVICES_SCANNING_WEIGHT_PERCENT = 20;

        /// <summary>
        /// devices loading progress bar weight value in %. 
        /// </summary>
        private const int DEVICES_LOADING_WEIGHT_PERCENT = 60;

        /// <summary>
        /// Sends WhoIs and afterwards returns the devices identified by the replies.
        /// </summary>
        private IRemoteDeviceManagementService _remoteDeviceService;

        /// <summary>
        /// Reads device properties, by device instance or through a direct address for slaves.
        /// </summary>
        private IObjectAccessService _objectAccessService;

        /// <summary>
        /// Receives every checked controller; on cancel its controller list is emptied.
        /// </summary>
        private ISite _site;

        /// <summary>
        /// Drops a controller's watches; always invoked right after UnloadProfile.
        /// </summary>
        private RemoveWatchesProc _removeWatches;

        /// <summary>
        /// Set from e.Argument in Begin; every later step reads controllers, network timeouts and
        /// per-MAC device info from it, so Begin must run first.
        /// </summary>
        private LoadSessionProcedureParams _parms;

        /// <summary>
        /// Used to release watches only if the expected controllers don't found.
        /// Overhead workaround for finding not really/kind controllers.
        /// </summary>
        public delegate void RemoveWatchesProc(IController c);
        #endregion

        #region CONSTRUCTORS

        /// <summary>
        /// Both services are fetched from the driver by type and cast directly, so a driver
        /// returning another type makes the constructor throw InvalidCastException.
        /// </summary>
        public LoadSessionProcedure(IBACnetDriver IDriver, ISite site, RemoveWatchesProc rWs)
            : base()
        {
            this._remoteDeviceService = (IRemoteDeviceManagementService)IDriver.GetService(ServiceTypeEnum.RemoteDeviceManagement);
            this._objectAccessService = (IObjectAccessService)IDriver.GetService(ServiceTypeEnum.objectAccess);
            this._site = site;
            this._removeWatches = rWs;
        }
        #endregion

        #region IProcedure interface

        /// <summary>
        /// Returns true whatever the check finds; outcomes reach the caller through controller
        /// state, the site and the DevicesInfo report codes.
        /// </summary>
        public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            bool bRes = true;

            // Stored before the check, which polls the worker's CancellationPending.
            _worker = worker;
            this._eDoWorkEventArgs = e;
            //Reset the progress value
            this.ProgressValue = 0;

            //Add 10% for network scanning start
            this._updateProgressBar(10, null);

            //Get loading session procedure parameters
            this._parms = (LoadSessionProcedureParams)e.Argument;

            //Check for devices consistency
            this._checkDevicesConsistency();

            return bRes;
        }

        private bool _checkDevicesConsistency()
        {
            bool bRes = false;
            bool bContinue = true;
            bool bIsDeviceConsistent = false;
            bool bFound = false;
            List<IBACnetDeviceInfo> _deviceInfos = null;
            HiPerformanceTimer _timer = null;

            _timer = new HiPerformanceTimer();
            double pollWaitTimeOut = this._parms.NetParams.WhoIsWaitTimeOut;
            // Broadcasts WhoIs over instances 0 to 4194302; the service gathers the replies, and
            // they are read only after the wait below.
            this._remoteDeviceService.WhoIs(0, 4194302);
            // Progress per wait pass is 20 divided by the timeout, e.g. a timeout of 10 gives 2
            // points per pass; since each pass sleeps 1050 ms, the total added depends on how many
            // passes fit before the timer exceeds the timeout.
            float iForEachIteraction = DEVICES_SCANNING_WEIGHT_PERCENT / (float)pollWaitTimeOut;

            _timer.Start();
            //FindCntrl loop is necessary to check the FindCntrl procedure result.
            while (bContinue)
            {
                // Wait BACnet 'I am' messages, waiting also for low-end controllers response
                if (_timer.ElapsedTime() > pollWaitTimeOut || _worker.CancellationPending)
                {
                    bContinue = false;
                }
                else
                {
                    // Keeps the loop from spinning while replies arrive; a cancel or an expired
                    // timeout is noticed at most one sleep late.
                    Thread.Sleep(1050);
                    this._updateProgressBar(iForEachIteraction, null);
                    Console.WriteLine(ProgressValue);
                }
            }

            _timer.Stop();
            // Taken after the window closes, so replies arriving later play no part in this check.
            _deviceInfos = this._remoteDeviceService.GetIdentifiedDevicesInfo();

            // Loading share per controller, e.g. 4 controllers give 60 / 4 = 15 points each; with
            // no controllers the loop below never runs.
            float iForEachCtrl = DEVICES_LOADING_WEIGHT_PERCENT / (float)this._parms.Controllers.Count;

            foreach (IController ctrl in this._parms.Controllers)
            {
                // Reset for each controller so a previous controller's result cannot carry over.
                bFound = false;
                bIsDeviceConsistent = false;
                // A zero step refreshes the bar with this controller's info before its check;
                // DevicesInfo must hold an entry for every controller's MAC address.
                this._updateProgressBar(0, this._parms.DevicesInfo[ctrl.MacAddress]);
                Thread.Sleep(200);

                // Slave controllers do not answer WhoIs, so they are probed directly by reading
                // the object identifier through their direct address.
                if(ctrl is ISlaveController)
                {
                    // The instance in the reply's object identifier is what gets compared with the
                    // controller's DeviceId.
                    int deviceName = BACnetUtility.MakeObjIdentifier(8, 4194303);
                    IPropertyData pName = new PropertyData(deviceName, (int)BACnetPropertyIdentifier.ObjectIdentifier);
                    DirectAddressParameter adr = new DirectAddressParameter((ctrl as ISlaveController).DirectAddressPars);
                    // A return of 0 counts as found; any other code leaves the controller not
                    // found.
                    bFound = (this._objectAccessService.ReadProperty(adr, ref pName, this._parms.NetParams.PingWaitTimeOut) == 0);

                    if (bFound)
                    {
                        deviceName = BACnetUtility.GetObjInstanceFromObjIdentifier(pName.Value);
                        // The slave path passes the direct address network, while non-slaves pass
                        // the network number from their WhoIs reply.
                        bIsDeviceConsistent = _checkDeviceConsistency(adr.Network, deviceName, ctrl);
                    }
                }
                else 
                {
                    // Linear search of the discovered devices by MAC address; the first match ends
                    // it.
                    foreach (IBACnetDeviceInfo deviceInfo in _deviceInfos)
                    {
                        bFound = false;
                        bIsDeviceConsistent = false;

                        // On cancel every controller already added to the site loses its profile
                        // and watches, the site list is emptied and the check stops, so no
                        // remaining controller is added.
                        if (this._worker.CancellationPending)
                        {
                            foreach (IController controller in this._site.Controllers())
                            {
                                this._removeProfileAndWatchesFromController(controller);
                            }
                            this._site.Controllers().Clear();
                            return bRes;
                        }
                        if (ctrl.MacAddress == deviceInfo.MacAddress)
                        {
                            //Check for device consistency
                            bIsDeviceConsistent = this._checkDeviceConsistency(deviceInfo.NetworkNumber, deviceInfo.DeviceInstance, ctrl);
                            bFound = true;
                            break;
                        }
                    }
                }
                // Reached without a consistency check, since a match always calls
                // _checkDeviceConsistency, which writes its own code.
                if (!bFound)
                {
                    this._parms.DevicesInfo[ctrl.MacAddress].SetReportCode(SerializationResult.eDeviceNotFound);
                }

                // Consistency alone picks the status: a device that was found but mismatches is
                // marked NonOperational and Offline, just like a missing one.
                string systemStatus = bIsDeviceConsistent ? CommProConverter.ToBACnetSystemStatus(eBACnetSystemStatus.Operational) : CommProConverter.ToBACnetSystemStatus(eBACnetSystemStatus.NonOperational);
                // Applied next through a cast to Controller, so every entry in Controllers must be
                // a Controller instance.
                NetworkStatus netStatus = bIsDeviceConsistent ? NetworkStatus.Online : NetworkStatus.Offline;
                ((Controller)ctrl).SetNetworkStatus(netStatus);
                ctrl.DeviceObject().SystemStatus.Value = systemStatus;

                this._updateProgressBar(iForEachCtrl, this._parms.DevicesInfo[ctrl.MacAddress]);
                // Added whatever their state, so the site ends with all saved controllers unless a
                // cancel empties it.
                this._site.Controllers().Add(ctrl);
            }
            Console.WriteLine(ProgressValue);

            return bRes;
        }

        /// <summary>
        /// Returns true only when DeviceId matches, all reads succeed and every compared property
        /// matches, with an application identifier mismatch still counting as a match. Every path
        /// ends by writing one report code for the controller's MAC, replacing any earlier one.
        /// </summary>
        private bool _checkDeviceConsistency(int networkNumber, int deviceInstance, IController loadedCntrl)
        {
            bool bRes = false;
            int iErrCode = -1;
            IPropertyData prop = null;
            SerializationResult serRes = SerializationResult.eDeviceSuccessLoaded;
            //Add the BACnet properties to check for multiple properties read
            List <IPropertyData> _props = new List<IPropertyData>();
            // Every read addresses the saved device object's identifier.
            int objectIdentifier = loadedCntrl.DeviceObject().BACnetObjectIdentifier();

            //Check for controller consistency
            if (deviceInstance == loadedCntrl.DeviceId)
            {
                //Segmentation supported
                prop = new PropertyData(objectIdentifier, (int)BACnetPropertyIdentifier.SegmentationSupported);
                _props.Add(prop);

                //Max APDU
                prop = new PropertyData(objectIdentifier, (int)BACnetPropertyIdentifier.MaxAPDULength);
                _props.Add(prop);

                //System status
                prop = new PropertyData(objectIdentifier, (int)BACnetPropertyIdentifier.SystemStatus);
                _props.Add(prop);

                if (loadedCntrl is FxController)
                {
                    //FamilyID
                    prop = new PropertyData(objectIdentifier, (int)BACnetPropertyIdentifier.FamilyID);
                    _props.Add(prop);

                    //Application ID
                    prop = new PropertyData(objectIdentifier, (int)BACnetPropertyIdentifier.ApplicationID);
                    _props.Add(prop);

                    //Application version
                    prop = new PropertyData(objectIdentifier, (int)BACnetPropertyIdentifier.ApplicationSoftwareVersion);
                    _props.Add(prop);

                    //Firmware revision
                    prop = new PropertyData(objectIdentifier, (int)BACnetPropertyIdentifier.FirmwareRevision);
                    _props.Add(prop);

                    // FxController reads all seven properties in one request addressed by device
                    // instance.
                    iErrCode = this._objectAccessService.ReadPropertyMultiple(deviceInstance, ref _props);
                }
                else 
                {
                    // Other controllers read the three common properties one at a time, stopping
                    // at the first failure with eDeviceNotFound.
                    foreach (IPropertyData foreachProp in _props)
                    {
                        prop = foreachProp;
                        iErrCode = ReadPropertySingle.ReadProperty(this._objectAccessService, loadedCntrl, ref prop);
                        if (iErrCode != 0)
                        {
                            serRes = SerializationResult.eDeviceNotFound;
                            break;
                        }
                    }
                }

                // A nonzero code from either read path reports the device as not found.
                if (iErrCode == 0)
                {
                    // Each value is stored into the device object in list order; the first failed
                    // comparison stops the walk, so later values are not stored.
                    foreach (IPropertyData item in _props)
                    {
                        // Firstly check if the controller is still the same... 
                        switch (item.PropertyId)
                        {
                            case (int)BACnetPropertyIdentifier.SegmentationSupported:
                                {
                                    // Stored even on mismatch, so afterwards the device object
                                    // holds the live value.
                                    bRes = loadedCntrl.DeviceObject().SegmentationSupported.Value == item.Value;
                                    loadedCntrl.DeviceObject().SetData(item.PropertyId, item.Value);
                                    if (!bRes)
                                    {
                                        serRes = SerializationResult.eDeviceInconsistent;
                                    }
                                    break;
                                }
                            case (int)BACnetPropertyIdentifier.MaxAPDULength:
                                {
                                    bRes = loadedCntrl.DeviceObject().MaxAPDULength.Value == item.Value;
                                    loadedCntrl.DeviceObject().SetData(item.PropertyId, item.Value);
                                    if (!bRes)
                                    {
                                        serRes = SerializationResult.eDeviceInconsistent;
                                    }
                                    break;
                                }
                            case (int)BACnetPropertyIdentifier.FamilyID:
                                {
                                    bRes = loadedCntrl.DeviceObject().FamilyID.Value == item.Value;
                                    loadedCntrl.DeviceObject().SetData(item.PropertyId, item.Value);
                                    if (!bRes)
                                    {
                                        serRes = SerializationResult.eFamilyIdMismatch;
                                    }
                                    break;
                                }
                            case (int)BACnetPropertyIdentifier.ApplicationID:
                                {
                                    //The App ID for FX or IPC2 controllers is mutable.
                                    //If the mismatch occurs, this is only a warning
                                    //Is necessary to check if the IPC2/FX controller has the same old app id
                                    //to try to get his old profile
                                    bRes = loadedCntrl.DeviceObject().ApplicationID.Value == item.Value;
                                    loadedCntrl.DeviceObject().SetData(item.PropertyId, item.Value);
                                    if (!bRes)
                                    {
                                        serRes = SerializationResult.eApplicationIdMismatch;
                                        // The mismatch is downgraded: the code
                                        // eApplicationIdMismatch is kept, the profile and watches
                                        // are removed, and bRes is reset so the walk continues;
                                        // the cases after it set no code, so this code survives.
                                        this._removeProfileAndWatchesFromController(loadedCntrl);
                                        bRes = true;
                                    }
                                    break;
                                }
                            case (int)BACnetPropertyIdentifier.ApplicationSoftwareVersion:
                                {
                                    //The App Version for FX or IPC2 controllers is mutable.
                                    bRes = true;
                                    loadedCntrl.DeviceObject().SetData(item.PropertyId, item.Value);
                                    break;
                                }
                            default:
                                {
                                    // SystemStatus and FirmwareRevision land here and are stored
                                    // without comparison.
                                    bRes = true;
                                    loadedCntrl.DeviceObject().SetData(item.PropertyId, item.Value);
                                    break;
                                }
                        }

                        if (!bRes)
                        { break; }
                    }
                }
                else
                {
                    serRes = SerializationResult.eDeviceNotFound;
                }
            }
            else
            {
                // No properties are read when the instance differs.
                serRes = SerializationResult.eDeviceIdMismatch;
            }

            this._parms.DevicesInfo[loadedCntrl.MacAddress].SetReportCode(serRes);

            return bRes;
        }

        /// <summary>
        /// c must be a Controller and the callback must have been given at construction.
        /// </summary>
        private void _removeProfileAndWatchesFromController(IController c)
        {
            ((Controller)c).UnloadProfile();
            this._removeWatches(c);
        }

        public override void Cancel()
        {
            // Only works after Begin has stored the event args; the check loops themselves watch
            // the worker's CancellationPending.
            this._eDoWorkEventArgs.Cancel = true;
        }
        #endregion
    }
}
