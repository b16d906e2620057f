/*
 * Runs the box-flow test wizard for VMA devices chosen from the controller list. The constructor
 * keeps the controllers whose family ID is in the VMA config file and subscribes to the worker's
 * result and progress events. ReadTable, ReadLastTestResult and StartTest each queue one procedure
 * on the worker, and _worker_ResultEvent sorts finished requests by their parameter type and
 * raises the wizard events. When a start request succeeds, a background thread queues the
 * complete-test procedure about once a second until the result handler sees completion or aborts
 * the thread. When a start or complete request is cancelled, the test enable value is written to
 * zero on every selected device that was online.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.CommPro.VMA;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.CommPro.VMA.ObjectModel;
using System.Threading;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using System.Collections;
using JALBERIO.FXCommProBacNet.Engine.Services;


namespace JALBERIO.FXCommProBacNet.Engine.FxVMA
{
    /// <summary>
    /// Drives the box-flow test wizard: it queues worker procedures and turns their results into
    /// wizard events.
    /// </summary>
    internal class FxVMAWizardManager : IFxVMAWizardManager
    {
        /// <summary>
        /// Used both as the polling period of the complete-test loop and as the pause before
        /// devices are disabled.
        /// </summary>
        const int TIME_INTERVAL = 1000; //DO NOT CHANGE THIS TIME TO NOT AFFECT THE TRENDLOG REQUEST TIME
        #region class attributes
        /// <summary>
        /// usato per visualizzare le label nello stato del test.
        /// </summary>
        private float _estimatedTestTime;

        /// <summary>
        /// numero di opassi totali.
        /// </summary>
        private int _numOfSteps;

        /// <summary>
        /// fattore di moltiplicazione per la velocità dei campioni di temprtatura buona riletta da file di configurazione.
        /// </summary>
        private float _factor;

        /// <summary>
        /// informa se il test è stato completato
        /// </summary>
        private bool _isTestCompleted;

        /// <summary>
        /// Contiene il valore di settlingTime come valore di default inviato al FWB.
        /// </summary>
        private int _settlingTimeDefault;

        /// <summary>
        /// Contiene il valore dello stato attuale della progress bar.
        /// </summary>
        int _progressValue;

        /// <summary>
        /// List of fxVMA famileIDs.
        /// </summary>
        private List<string> _fxVMAFamilyIDs;


        /// <summary>
        /// List for Error Messages.
        /// </summary>
        List<ErrorMessage> _errorMessages;

        /// <summary>
        /// List of fxVMA devices.
        /// </summary>
        List<IFxVMADeviceData> _vmaTestData;

        /// <summary>
        /// Created anew by each ReadTable call and handed to its procedure parameters. It stays
        /// null, and so does KOfxVmaDevList(), until ReadTable has run.
        /// </summary>
        List<IFxVMADeviceData> _KOfxVmaDevList;


        /// <summary>
        /// a piece of memory that knows which controllers (FCEs only) are currently in simulating mode.
        /// </summary>
        private Dictionary<string, int> _stepCounters;


        /// <summary>
        /// Scanned in full on every _getControllerByAddress call and during construction.
        /// </summary>
        private IEnumerable<IController> _cntrls;


        BoxFlowTestStartProcedure _testStartProc;
        /// <summary>
        /// Created once in the constructor and reused by every polling request, so its
        /// ProgressMessageEvent subscription outlives a single run.
        /// </summary>
        BoxFlowCompleteTestProcedure _completeTestProc;
        BoxFlowReadTestTableProcedure _readTestParamsProc;
        BoxFlowReadLastTestResultProcedure _readLastTestResultProc;

        BoxFlowReadLastTestResultProcedureParams _readLastTestResultProcParams;
        BoxFlowReadTestTableProcedureParams _readTestParamsProcParams;
        /// <summary>
        /// Polling thread of the running test. It is aborted by StopTest and by the complete-test
        /// result handler.
        /// </summary>
        private Thread _t;

        private Worker _worker;
        private IBACnetDriver _driver;

        /// <summary>
        /// Overwritten by every queued request, from the caller's thread and from the polling
        /// thread.
        /// </summary>
        WorkerRequest _currentRequest;

        #endregion

        #region class events
        public event System.EventHandler<System.EventArgs> TestStartEvent;
        public event System.EventHandler<System.EventArgs> StopTestEvent;
        public event System.EventHandler<System.EventArgs> TestEndEvent;
        public event JALBERIO.CommPro.VMA.VMAPBarHandler TestProgressBarUpdateEvent;
        public event EventHandler<TestProgressEventArgs> TestProgressEvent;
        public event EventHandler<ProgressMessageEventArgs> ProgressMessageEvent;
        public event System.EventHandler<System.EventArgs> ReadLastResultEvent;
        public event System.EventHandler<System.EventArgs> ReadLastResultEventError;
        public event System.EventHandler<System.EventArgs> ReadTableEvent;
        #endregion

        #region cstr
        internal FxVMAWizardManager( IEnumerable<IController> cntrls, IBACnetDriver driver, Worker worker)
        {
            _cntrls = cntrls;
            _worker = worker;

            _driver = driver;

            _errorMessages = new List<ErrorMessage>();
            _vmaTestData = new List<IFxVMADeviceData>();

            // Needs _cntrls already set. It also loads _factor and _settlingTimeDefault from the
            // config file, and ReadTable later passes the settling time on.
            _initFxVmaData();  // Init VMA device list

            // Subscribed only after the device list is built, so results always refer to a
            // populated _vmaTestData.
            _worker.ResultEvent += new Worker.ResultEventHandler(_worker_ResultEvent);
            _worker.ProgressBarEvent += new Worker.ProgressBarEventHandler(_worker_ProgressBarEvent);

            // Receives the lookup method instead of the list, so the procedure resolves addresses
            // against the current controllers.
            _completeTestProc = new BoxFlowCompleteTestProcedure(_getControllerByAddress);

        }
        #endregion

        #region class properties

        public List<ErrorMessage> ErrorMessages
        {
            get { return _errorMessages; }
        }

        public float EstimatedTestTime
        {
            set { _estimatedTestTime = value; }
            get { return _estimatedTestTime; }
        }

        public int NumOfSteps
        {
            set { _numOfSteps = value; }
            get { return _numOfSteps; }
        }

        public float Factor { get { return _factor; } }

        #endregion

        /// <summary>
        /// Clean up managed resources.
        /// </summary>
        public void FreeResources()
        {
            // A new delegate with the same target and method compares equal, so this removes the
            // handler added in the constructor.
            _worker.ResultEvent -= new Worker.ResultEventHandler(_worker_ResultEvent);
            _worker.ProgressBarEvent -= new Worker.ProgressBarEventHandler(_worker_ProgressBarEvent);
            TestProgressBarUpdateEvent = null;
            TestProgressEvent = null;
            ReadTableEvent = null;
            TestEndEvent = null;
            ProgressMessageEvent = null;
        }

        #region class methods

        public List<IFxVMADeviceData> IFxVMADeviceDatas()
        {
            return _vmaTestData;
        }

        public List<IFxVMADeviceData> KOfxVmaDevList()
        {
            return _KOfxVmaDevList;
        }

        public bool ReadLastTestResult()
        {
            bool retVal = false;

            _readLastTestResultProcParams = new BoxFlowReadLastTestResultProcedureParams(_vmaTestData);
            _readLastTestResultProc = new BoxFlowReadLastTestResultProcedure(_getControllerByAddress);
            // Passes every known device, not just the selected ones. The result arrives later
            // through ReadLastResultEvent or ReadLastResultEventError.
            _currentRequest = new WorkerRequest(_readLastTestResultProc, ProcedureType.GenericCustomPlugInType, _readLastTestResultProcParams, 2);

            // create Queue
            if (_currentRequest != null && !_worker.IsFull)
            {
                int code_err = _worker.Enqueue(_currentRequest);

                retVal = (code_err == 0) ? true : false;
            }
            return retVal;
        }

        public bool ReadTable()
        {
            bool retVal = false;

            _KOfxVmaDevList = new List<IFxVMADeviceData>();
            
            // The new list and the shared error list are passed by reference, so the procedure's
            // changes show through KOfxVmaDevList() and ErrorMessages.
            _readTestParamsProcParams = new BoxFlowReadTestTableProcedureParams(_vmaTestData, _KOfxVmaDevList, _settlingTimeDefault, _errorMessages);
            // The read-table procedure reads objects through the driver's object-access service,
            // which is cast to IObjectAccessService here.
            _readTestParamsProc = new BoxFlowReadTestTableProcedure((IObjectAccessService)_driver.GetService(ServiceTypeEnum.objectAccess), _getControllerByAddress);
            _currentRequest = new WorkerRequest(_readTestParamsProc, ProcedureType.GenericCustomPlugInType, _readTestParamsProcParams, 2);

            // create Queue
            if (_currentRequest != null && !_worker.IsFull)
            {
                int code_err = _worker.Enqueue(_currentRequest);

                retVal = (code_err == 0) ? true : false;
            }

            return retVal;
        }


        public bool StartTest()
        {
            bool retVal = false;

            string constValue = FxVMAUtils.GetConstFromResx(eFxVMALocalization.CONST_TRANSMIT.ToString());

            // The transmit message is raised before queueing, so subscribers see it even if the
            // queue is full.
            if (TestProgressEvent != null)
                TestProgressEvent(this, new TestProgressEventArgs(constValue));

            // Select Rows to be tested
            List<IFxVMADeviceData> selectedList = new List<IFxVMADeviceData>();
            // Only devices marked ToBeTested are started. The later complete-test polling still
            // receives the whole _vmaTestData.
            foreach (IFxVMADeviceData devData in _vmaTestData)
                if (devData.ToBeTested)
                    selectedList.Add(devData);

            BoxFlowTestStartProcedureParams _startProcParams = new BoxFlowTestStartProcedureParams(selectedList);
            _testStartProc = new BoxFlowTestStartProcedure(_getControllerByAddress);
            _currentRequest = new WorkerRequest(_testStartProc, ProcedureType.GenericCustomPlugInType, _startProcParams, 2);

            // create Queue
            if (_currentRequest != null && !_worker.IsFull)
            {
                int code_err = _worker.Enqueue(_currentRequest);
                retVal = (code_err == 0) ? true : false;
            }
            return retVal;

        }


        public bool StopTest()
        {
            bool retVal = false;

            // Cancels the worker's running request first and then kills the polling loop, so no
            // further complete-test requests get queued.
            _worker.AbortCurrentRequest();
            
            if (_t != null) 
                _t.Abort();

            return retVal;
        }

        #region private methods

        /// <summary>
        /// Scan device list and select VMA devices.
        /// </summary>
        private void _initFxVmaData()
        {
            string deviceName = string.Empty;
            string macAddress = string.Empty;
            string DeviceType = string.Empty;
            string AppID = string.Empty;

            // Fills the family ID list, factor and settling default through ref before any
            // controller is matched.
            FxVMAUtils.ReadFxVMAConfigFile(ref _fxVMAFamilyIDs, ref _factor, ref _settlingTimeDefault);
            foreach (IController cntrl in _cntrls)
            {
                // Controllers that are not IFxController are skipped.
                if (cntrl is IFxController)
                {
                    IFxController fx = (IFxController)cntrl;
                    deviceName = fx.Name;
                    macAddress = fx.MacAddress.ToString();
                    // FamilyID is written as "0x" plus four uppercase hex digits, e.g. 418 gives
                    // "0x01A2". Contains compares exact strings, so config entries must use this
                    // form.
                    DeviceType = "0x" + fx.FamilyID.ToString("X4");
                    AppID = fx.ApplicationID().ToString();

                    if (_fxVMAFamilyIDs.Contains(DeviceType))
                    {
                        IFxVMADeviceData dev = new FxVMADeviceData(deviceName, macAddress, AppID);
                        _vmaTestData.Add(dev);
                    }
                }
            }
        }

        /// <summary>
        /// Help method to force a disable all the vma devices after abort
        /// </summary>
        private void _disableAllFxVMABoxFlowTest()
        {
            byte[] objBoxFlowDev = null;
            byte[] controllerData = null;
            // Waits one interval before writing to the devices.
            Thread.Sleep(TIME_INTERVAL);//needed for simualtions

            foreach (IFxVMADeviceData item in this._vmaTestData)
            {
                // Only devices that were selected and online during the test get the disable
                // write.
                if (item.ToBeTested && item.NetStatusDuringTest == eFxVMANetworkStatus.Online)
                {
                    try
                    {
                        // Throws for an address that is not a number from 0 to 255. The catch then
                        // marks the device NetError.
                        Convert.ToByte(item.Address);
                        IController device = _getControllerByAddress(item.Address);

                        // Uses the enable item of the device's first test object.
                        IFxCustomNetworkItem boxFlowObject = item.IBoxFlowTestObjects[0][eBoxFlowTestItem.eTestEnable];
                        // Encodes the value 0 in the item's own type to clear the enable flag.
                        objBoxFlowDev = Converter.ValueToRaw(boxFlowObject.Item.Type, boxFlowObject.Item.Type.CreateValue(0), true);


                        // The reference is parsed as hex, e.g. "1A2B" gives 0x1A2B. Reversing the
                        // bytes puts them in 0x1A, 0x2B order for controllerData[0..1] on a
                        // little-endian machine.
                        byte[] data = BitConverter.GetBytes(Convert.ToUInt16(boxFlowObject.Reference, 16));
                        Array.Reverse(data);  // numero_da_far_variare 
                        controllerData = new byte[3];
                        Array.Copy(data, 0, controllerData, 0, 2);   //copy reference value
                        // Only the low byte of the factor, cast to short, goes into
                        // controllerData[2].
                        Array.Copy(BitConverter.GetBytes(((short)(boxFlowObject.Item.Type.TypeInfo.Factor))), 0, controllerData, 2, 1);   //copy factor value

                        // Convert.ToInt32 with base 16 accepts the "0x" prefix and turns all bits
                        // set into -1.
                        int errorCode = PrivateTransfertWrapper.WriteCpData(device.DeviceId, Convert.ToInt32("0xFFFFFFFF", 16) /*ObjInstance*/, controllerData/*ControllerData*/, objBoxFlowDev/*TrdData*/);
                    }
                    catch
                    {
                        // Any failure on one device marks only that device and moves on to the
                        // next.
                        item.NetStatusDuringTest = eFxVMANetworkStatus.NetError;
                        continue;
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// actually performs the test.
        /// </summary>
        private void _executeTest()
        {
            // Resets the state on each run so an earlier completion does not end the new loop at
            // once.
            _isTestCompleted = false;

            _stepCounters = new Dictionary<string, int>(); // contains information about device simulation status
            _progressValue = 0;
            
            BoxFlowCompleteTestProcedureParams _completeTestProcParams = new BoxFlowCompleteTestProcedureParams(_vmaTestData, _estimatedTestTime, _stepCounters, ref _progressValue);

            try
            {
                // Progress messages from the shared procedure are relayed through
                // _completeTestProc_ProgressMessageEvent while this run lasts.
                _completeTestProc.ProgressMessageEvent += new VMAPMessageHandler(_completeTestProc_ProgressMessageEvent);

                // The loop ends only when the result handler sets _isTestCompleted or aborts this
                // thread. Each pass queues one new request without checking IsFull.
                while (!_isTestCompleted)
                {
                    // Reuses the same parameter object, so progress and step counters carry over
                    // between polls.
                    _currentRequest = new WorkerRequest(_completeTestProc, ProcedureType.GenericCustomPlugInType, _completeTestProcParams, 1);
                    _worker.Enqueue(_currentRequest);

                    Thread.Sleep(TIME_INTERVAL); // period must be approx 1 sec
                }

            }
            catch (ThreadAbortException)
            {
                _isTestCompleted = true;
                //Abort
            }
            catch (Exception)
            {
                _isTestCompleted = true;
                //Abort
            }
            finally
            {
                // This runs on every exit, so the handler is also removed when the thread is
                // aborted, even though ThreadAbortException is rethrown at the end of its catch block.
                _completeTestProc.ProgressMessageEvent -= new VMAPMessageHandler(_completeTestProc_ProgressMessageEvent);
            }

        }

        /// <summary>
        /// Compares the MacAddress strings and keeps scanning after a match, so the last matching
        /// controller wins. Returns null when none matches.
        /// </summary>
        private IController _getControllerByAddress(string addr)
        {
            IController retVal = null;
            foreach (IController ctrl in _cntrls)
            {
                if (ctrl.MacAddress.ToString() == addr)
                {
                    retVal = ctrl;
                }
            }
            return retVal;
        }

        #region worker event handlers

        /// <summary>
        /// Gestisce la risposta all'azione del worker.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="wea"></param>  
        void _worker_ResultEvent(object sender, WorkerEventArgs wea)
        {
            // Requests of other procedure types are ignored. The parameter object's type picks the
            // branch.
            if (wea.ProcedureType == ProcedureType.GenericCustomPlugInType)
            {
                //start test
                if (wea.ProcedureParam is BoxFlowTestStartProcedureParams)
                {
                    BoxFlowTestStartProcedureParams generalResult = wea.ProcedureParam as BoxFlowTestStartProcedureParams;
                    string messageDownload = generalResult.ReportMessage;

                    // A cancelled start never launches the polling thread. It disables the devices
                    // and raises StopTestEvent.
                    if (wea.Status == ProcedureStatus.Cancelled)
                    {
                        _disableAllFxVMABoxFlowTest();

                        if (StopTestEvent != null)
                            StopTestEvent(this, new System.EventArgs());
                        return;
                    }


                    // The report message of the start procedure is raised even when the start did
                    // not succeed.
                    if (TestProgressEvent != null)
                        TestProgressEvent(this, new TestProgressEventArgs(messageDownload)); // close WIZ

                    if (TestStartEvent != null)
                        TestStartEvent(this, new System.EventArgs()); // open WIZ


                    // A background thread, so it does not keep the process alive. _t is replaced
                    // on each successful start.
                    _t = new Thread(this._executeTest);
                    _t.Name = "ExecuteTest";
                    _t.IsBackground = true;
                    _t.Start();
                    return;


                }


                //read file
                if (wea.ProcedureParam is BoxFlowReadTestTableProcedureParams)
                {
                    _ = (BoxFlowReadTestTableProcedureParams)wea.ProcedureParam;

                    // Raised whatever wea.Result holds. Subscribers read the outcome from the
                    // shared device and error lists.
                    if (ReadTableEvent != null)
                        ReadTableEvent(this, new System.EventArgs());
                    return;
                }

                //last result
                if (wea.ProcedureParam is BoxFlowReadLastTestResultProcedureParams)
                {
                    // Only kNoError raises ReadLastResultEvent. Any other code raises
                    // ReadLastResultEventError.
                    if ((int)wea.Result == BACnetUtility.kNoError)
                    {
                        _ = (BoxFlowReadLastTestResultProcedureParams)wea.ProcedureParam;

                        if (ReadLastResultEvent != null)
                            ReadLastResultEvent(this, new System.EventArgs());
                        return;
                    }
                    else
                    {
                        if (ReadLastResultEventError != null)
                            ReadLastResultEventError(this, new System.EventArgs());
                        return;
                    }

                }

                //complete test
                if (wea.ProcedureParam is BoxFlowCompleteTestProcedureParams)
                {
                    BoxFlowCompleteTestProcedureParams completeTestResult = (BoxFlowCompleteTestProcedureParams)wea.ProcedureParam;

                    if (wea.Status == ProcedureStatus.Cancelled)
                    {
                        // Stops the polling thread before the disable writes, so no more
                        // complete-test requests are queued.
                        if (_t != null) 
                            _t.Abort();

                        _disableAllFxVMABoxFlowTest();

                        if (StopTestEvent != null)
                            StopTestEvent(this, new System.EventArgs());
                        return;
                    }
                    else if ((int)wea.Result == BACnetUtility.kNoError && completeTestResult.IsComplete && !this._isTestCompleted)
                    {
                        _isTestCompleted = completeTestResult.IsComplete;

                        if (_t != null)
                            _t.Abort();

                        if (TestEndEvent != null)
                            TestEndEvent(this, new System.EventArgs());
                    }
                }
            }
        }

        /// <summary>
        /// Forwards the worker's progress value with this manager as the sender.
        /// </summary>
        void _worker_ProgressBarEvent(object sender, ProgressBarEventArgs pbea)
        {
            if (TestProgressBarUpdateEvent != null)
                TestProgressBarUpdateEvent(this, new VMAPBarEventArgs(pbea.ProgressBarValue));

        }

        /// <summary>
        /// Relays the step message, the current step and the end flag from the complete-test
        /// procedure, with this manager as the sender.
        /// </summary>
        void _completeTestProc_ProgressMessageEvent(object sender, ProgressMessageEventArgs oea)
        {
            if (ProgressMessageEvent != null)

                ProgressMessageEvent(this, new ProgressMessageEventArgs(oea.Message, oea.CurrentStep, oea.TestEnd));
        }
        #endregion

        #endregion
    }
}
