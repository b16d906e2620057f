namespace JALBERIO.FXCommProBacNet.Engine.Services
{
    using System.Collections.Generic;
    using System;
    using System.Collections;
    using System.IO;

    using JALBERIO.Utilities.DesignByContract;
    using JALBERIO.Utilities.Tracer;
    using JALBERIO.FxCommProBACnet.Driver;
    using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
    using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
    using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
    using JALBERIO.FXCommProBacNet.Engine.Core;
    using JALBERIO.Common.Application.CommPro;
    using JALBERIO.Common.Application.Data;
    using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
    using JALBERIO.FX.Applications.Data;
    using JALBERIO.FXCommProBacNet.Engine.P2P;
    using JALBERIO.FXCommProBacNet.Engine.P2P.Compiler;
    using JALBERIO.CommPro;
    using JALBERIO.BACnet.Core;
    using JALBERIO.CommPro.Compatibility;
    using File = System.IO.File;

	internal class ServicesManager : BaseEngineManager, IServicesManager
	{
        /// <summary>
        ///     Service Completed Event.
        /// </summary>
        public event EventHandler<ServiceEventArgs> ServiceCompletedEvent;
        public event System.EventHandler<ExploreProfileArgs> ExploreProfileEvent;
        public event System.EventHandler<ServiceEventArgs> RemoveProfileEvent;

        public ServicesManager(Worker w,
                               IBACnetDriver d, 
                               PollingManager m,
                               P2PManager p2pMn)
            : base(w, m)
        {
            //EventHandlers

            //The onlineDeviceManager will receive from the driver through the integration layer the 
            //response to the sent requests so that it can forward them to the device communication manager
            _worker.ResultEvent += new FXCommProBacNet.Engine.AsyncEngine.Worker.ResultEventHandler(_workerCallBack);
            _worker.ProgressBarEvent += new FXCommProBacNet.Engine.AsyncEngine.Worker.ProgressBarEventHandler(_workerProgressBarEvent);

            _readP2PInfosProcedure = new ReadP2PInfosProcedure(d.GetService(JALBERIO.FxCommProBACnet.Driver.BACnetServices.ServiceTypeEnum.objectAccess) as IObjectAccessService);
            _readP2PInfosProcedure.BindingRules(p2pMn.BindingRules);

            _remoteDeviceService = d.GetService(JALBERIO.FxCommProBACnet.Driver.BACnetServices.ServiceTypeEnum.RemoteDeviceManagement)
                as IRemoteDeviceManagementService;

            _objectAccessService = d.GetService(JALBERIO.FxCommProBACnet.Driver.BACnetServices.ServiceTypeEnum.objectAccess)
                as IObjectAccessService;


            //Temporary measure: instanciate the PRIVATE TRANSFERT wrapper
            PrivateTransfertWrapper.Instance(d);

            //Init
            _manageProcedureType = new List<ProcedureType>();
            
            _manageProcedureType.Add(ProcedureType.ApplicationDownload);
            _manageProcedureType.Add(ProcedureType.ApplicationUpload);
            _manageProcedureType.Add(ProcedureType.FirmwareDownload);
            _manageProcedureType.Add(ProcedureType.ProfileExplore);
            _manageProcedureType.Add(ProcedureType.ReadCustomItem);
            _manageProcedureType.Add(ProcedureType.WriteCustomItem);
            _manageProcedureType.Add(ProcedureType.P2PTableDownload);
            _manageProcedureType.Add(ProcedureType.P2PTableUpload);
            // ReadP2PInfos is listed, but P2P info reads are sent as ProfileExplore requests with
            // EnableP2Pinfos set.
            _manageProcedureType.Add(ProcedureType.ReadP2PInfos);

            _readCustomProc = new ReadFxCustomItemProcedure(_remoteDeviceService);
            _writeCustomProc = new WriteFxCustomItemProcedure(_remoteDeviceService);

            // Database download is off until a caller enables it. The compatibility check flag
            // keeps its default of false.
            _enableApplicationDatabaseDownload = false;


            _p2pManager = p2pMn;
         
        }

 
        #region "IServicesManager interface"



  

        /// <summary>
        /// Read when each download request is built, not when it runs.
        /// </summary>
        public bool EnableApplicationDatabaseDownload
        {
            get { return _enableApplicationDatabaseDownload; }
            set { _enableApplicationDatabaseDownload = value; }
        }

        public bool EnableApplicationCompatibilityCheck
        {
            get { return _enableApplicationCompatibilityCheck; }
            set { _enableApplicationCompatibilityCheck = value; }
        }

        /// <summary>
        /// Explore the controller profile
        /// </summary>
        /// <param name="c">the controller</param>
        /// <returns>true if ok, else false</returns>
        public bool ExploreControllerProfile(IController c,
                                             OperationServiceProgressCallBack pCallBack)
        {
            bool ret = false;

            // Contract: the controller must be online. An already explored controller still
            // returns false without enqueuing.
            Check.Ensure(c.NetworkStatus == NetworkStatus.Online);
            Controller controller = c as Controller;
            if ((null != controller) && (false == controller.IsProfileExplored) &&
                (NetworkStatus.Online == controller.NetworkStatus))
            {
                // Exploration here never reads P2P info. The result is reported through
                // ExploreProfileEvent.
                _currentRequest = controller.CreateExploreDeviceProfileRequest(0);
                ExploreProfileProcedureParams p = _currentRequest.ProcedureParameters as ExploreProfileProcedureParams;
                p.EnableP2Pinfos = false;

                // The callback is set even when enqueuing failed.
                ret = _enqueueRequest(_currentRequest);
                _operationProgressCallBack = pCallBack;
            } //End if

           return ret;
        }

        /// <summary>
        /// Explore the controller profile
        /// </summary>
        /// <param name="controllers">the controllers</param>
        /// <returns>true if ok, else false</returns>
        public bool ExploreControllerProfile(IList<IController> controllers,
                                             OperationServiceProgressCallBack pCallBack)
        {
            bool ret = false;

            foreach (IController c in controllers)
            {
                // Stops at the first controller that is already explored, offline or refused.
                // Earlier controllers stay queued. An empty list returns false.
                ret = _performExploreProfile(c as Controller);
                if (false == ret)
                {
                    break;
                }
            }

            // The progress callback is kept only if every controller was enqueued.
            if (ret)
            {
                _operationProgressCallBack = pCallBack;
            }

            return ret;
        }


        /// <summary>
        /// Product the time synchronization command to the devices
        /// </summary>
        /// <param name="controller">the controller</param>
        /// <returns>true if ok, else false</returns>
        public bool TimeSynchronization(IController controller, bool UTC)
        {
            bool ret = true;
            // Always returns true. The outcome of the synchronization is not checked, and the
            // controller argument is not used.
            _remoteDeviceService.TimeSynchronization(UTC);
            return ret;
        }

        /// <summary>
        /// Reinitialize the device
        /// </summary>
        /// <param name="controller">the controller</param>
        /// <param name="type">The reinitialize type</param>
        /// <returns>true if ok, else false</returns>
        public bool ReinitializeDevice(IController controller,
                                       ReinitializeDeviceType type)
        {
            bool ret = false;
            // The reinitialize request is always sent with an empty password.
            string password = string.Empty;

            int rc = _remoteDeviceService.ReinitializeDevice(controller.DeviceId,
                                                             (ReinitializeType)type, password);
            // Only a return code of 0 counts as success.
            if (0 == rc)
            {
                ret = true;
            }
            return ret;
        }

        /// <summary>
        /// Downlaod the controller application
        /// </summary>
        /// <param name="controllers">the list of controller</param>
        /// <param name="appFilePath">the application file</param>
        /// <returns>true if ok, else false</returns>
        public bool DownloadApplication(List<IController> controllers, string appFilePath)
        {
            bool ret = true;
            _enqueedRequest = 0;


            // Precondition: the file must exist before polling is stopped or the queue is cleared,
            // so a bad path leaves the running state untouched.
            Check.Require(File.Exists(appFilePath));

            //Stop polling
            _pollingManager.StopPolling();

            //Force de download to be the next request
            _worker.ClearQueue();

            //Make download
            foreach (IController c in controllers)
            {
                //Make sure the controller are FXController
                Check.Require(c is IFxController);

                // The short-circuit stops enqueuing at the first controller that fails.
                // Controllers before it stay queued and the method still returns false.
                ret = ret && _performeDownloadApplication(c as Controller, appFilePath);
            }

            if (0 == _enqueedRequest)
            {
                _pollingManager.StartPolling();
            }

            return ret;
        }


        /// <summary>
        /// Runs several download batches, each with its own application file, as one operation
        /// sharing a single request counter and callback.
        /// </summary>
        public bool DownloadApplication(List<IControllerDownloadList> downloadList,
                                        OperationServiceProgressCallBack pCallBack)
        {
            bool ret = true;
            _enqueedRequest = 0;

            //Stop polling
            _pollingManager.StopPolling();

            //Force de download to be the next request
            _worker.ClearQueue();

            //Make download
            foreach (IControllerDownloadList def in downloadList)
            {
                Check.Require(File.Exists(def.AppFilePath));

                foreach (IController c in def.Controllers)
                {
                    //Make sure the controller are FXController
                    Check.Require(c is IFxController);

                    // The existence of each file is checked only when its entry is reached, so
                    // earlier entries may already be queued when a later check fails.
                    ret = ret && _performeDownloadApplication(c as Controller, def.AppFilePath);
                }
            }

            if (0 == _enqueedRequest)
            {
                _pollingManager.StartPolling();
            }

            // The callback is registered only when every controller was enqueued. On partial
            // failure, queued requests run without progress reporting.
            if (ret)
            {
                _operationProgressCallBack = pCallBack;
            }

            return ret;
        }

        public bool DownloadApplication(List<IController> controllers, string appFilePath, OperationServiceProgressCallBack pCallBack)
        {
            bool ret = true;
            _enqueedRequest = 0;


            Check.Require(File.Exists(appFilePath));

            //Stop polling
            _pollingManager.StopPolling();

            //Force de download to be the next request
            _worker.ClearQueue();

            //Make download
            foreach (IController c in controllers)
            {
                //Make sure the controller are FXController
                Check.Require(c is IFxController);

                ret = ret && _performeDownloadApplication(c as Controller, appFilePath);
            }

            if (0 == _enqueedRequest)
            {
                _pollingManager.StartPolling();
            }

            if (ret)
            {
                _operationProgressCallBack = pCallBack;
            }

            return ret;
        }


        public bool UploadApplication(IController icontroller, string appFile,
                                      OperationServiceProgressCallBack pCallBack)
        {
            bool ret = false;

            //Make sure the controller are FXController
            Check.Require(icontroller is IFxController);


            // Only the empty string is rejected. Null passes this check.
            Check.Require("" != appFile);

            //Launch the upload in background
            ret = _performUploadApplication(icontroller as Controller, appFile);

            if (ret)
            {
                _operationProgressCallBack = pCallBack;
            }

            return ret;
        }

        /// <summary>
        /// Property
        /// </summary>
        public IAppCompatibilityManager AppCompatibilityManager
        {
            get { return _appCompatibilityManager; }
        }

        /// <summary>
        /// Initialize the application compatibility manager.
        /// </summary>
        public void SetAppCompatibilityManager(IAppCompatibilityManager manager)
        {
            _appCompatibilityManager = manager;
        }

       

        public IControllerCompatibilityState CreateControllerCompatibilityState(IController controller)
        {
            return new ControllerCompatibilityState(controller);
        }


        public IControllerDownloadList CreateControllerDownloadList(List<IController> controllers, string appFilePath)
        {
            return new ControllerDownloadList(controllers, appFilePath);
        }

        public void CheckApplicationCompatibility(List<IControllerCompatibilityState> controllers, string appFilePath)
        {
            IAppCompatibilityParams appParam = _appCompatibilityManager.CreateAppParams(appFilePath);
            IDeviceCompatibilityParams deviceParam;

            foreach (IControllerCompatibilityState c in controllers)
            {                
                // When the application file cannot be read, every controller is marked
                // FileReadingError and no device is queried.
                if (appParam == null)
                {
                    c.State = AppCompatibleState.ApplicationError;
                    continue;
                } //End if

                // A null result covers both non-Fx controllers and failures to read device data.
                // Both are reported as DeviceNotCommunicating.
                deviceParam = _createDeviceCompatibilityParams(c.Controller);
                if (deviceParam == null)
                {
                    c.State = AppCompatibleState.DeviceError;
                    continue;
                } //End if

                c.State = _appCompatibilityManager.CheckApplicationCompatibility(appParam, deviceParam);
            } //End foreach
        }


        public AppCompatibleState CheckApplicationCompatibility(IController controller, string appFilePath)
        {
            // Requires a compatibility manager with an open database. The list overload above has
            // no such check.
            Check.Require(((null != _appCompatibilityManager) && (true == _appCompatibilityManager.IsDatabaseOpen)));
 
            // Holds the enum value 0 until one of the branches assigns a real state.
            AppCompatibleState res = 0;

            IDeviceCompatibilityParams deviceParam = _createDeviceCompatibilityParams(controller);
            if (deviceParam == null)
            {
                res = AppCompatibleState.DeviceError;
            } //End if
            else
            {
                res = _appCompatibilityManager.CheckApplicationCompatibility(appFilePath, deviceParam);                
            } //End else

            return res;
        }

        /// <summary>
        /// Launch procedure to upload the p2P table from controler
        /// </summary>
        /// <param name="pCallBack"></param>
        /// <returns></returns>
        public bool P2PUploadTable(bool uploadDiagnostics, OperationServiceProgressCallBack pCallBack)
        {
            bool ret = false;
            Check.Ensure(!(null == _p2pManager));

         
            P2PManager mgr = (_p2pManager as P2PManager);
            // Contract: the network manager's current controller must be an FxController. The
            // table always goes to that controller, never to one chosen by the caller.
            Check.Ensure(mgr.NetworkManager.CurrentController() is FxController);

            FxController c = mgr.NetworkManager.CurrentController() as FxController;
            
            //Stop polling
            _pollingManager.StopPolling();

            //Force the download to be the next request
            _worker.ClearQueue();

            //Request for the operation
            _currentRequest = c.CreateUploadP2PTableRequest(0, uploadDiagnostics);
            // The callback is set before enqueuing so early progress is not lost. It stays set
            // even if enqueuing fails.
            _operationProgressCallBack = pCallBack;

            ret = _enqueueRequest(_currentRequest);

            return ret;

        }

        /// <summary>
        /// Same as the overload above, but without progress reporting. Any callback left over from
        /// an earlier operation still receives this operation's progress.
        /// </summary>
        public bool P2PUploadTable(bool uploadDiagnostics)
        {
            bool ret = false;
            Check.Ensure(!(null == _p2pManager));

            P2PManager mgr = (_p2pManager as P2PManager);
            Check.Ensure(mgr.NetworkManager.CurrentController() is FxController);

            FxController c = mgr.NetworkManager.CurrentController() as FxController;

            //Stop polling
            _pollingManager.StopPolling();

            //Force the download to be the next request
            _worker.ClearQueue();

            //Request for the operation
            _currentRequest = c.CreateUploadP2PTableRequest(0, uploadDiagnostics);

            ret = _enqueueRequest(_currentRequest);

            return ret;
        }
        /// <summary>
        /// Launch procedure to download the P2P table to controllern
        /// </summary>
        /// <param name="pCallBack"></param>
        /// <returns></returns>
        public bool P2PDownloadTable(byte[] streamTableP2P, OperationServiceProgressCallBack pCallBack)
        {
            bool ret = false;
            Check.Ensure(!(null == _p2pManager));


            P2PManager mgr = (_p2pManager as P2PManager);
            Check.Ensure(mgr.NetworkManager.CurrentController() is FxController);

            FxController c = mgr.NetworkManager.CurrentController() as FxController;

            //Stop polling
            _pollingManager.StopPolling();

            //Force the download to be the next request
            _worker.ClearQueue();

            //Request for the operation
            _currentRequest = c.CreateDownloadP2PTableRequest(0);

            //Set param
            P2PProcedureParams param = (P2PProcedureParams)_currentRequest.ProcedureParameters;
            // The table bytes are given to the procedure as they are. They are not checked for
            // null or length here.
            param.TableStream = streamTableP2P;

            _operationProgressCallBack = pCallBack;

            ret = _enqueueRequest(_currentRequest);

            return ret;

        }

        public bool P2PDownloadTable(byte[] streamTableP2P)
        {
            bool ret = false;
            Check.Ensure(!(null == _p2pManager));


            P2PManager mgr = (_p2pManager as P2PManager);
            Check.Ensure(mgr.NetworkManager.CurrentController() is FxController);

            FxController c = mgr.NetworkManager.CurrentController() as FxController;

            //Stop polling
            _pollingManager.StopPolling();

            //Force the download to be the next request
            _worker.ClearQueue();

            //Request for the operation
            _currentRequest = c.CreateDownloadP2PTableRequest(0);

            //Set param
            P2PProcedureParams param = (P2PProcedureParams)_currentRequest.ProcedureParameters;
            param.TableStream = streamTableP2P;

            ret = _enqueueRequest(_currentRequest);

            return ret;

        }

        /// <summary>
        /// Retrieve P2P infos to extend controller profiles with original name point and
        /// better point dataType
        /// </summary>
        /// <param name="c"></param>
        /// <param name="pCallBack"></param>
        /// <returns></returns>
        public bool RetrieveControllerP2PInfo(IController c, OperationServiceProgressCallBack pCallBack)
        {
            bool ret = false;

            Controller controller = c as Controller;
            if (null == controller)
            {
                return ret;
            }

            _currentRequest = controller.CreateExploreDeviceProfileRequest(0);
            ExploreProfileProcedureParams p = _currentRequest.ProcedureParameters as ExploreProfileProcedureParams;
            // P2P info reading reuses the profile-exploration request with this flag set. The
            // result is reported as eReadP2PInfos and the profile is kept if cancelled.
            p.EnableP2Pinfos = true;

            ret = _enqueueRequest(_currentRequest);
            _operationProgressCallBack = pCallBack;
            return ret;
        }

        public bool RetrieveControllerP2PInfo(IP2PControllerInfo controllerInfos, OperationServiceProgressCallBack pCallBack)
        {
            IController cont = null;
            // The first controller with a matching device id is used. When none matches, null is
            // passed to the overload above.
            foreach (IController c in _p2pManager.NetworkManager.ControllerList())
            {
                if (c.DeviceId == controllerInfos.DeviceId)
                {
                    cont = c;
                    break;
                }
            }

            return RetrieveControllerP2PInfo(cont, pCallBack);
        }

        public IP2PManager P2PManager
        {
            get { return _p2pManager; }
        }

        public void P2PFreeResources()
        {
            // Frees P2P manager resources. Queued P2P requests are not removed.
            _p2pManager.Clean();
        }
        /// <summary>
        /// Launch procedure for firmware download
        /// </summary>
        /// <param name="controllers">List of controller to update</param>
        /// <param name="appFilePath">path to Cbpackage file</param>
        /// <param name="pCallBack">call back function called on opration progress update</param>
        /// <returns></returns>
        public bool DownloadFirmware(List<IController> controllers, string appFilePath, OperationServiceProgressCallBack pCallBack)
        {
            // ret reflects only the last online controller. If none is online, nothing is enqueued
            // and false is returned with polling started again.
            bool ret = false;
            _enqueedRequest = 0;

            Check.Require(File.Exists(appFilePath));

            //Stop polling
            _pollingManager.StopPolling();

            //Force de download to be the next request
            _worker.ClearQueue();

            //Make download
            foreach (Controller c in controllers)
            {
                // Offline controllers are silently skipped rather than failing the operation.
                if (NetworkStatus.Online == c.NetworkStatus)
                {
                    //Make sure the controller are FXController
                    Check.Require(c is IFxController);

                    _currentRequest = c.CreatefirmwareDownloadRequest(0);
                    FileProcedureParams param = _currentRequest.ProcedureParameters as FileProcedureParams;
                    param.FileName = appFilePath;

                    // Subscribers are told to drop the profile before the request is queued. The
                    // event fires synchronously on this thread, for every online controller, even
                    // if enqueuing then fails.
                    if (RemoveProfileEvent != null)
                    {
                        RemoveProfileEvent(this, new JALBERIO.FXCommProBacNet.Engine.Services.ServiceEventArgs(JALBERIO.FXCommProBacNet.Engine.ServiceType.eRemovedProfile, c as IController, JALBERIO.FXCommProBacNet.Engine.OperationStatus.eSuccess));
                    }

                    ret = _enqueueRequest(_currentRequest);
                } //End if
            } //End foreach

            if (0 == _enqueedRequest)
            {
                _pollingManager.StartPolling();
            }

            if (ret)
            {
                _operationProgressCallBack = pCallBack;
            }

            return ret;
        }


        public bool ReadFxCustomItem(IFxCustomItem customItem)
        {
            bool ret = false;

            //Create procedure parameter
            ReadCustomItemProcedureParams param = new ReadCustomItemProcedureParams(customItem);

            //Create the Request
            WorkerRequest req = new WorkerRequest(_readCustomProc, ProcedureType.ReadCustomItem,
                                                  param, 2);
            _currentRequest = req;

            
            ret = _enqueueRequest(_currentRequest);

            return ret;

        }

        public bool WriteFxCustomItem(IFxCustomItem customItem)
        {
            bool ret = false;

            //Create procedure parameter
            ReadCustomItemProcedureParams param = new ReadCustomItemProcedureParams(customItem);

            //Create the Request
            WorkerRequest req = new WorkerRequest(_writeCustomProc, ProcedureType.WriteCustomItem, param, 2);
          
            _currentRequest = req;
            ret = _enqueueRequest(_currentRequest);

            return ret;

        }

        /// <summary>
        /// Abort operation
        /// </summary>
        public void AbortCurrentService()
        {
            //Stop current procedure
            _worker.ClearQueue();
            if (null != _currentRequest)
            {

                // Only exploration-type requests are interrupted while running. Other running
                // procedures, such as downloads, continue, but their pending follow-ups are
                // removed by ClearQueue.
                if ((ProcedureType.ProfileExplore == _currentRequest.ProcedureType) ||
                    (ProcedureType.ReadP2PInfos == _currentRequest.ProcedureType)
                    )
                {
                    _worker.AbortCurrentRequest();
                }

            }

            // Clearing the callback and current request means any result still coming from a
            // running download is handled without progress reporting.
            _currentRequest = null;

            if (null != _operationProgressCallBack)
            {
                _operationProgressCallBack = null;
            }

            // Polling is restarted even when the aborted request is still running.
            _pollingManager.StartPolling();
        }

        public void AbortEnqueuedService()
        {
            // Only queued requests are removed. The running one, the current request and the
            // callback are left as they are.
            _worker.ClearQueue();
            _pollingManager.StartPolling();
        }

        #endregion



        #region "Private"

        /// <summary>
        /// Create a device compatibility parameters
        /// for the specified controller
        /// </summary>
        /// <param name="controller">controller</param>
        /// <returns>Device params, null if failed</returns>
        private IDeviceCompatibilityParams _createDeviceCompatibilityParams(IController controller)
        {
            IDeviceCompatibilityParams deviceParams = null;
            // Any failure while reading device data is logged and returns null. Callers treat null
            // as a device that is not communicating.
            try
            {
                //we support only FxController yet
                if (controller is FxController)
                {
                    //cast
                    FxController device = (FxController)controller;

                    //get params
                    ushort familyId = device.FamilyID;
                    ushort customerId = device.CustomerID();
                    // The firmware revision comes from the cached device object, not from a fresh
                    // read.
                    String firmwareRevision = device.DeviceObject()[eBACnetPropertyIdentifier.FirmwareRevision].Value;

                    //create device param
                    deviceParams = _appCompatibilityManager.CreateDeviceParams();

                    //set params
                    deviceParams.FamilyID = familyId;
                    deviceParams.CustomerID = customerId;
                    deviceParams.FwRevision = firmwareRevision;
                } //End if
            }//End try
            catch (Exception ex)
            {
                LogTracer.WriteException (String.Format("{0}._createDeviceParams Error: ", "ServicesManager"), 
                    ex);
            }//End catch

            return deviceParams;
        }

        /// <summary>
		/// Call when a request result is available. Dispatch the treatment
		/// regarding the running operation
		/// </summary>
		/// <param name="sender">sender is the worker</param>
		/// <param name="wea">The result of the request</param>
		private void _workerCallBack(object sender, WorkerEventArgs wea)
        {
            
            //Verify if the result in asynchornous concern this Manager
            if (true == _manageProcedureType.Contains(wea.ProcedureType))
            {
                //Diaptach the result
                _dispatchWorkerResult(wea);

                //Restart the polling procedure in case it was stoped
                _pollingManager.StartPolling();

                // The current request is cleared on every managed result, even when more requests
                // of the same batch are still queued.
                _currentRequest = null;

                // Each result that belongs to this manager counts down the number of requests
                // enqueued by the last operation. Only when the count reaches zero is the progress
                // callback dropped, so a batch of three downloads keeps reporting progress until
                // the third result arrives. The count is reset to zero only by the download
                // methods.
                _enqueedRequest--;
                if (0 >= _enqueedRequest)
                {
                    _operationProgressCallBack = null;
                }

            }//End if
        }//End method _workerCalback


        private void _workerProgressBarEvent(object sender, ProgressBarEventArgs pbea)
        {
            if (null != _operationProgressCallBack)
            {
                // Progress is forwarded only while an operation callback is registered. Once the
                // last enqueued result arrives or an abort happens, progress is dropped.
                _operationProgressCallBack(new ServiceProgressEventArgs((ProcedureProgressState)pbea.UserState, pbea.ProgressBarValue));
            }
        }

        /// <summary>
        /// Launch the download on a specified FXController in
        /// background operation
        /// </summary>
        /// <param name="controller">the controller to download</param>
        /// <param name="appFilePath">the application file to be downloaded</param>
        /// <returns>true if request is added to procedure queue, else false.</returns>
        private  bool _performeDownloadApplication(Controller controller, string appFilePath)
        {
            bool ret = false;

            ICommProApplicationManager commProAppMgr = new CommProApplicationManager();
            // Validation is disabled for this parse.
            IParseContext context = new ParseContext(false); //No validation


            try
            {
                // The application file is parsed for every controller, even when the controller is
                // offline. A load failure is logged and returns false instead of throwing.
                ICommProApplicationBACnet commproApp = 
                commProAppMgr.BuildCommProApplicationBACnet(appFilePath, context, null);

       
                //Polling is already stopped
                //We just verify if the controller is available for the request
                if (NetworkStatus.Online == controller.NetworkStatus)
                {
                    _currentRequest = controller.CreateDownloadApplicationRequest(0);
                    DownloadAppProcedureParams param =
                        _currentRequest.ProcedureParameters as DownloadAppProcedureParams;
                    param.CommProBACnetApplication = commproApp;
                    // The database download choice is copied into each request when it is built,
                    // so changing the property later does not affect requests already queued.
                    param.EnableApplicationDatabaseDownload = _enableApplicationDatabaseDownload;

                   

                    //Fire an event for deleting profile in a clean way before any download request 
                    //arriving
                    if (null != RemoveProfileEvent)
                    {
                        //The event will be raise immediatly, from here
                        RemoveProfileEvent(this, new ServiceEventArgs(ServiceType.eRemovedProfile, 
                        controller as IController, OperationStatus.eSuccess));
                    }

                    ret = _enqueueRequest(_currentRequest);
                } //End if

            } //End try
            catch (ApplicationLoadException ex)
            {
                LogTracer.WriteException("Error load app " + appFilePath, (Exception)ex);
                ret = false;
            }//End catch

            return ret;
        } //End performeDownloadApplication

        /// <summary>
        /// Launch the ExploreDeviceProfile procedure on the specified device 
        /// in background
        /// </summary>
        /// <param name="controller">the controller</param>
        /// <returns>true if the procedure is added to the queue, else false</returns>
        private bool _performExploreProfile(Controller controller)
        {
            bool ret = false;
            if ((null != controller) && (false == controller.IsProfileExplored) &&
                (NetworkStatus.Online == controller.NetworkStatus))
            {
                _currentRequest = controller.CreateExploreDeviceProfileRequest(0);
                ExploreProfileProcedureParams p = _currentRequest.ProcedureParameters as ExploreProfileProcedureParams;
                p.EnableP2Pinfos = false;

                ret = _enqueueRequest(_currentRequest);
            }

            return ret;
        }


        /// <summary>
        /// Launch the Upload controller application procedure in background
        /// </summary>
        /// <param name="controller">the controller</param>
        /// <param name="appfilename">the application file's path</param>
        /// <returns>true if the procedure is added to the queue, else false</returns>
        private bool _performUploadApplication(Controller controller, string appfilename)
        {
            bool ret = false;

            // Precondition: no other request may be current, so uploads cannot be started while
            // any service is pending.
            Check.Require(null == _currentRequest);
            Check.Require ("" != appfilename);

            //We just verify if the controller is available for the request
            if (NetworkStatus.Online == controller.NetworkStatus)
            {
                //Stop polling
                _pollingManager.StopPolling();

                //Force the upload to be the next request
                _worker.ClearQueue();

                _currentRequest = controller.CreateUploadApplicationRequest(0);
                UploadApplicationFileProcedureParams param =
                    _currentRequest.ProcedureParameters as
                    UploadApplicationFileProcedureParams;
                param.FileName = appfilename;

                ret = _enqueueRequest(_currentRequest);

            }

            return ret;
        }

        /// <summary>
        /// Add a request in the queue
        /// </summary>
        /// <param name="request">The requet</param>
        /// <returns>true if ok, else false</returns>
        private bool _enqueueRequest (WorkerRequest request)
        {
            bool ret = false;
            // A full worker queue makes this return false without enqueuing. Callers treat that as
            // a failure of the whole operation.
            if ((null != request) && (false == _worker.IsFull))
            {
                // The counter is raised only when the worker accepts the request. A refused
                // request (null, or queue full) is never counted, so it never delays the release
                // of the progress callback.
                _enqueedRequest++;
                _worker.Enqueue(request);
                ret = true;
            } //End if

            return ret;
        }


        /// <summary>
        /// Dispatch the result of the work
        /// </summary>
        /// <param name="wea">the worker event args result</param>
        private void _dispatchWorkerResult(WorkerEventArgs wea)
        {
            OperationStatus status = OperationStatus.eError;

            //the request has succeed if the result is 0 (no error)
            if (0 == wea.Result)
            {
                status = OperationStatus.eSuccess;
            }
            else if (ProcedureStatus.Cancelled == wea.Status)
            {
                //Cancelled
                status = OperationStatus.eAbort;
            }

            /**************************************
             * Dispatch the result depending on the procedure type
            */
                
            if (wea.ProcedureType == ProcedureType.ApplicationDownload)
            {
                DownloadAppProcedureParams param =
                wea.ProcedureParam as DownloadAppProcedureParams;

                //Verify if an error occure during the download in cleaning the system status
                if (wea.Status == ProcedureStatus.Cancelled)
                {
                    _updateSystemStatus(param.Controller as IController);
                }

                if (null != ServiceCompletedEvent)
                {
                    ServiceEventArgs sea = new ServiceEventArgs(ServiceType.eDownloadApplication,
                                                                param.Controller,
                                                                status);
                    sea.ErrorCode = param.ErrorCode;

                    ServiceCompletedEvent(this, sea);
                }
            } //End if

            else
            {
                if (wea.ProcedureType == ProcedureType.ApplicationUpload)
                {
                    UploadApplicationFileProcedureParams param =
                   wea.ProcedureParam as UploadApplicationFileProcedureParams;

                    if (null != ServiceCompletedEvent)
                    {
                        ServiceEventArgs sea = new ServiceEventArgs(ServiceType.eUploadApplication,
                                                                    param.Controller,
                                                                    status);
                        sea.ErrorCode = (int)param.ErrorCode;

                        ServiceCompletedEvent(this, sea);
                    }
                }
                else
                {
                    if (wea.ProcedureType == ProcedureType.FirmwareDownload)
                    {
                        FileProcedureParams param =
                       wea.ProcedureParam as FileProcedureParams;

                        //Verify if an error occure during the download in cleaning the system status
                        if (wea.Status == ProcedureStatus.Cancelled)
                        {
                            _updateSystemStatus(param.Controller as IController);
                        }

                        if (null != ServiceCompletedEvent)
                        {
                            ServiceEventArgs sea = new ServiceEventArgs(ServiceType.eDownloadfirmware,
                                                                        param.Controller,
                                                                        status);
                            sea.ErrorCode = param.ErrorCode;

                            ServiceCompletedEvent(this, sea);
                        }

                    }
                    else //Explore Profile
                    {
                        if (wea.ProcedureType == ProcedureType.ProfileExplore)
                        {
                            ExploreProfileProcedureParams param =
                                wea.ProcedureParam as ExploreProfileProcedureParams;

                            //Init procedure status are distingue for P2P table and profiles
                            status = OperationStatus.eError;

                            //Check if procedure was cancelled, then remove profile from controller
                            if (wea.Status == ProcedureStatus.Cancelled)
                            {
                                // The profile is unloaded only for a plain exploration. A P2P info
                                // read runs on a controller whose profile must be kept.
                                if (!param.EnableP2Pinfos)
                                {
                                    Controller c = param.Controller as Controller;
                                    Check.Ensure(null != c);
                                    c.UnloadProfile();
                                }

                                status = OperationStatus.eAbort;
                            } //End if



                            //the request has succeed if the result is 0 (no error)
                            //a cancelled profile exploration stays aborted
                            if ((0 == wea.Result) &&
                                (param.EnableP2Pinfos || (wea.Status != ProcedureStatus.Cancelled)))
                            {
                                status = OperationStatus.eSuccess;
                            }

                            // The same procedure type serves both plain exploration and P2P info
                            // reading. The flag set at request time decides which event is raised:
                            // ServiceCompletedEvent with eReadP2PInfos, or ExploreProfileEvent.
                            if (param.EnableP2Pinfos)
                            {

                                if (null != ServiceCompletedEvent)
                                {
                                 
                                    ServiceCompletedEvent(this, new ServiceEventArgs(ServiceType.eReadP2PInfos,
                                                                                     param.Controller,
                                                                                     status));
                                }
                            }
                            else
                            {
                                if (null != ExploreProfileEvent)
                                {
                                    ExploreProfileEvent(this,
                                       new ExploreProfileArgs(param.ExploreProfileReport,
                                                              param.Controller,
                                                              status)
                                     );
                                }
                            }
                        } //End if (wea.ProcedureType == ProcedureType.ProfileExplore)
                        else
                        {
                            if (wea.ProcedureType == ProcedureType.ReadCustomItem || wea.ProcedureType == ProcedureType.WriteCustomItem)
                            {
                                if (null != ServiceCompletedEvent)
                                {
                                    ReadCustomItemProcedureParams param =
                                        wea.ProcedureParam as ReadCustomItemProcedureParams;

                                    ServiceCompletedEvent(this, 
                                                          new FxCustomServiceArgs(param.FxCustomItem,
                                                                                  wea.ProcedureType == ProcedureType.ReadCustomItem ? ServiceType.eReadFxCustomItem : ServiceType.eWriteFxCustomItem, 
                                                                                  status));
                                } //End if
                            } //End ReadCustomItem, WriteCustomItem
                            else
                            {
                                if (wea.ProcedureType == ProcedureType.P2PTableDownload)
                                {
                                    if (null != ServiceCompletedEvent)
                                    {
                                        P2PProcedureParams param = wea.ProcedureParam as P2PProcedureParams;

                                        ServiceCompletedEvent(this, new ServiceEventArgs(ServiceType.eP2PDownload,
                                                                                         param.Controller,
                                                                                         status));

                                     
                                    }
                                }//end if(wea.ProcedureType == ProcedureType.P2PTableDownload)

                                else
                                {
                                    if ((wea.ProcedureType == ProcedureType.P2PTableUpload) && (null != ServiceCompletedEvent))
                                    {
                                        P2PProcedureParams param = wea.ProcedureParam as P2PProcedureParams;

                                        //P2P may have diagnostics
                                        bool res = false;
                                        ServiceType type = ServiceType.eP2PUpload;

                                        if ((OperationStatus.eSuccess == status) && (null != param.TableStream))
                                        {
                                            res = _p2pManager.Decompile(param.TableStream);
                                        } //End if

                                        //Upload diagnostics
                                        if (true == res)
                                        {
                                            // Diagnostics are decoded only when the table decoded
                                            // and the parameters also carry diagnostics. Only then
                                            // is the service type reported as
                                            // eP2PDiagnosticsUpload.
                                            P2PDiagnosticParams diagParam = wea.ProcedureParam as P2PDiagnosticParams;
                                            if (null != diagParam)
                                            {
                                                _p2pManager.DecompileDiagnostics(diagParam.DiagnosticStream);
                                                type = ServiceType.eP2PDiagnosticsUpload;
                                            } //End if
                                        } //End if

                                         //Return status

                                        if (false == res)
                                        {
                                            status = OperationStatus.eError;
                                        }

                                        ServiceCompletedEvent(this, new ServiceEventArgs(type,
                                                                                       param.Controller,
                                                                                       status));


                                    }
                                }
                            }
                        }
                     
                    }
                }
            }

          
            
        }



        /// <summary>
        ///     Update the device object with the latest device status
        ///     In case of the download process has been cancelled.
        /// </summary>
        /// <param name="c"></param>
        private void _updateSystemStatus(IController c)
        {

            int returnValue = 0;
            // Property identifier used both to read from the device and to store the value in the
            // cached device object. Both uses must stay the same.
            int DEVICEOBJECT_SYSTEM_STATUS = 112;
            IPropertyData property = new PropertyData(c.DeviceObject().BACnetObjectIdentifier(), DEVICEOBJECT_SYSTEM_STATUS);
            returnValue = _objectAccessService.ReadProperty(c.DeviceId, ref property);

            // The cached value is replaced only when the read returned 0 and produced valid data.
            // Otherwise the old value is kept and no error is raised.
            if ((returnValue == 0) && (property.IsValid()))
            {
                Check.Invariant(property.IsValid());
                c.DeviceObject().SetData (DEVICEOBJECT_SYSTEM_STATUS,(property.Value));
            } //End if
        } //End off updateSyatemStatus

   
        #endregion



        #region "Private Attributs"

        private IRemoteDeviceManagementService _remoteDeviceService;
        private IObjectAccessService _objectAccessService;
        private IAppCompatibilityManager _appCompatibilityManager;

        //Progression call back
        private OperationServiceProgressCallBack _operationProgressCallBack;

        //Request done if the procedure was succesfull
        private WorkerRequest _currentRequest;


        //flag to indicate if the download of the application database must be done
        bool _enableApplicationDatabaseDownload;
        //flag to indicate if the application compatibility check is enabled or not
        bool _enableApplicationCompatibilityCheck;

        //List containing the procedure type for which the result of the work must be treated
        private List<ProcedureType> _manageProcedureType;

        private ReadP2PInfosProcedure _readP2PInfosProcedure;
        private  ReadFxCustomItemProcedure _readCustomProc;
        private  WriteFxCustomItemProcedure _writeCustomProc;
        private P2PManager _p2pManager;

        //Indicate number of enqueed request in order to reinit operation parameter
        private int _enqueedRequest;



        #endregion
    } //End of class
} //End of namespace
