/*
 * Runs the box-flow test on VMA devices through the plugin's worker queue. The constructor reads
 * the config file and keeps each device whose family ID is listed there. It also subscribes to the
 * plugin's result and progress events. ReadTable, ReadLastTestResult and StartTest each enqueue a
 * procedure and report only whether the request was queued. The outcome comes back through
 * _IN2ClientPlugin_WorkerResultEvent, which tells the steps apart by the type of their params
 * object and raises the matching event. A started test is polled from a background thread until a
 * completion result arrives, and a stop or cancel writes 0 to the test-enable item on each device
 * under test.
 */
using System;
using System.Collections.Generic;
using System.Resources;
using System.Threading;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FXCommProN2.Plugin;
using JALBERIO.FxCommProN2.FxVMAPlugin.Procedures;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;
using JALBERIO.FXCommProN2.FxVMAPlugin;

namespace JALBERIO.FxCommProN2.FxVMAPlugin
{
    public partial class FxVMAWizardManager
    {

        #region Fields

        private const int kPollingTime = 30000;
        /// <summary>
        /// Milliseconds that the polling thread sleeps between two complete-test requests.
        /// </summary>
        private const int TIME_INTERVAL = 5000;

        private IN2ClientPlugin _IN2ClientPlugin;

        private List<IFxVMADeviceData> _vmaTestData;
        /// <summary>
        /// Replaced by a new empty list on each ReadTable call and handed to the read-table
        /// procedure to fill; null until ReadTable has been called.
        /// </summary>
        private List<IFxVMADeviceData> _KOfxVmaDevList;

        /// <summary>
        /// Created once and handed to every read-table request; nothing here clears it, so it is
        /// shared across calls.
        /// </summary>
        private List<ErrorMessage> _errorMessages;

        /// <summary>
        /// Copied into the complete-test params when the polling thread starts, so it must be set
        /// before the start result arrives.
        /// </summary>
        private float _estimatedTestTime;
        private int _numOfSteps;

        /// <summary>
        /// One instance serves every polling request of every run; its DataReceivedEvent handler is
        /// added at the start of a run and removed at its end.
        /// </summary>
        private BoxFlowCompleteTestProcedure _completeTestProc;
        private BoxFlowTestStartProcedure _testStartProc;
        private BoxFlowReadTestTableProcedureParams _readTestParamsProcParams;
        private BoxFlowReadTestTableProcedure _readTestParamsProc;
        private BoxFlowReadLastTestResultProcedureParams _readLastTestResultProcParams;
        private BoxFlowReadLastTestResultProcedure _readLastTestResultProc;

        /// <summary>
        /// Holds only the most recently enqueued request; every read, start and poll overwrites it.
        /// </summary>
        private WorkerRequest _currentRequest;
        private Object _csLock;

        private List<string> _fxVMAFamilyIDs;
        /// <summary>
        /// Filled, with the family IDs and _settlingTimeDefault, by the config read in
        /// _initFxVmaData.
        /// </summary>
        private float _factor;
        private ResourceManager _rsm;
        private int _settlingTimeDefault;

        /// <summary>
        /// Polling thread; null until the first start result that is not cancelled, and aborted by
        /// StopTest, by a cancelled poll or by completion.
        /// </summary>
        private Thread _t;
        /// <summary>
        /// Loop condition of the polling thread: cleared when a run begins, and set by the result
        /// handler thread on completion or by the polling thread itself when it ends on an
        /// exception.
        /// </summary>
        private bool _isTestCompleted;
        /// <summary>
        /// A new dictionary for each run, shared with that run's complete-test params, so counts
        /// start fresh.
        /// </summary>
        private Dictionary<string, int> _stepCounters;
        /// <summary>
        /// Reset to 0 for each run and passed by ref into the params constructor.
        /// </summary>
        private int _progressValue;
        /// <summary>
        /// Fixed key handed to every complete-test params instance.
        /// </summary>
        Guid kCompleteTestProcedureKey = new Guid("872FBD59-6CC4-4067-88FE-4E05D2E0640E");

        #endregion

        #region Events

        public event ProgressBarHandler TestProgressBarUpdateEvent;
        public event EventHandler<TestProgressEventArgs> TestProgressEvent;
        public event EventHandler<EventArgs> ReadTableEvent;
        public event EventHandler<EventArgs> ReadLastResultEvent;
        public event EventHandler<EventArgs> ReadLastResultEventError;
        public event EventHandler<EventArgs> TestStartEvent;
        public event EventHandler<EventArgs> TestEndEvent;
        public event EventHandler<EventArgs> StopTestEvent;
        public event EventHandler<ProgressMessageEventArgs> ProgressMessageEvent;

        #endregion

        #region Costructors

        /// <summary>
        /// Order matters: the plugin must be stored and _vmaTestData created before _initFxVmaData,
        /// because that method walks the plugin's Devices and adds to the list.
        /// </summary>
        public FxVMAWizardManager(IN2ClientPlugin p, ResourceManager rsm)
        {

            _rsm = rsm;
            _IN2ClientPlugin = p;

            _vmaTestData = new List<IFxVMADeviceData>();

            _initFxVmaData();

            _IN2ClientPlugin.WorkerResultEvent += new WorkerResultHandler(_IN2ClientPlugin_WorkerResultEvent);
            _IN2ClientPlugin.WorkerProgressWorkEvent += new WorkerProgressWorkHandler(_IN2ClientPlugin_WorkerProgressWorkEvent);

            _completeTestProc = new BoxFlowCompleteTestProcedure();

            _errorMessages = new List<ErrorMessage>();

            _csLock = new object();

        }

        #endregion

        #region Properties

        public float EstimatedTestTime
        {
            get { return _estimatedTestTime; }
            set { _estimatedTestTime = value; }
        }

        public int NumOfSteps
        {
            get { return _numOfSteps; }
            set { _numOfSteps = value; }
        }

        public IN2ClientPlugin IN2ClientPlugin
        {
            get { return _IN2ClientPlugin; }
        }


        public int SettlingTimeDefault
        {
            get { return _settlingTimeDefault; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns the live list, so a caller's changes to ToBeTested decide which devices
        /// StartTest sends.
        /// </summary>
        public List<IFxVMADeviceData> IFxVMADeviceDatas()
        {
            return _vmaTestData;
        }

        /// <summary>
        /// only KO fxVma devices after test
        /// </summary>
        public List<IFxVMADeviceData> KOfxVmaDevList()
        {
            return _KOfxVmaDevList;
        }

        public List<ErrorMessage> ErrorMessages
        {
            get { return _errorMessages; }
        }

        /// <summary>
        /// Each call starts a new KO list, so devices found in an earlier read are dropped; when
        /// the procedure finishes, the result handler raises ReadTableEvent.
        /// </summary>
        public bool ReadTable()
        {

            bool ok = false;

            _KOfxVmaDevList = new List<IFxVMADeviceData>();

            _readTestParamsProcParams = new BoxFlowReadTestTableProcedureParams(_vmaTestData, _KOfxVmaDevList, _settlingTimeDefault, _errorMessages);
            _readTestParamsProc = new BoxFlowReadTestTableProcedure();
            _currentRequest = new WorkerRequest(_readTestParamsProc, ProcedureType.GenericCustomPlugInType, _readTestParamsProcParams, IN2PluginBehavior.WorkerPriorityNormal);
            ok = _IN2ClientPlugin.EnqueueWorkerRequest(_currentRequest);

            return ok;

        }

        /// <summary>
        /// When this finishes, a Success result raises ReadLastResultEvent and any other result
        /// raises ReadLastResultEventError.
        /// </summary>
        public bool ReadLastTestResult()
        {

            bool ok = false;

            _readLastTestResultProcParams = new BoxFlowReadLastTestResultProcedureParams(_vmaTestData);
            _readLastTestResultProc = new BoxFlowReadLastTestResultProcedure();
            _currentRequest = new WorkerRequest(_readLastTestResultProc, ProcedureType.GenericCustomPlugInType, _readLastTestResultProcParams, IN2PluginBehavior.WorkerPriorityNormal);
            ok = _IN2ClientPlugin.EnqueueWorkerRequest(_currentRequest);

            return ok;

        }

        void _readLastTestResultProc_ProblemReadLastResult(object sender)
        {
            if (ReadLastResultEventError != null)
                ReadLastResultEventError(this, new EventArgs());
        }

        /// <summary>
        /// Raises the start message before queuing, then sends only devices with ToBeTested set; if
        /// none are marked, an empty list is sent.
        /// </summary>
        public bool StartTest()
        {

            bool ok = false;

            string message = FxVMAUtils.GetGenericConstFromResx(_rsm, "MESS_START_TEST");
            if (TestProgressEvent != null)
                TestProgressEvent(this, new TestProgressEventArgs(message));

            List<IFxVMADeviceData> toBeTestedVMADevData = new List<IFxVMADeviceData>();

            foreach (IFxVMADeviceData ifxvmaDev in _vmaTestData)
            {
                if (ifxvmaDev.ToBeTested)
                    toBeTestedVMADevData.Add(ifxvmaDev);
            }

            BoxFlowTestStartProcedureParams testStartProcParams = new BoxFlowTestStartProcedureParams(toBeTestedVMADevData);

            _testStartProc = new BoxFlowTestStartProcedure();
            _currentRequest = new WorkerRequest(_testStartProc, ProcedureType.GenericCustomPlugInType, testStartProcParams, IN2PluginBehavior.WorkerPriorityNormal);
            ok = _IN2ClientPlugin.EnqueueWorkerRequest(_currentRequest);

            return ok;

        }

        /// <summary>
        /// The steps run in order: drop the queued request, stop the polling thread so no more
        /// polls are enqueued, write 0 to test-enable, then tell listeners.
        /// </summary>
        public bool StopTest()
        {

            bool ok = false;

            _IN2ClientPlugin.AbortCurrentRequest();

            if (_t != null)
                _t.Abort();
            
            _disableAllFxVMABoxFlowTest();

            if (StopTestEvent != null)
                    StopTestEvent(this, new EventArgs());
            
            return ok;

        }

        public float Factor
        {
            get { return _factor; }
        }

        /// <summary>
        /// Removing a new delegate instance works because delegates compare equal when they share a
        /// target and method; the listed events are cleared so this object holds no more
        /// subscribers.
        /// </summary>
        public void FreeResources()
        {
            _IN2ClientPlugin.WorkerResultEvent -= new WorkerResultHandler(_IN2ClientPlugin_WorkerResultEvent);
            _IN2ClientPlugin.WorkerProgressWorkEvent -= new WorkerProgressWorkHandler(_IN2ClientPlugin_WorkerProgressWorkEvent);
            TestProgressBarUpdateEvent = null;
            TestProgressEvent = null;
            ReadTableEvent = null;
            TestEndEvent = null;
            ProgressMessageEvent = null;
        }

        #endregion

        #region Private Method

        /// <summary>
        /// A device is kept only if it is an IFxDevice and its FamilyID is in the configured list;
        /// the ref call must fill _fxVMAFamilyIDs before the loop.
        /// </summary>
        private void _initFxVmaData()
        {

            FxVMAUtils.ReadFxVMAConfigFile(ref _fxVMAFamilyIDs, ref _factor, ref _settlingTimeDefault);

            foreach (IN2Device n2Dev in _IN2ClientPlugin.Devices)
            {

                if (n2Dev is IFxDevice && _fxVMAFamilyIDs.Contains((n2Dev as IFxDevice).FamilyID))
                {
                    IFxVMADeviceData vmaDev = new FxVMADeviceData(n2Dev as IFxDevice);
                    _vmaTestData.Add(vmaDev);
                }

            }

        }

        /// <summary>
        /// Passes the plugin's progress-bar args on unchanged, with this manager as sender.
        /// </summary>
        private void _IN2ClientPlugin_WorkerProgressWorkEvent(object sender, ProgressBarEventArgs wea)
        {

            if (TestProgressBarUpdateEvent != null)
                TestProgressBarUpdateEvent(this, wea);

        }

        /// <summary>
        /// Only GenericCustomPlugInType results are handled; results of any other type are ignored.
        /// </summary>
        private void _IN2ClientPlugin_WorkerResultEvent(object sender, WorkerEventArgs wea)
        {

            // All procedures of this plugin share ProcedureType.GenericCustomPlugInType, so the params type
            // decides which step has finished.
            if (wea.ProcedureType == ProcedureType.GenericCustomPlugInType)
            {

                if (wea.ProcedureParam is BoxFlowTestStartProcedureParams)
                {
                    BoxFlowTestStartProcedureParams paramas = wea.ProcedureParam as BoxFlowTestStartProcedureParams;

                    string message = paramas.ReportMessage;
                    if (TestProgressEvent != null)
                        TestProgressEvent(this, new TestProgressEventArgs(message));

                    // A cancelled start writes 0 to test-enable and starts no polling thread.
                    if (wea.Status == ProcedureStatus.Cancelled)
                    {
                        _disableAllFxVMABoxFlowTest();
                        if (StopTestEvent != null)
                            StopTestEvent(this, new EventArgs());
                    }
                    else
                    {
                        if (TestStartEvent != null)
                            TestStartEvent(this, new EventArgs());

                        // A background thread, so an unfinished poll loop does not keep the
                        // process alive.
                        _t = new Thread(_executeTest);
                        _t.Name = "ExecuteTest";
                        _t.IsBackground = true;
                        _t.Start();
                    }
                }
                else if (wea.ProcedureParam is BoxFlowReadTestTableProcedureParams)
                {
                    BoxFlowReadTestTableProcedureParams paramas = (BoxFlowReadTestTableProcedureParams)wea.ProcedureParam;
                    if (ReadTableEvent != null)
                        ReadTableEvent(this, new EventArgs());
                }
                else if (wea.ProcedureParam is BoxFlowReadLastTestResultProcedureParams)
                {

                    // Any result other than Success counts as a read error, whatever the status.
                    if (wea.Result != ProcedureResult.Success)
                    {
                        if (ReadLastResultEventError != null)
                            ReadLastResultEventError(this, new EventArgs());
                    }
                    else
                    {
                        BoxFlowReadLastTestResultProcedureParams paramas = (BoxFlowReadLastTestResultProcedureParams)wea.ProcedureParam;
                        if (ReadLastResultEvent != null)
                            ReadLastResultEvent(this, new EventArgs());
                    }
                }
                else if (wea.ProcedureParam is BoxFlowCompleteTestProcedureParams)
                {
                    BoxFlowCompleteTestProcedureParams paramas = (BoxFlowCompleteTestProcedureParams)wea.ProcedureParam;

                    // A cancelled poll ends the run just as StopTest does, except that the current
                    // request is not aborted.
                    if (wea.Status == ProcedureStatus.Cancelled)
                    {
                        if (_t != null)
                            _t.Abort();

                        _disableAllFxVMABoxFlowTest();
                        if (StopTestEvent != null)
                            StopTestEvent(this, new EventArgs());

                    }
                    else if (wea.Result == ProcedureResult.Success && paramas.IsComplete)
                    {
                        // Only a successful, complete result ends the run; a successful but
                        // incomplete one falls through, and the thread enqueues another poll after
                        // the next interval.
                        _isTestCompleted = paramas.IsComplete;

                        // The abort lands in the thread's ThreadAbortException handler, and its
                        // finally removes the data-received handler.
                        if(_t != null)
                            _t.Abort();

                        if (TestEndEvent != null)
                            TestEndEvent(this, new EventArgs());
                    }

                }

            }

        }

        /// <summary>
        /// Only ProgressMessageEventArgs are forwarded; any other OperationEventArgs from the
        /// procedure is dropped.
        /// </summary>
        private void _completeTestProc_DataReceivedEvent(object sender, OperationEventArgs oea)
        {
            if (oea is ProgressMessageEventArgs)
            {
                ProgressMessageEventArgs e = oea as ProgressMessageEventArgs;
                if (ProgressMessageEvent != null)
                    ProgressMessageEvent(this, e);
            }
        }

        /// <summary>
        /// Writes 0 to the test-enable item of the first box-flow test object on each device that
        /// was to be tested and was online during the test. A failure on one device marks it
        /// NetworkStatus.Offline and moves on to the next.
        /// </summary>
        private void _disableAllFxVMABoxFlowTest()
        {

            byte n2Address;
            IFxCustomNetworkItem item;

            foreach (IFxVMADeviceData vmaDev in _vmaTestData)
            {

                if (vmaDev.ToBeTested && vmaDev.NetStatusDuringTest == NetworkStatus.Online)
                {
                    try
                    {

                        // Convert.ToByte throws for an address outside 0 to 255; the catch below
                        // then marks the device offline.
                        n2Address = Convert.ToByte(vmaDev.IN2Device.N2Address);
                        // Throws if the device has no box-flow test object or no test-enable item,
                        // which is also caught below.
                        item = vmaDev.IBoxFlowTestObjects[0][eBoxFlowTestItem.eTestEnable];
                        vmaDev.IN2Device.ValueProvider.WriteCustomPointValue(n2Address, item.Reference, item.Item.Type.CreateValue(0));

                    }
                    catch
                    {
                        vmaDev.NetStatusDuringTest = NetworkStatus.Offline;
                    }
                }

            }

        }

        /// <summary>
        /// Body of the polling thread: each pass enqueues the same params object at high priority,
        /// so step counters and progress carry over from poll to poll.
        /// </summary>
        private void _executeTest()
        {
            _isTestCompleted = false;
            _stepCounters = new Dictionary<string, int>();
            _progressValue = 0;
            BoxFlowCompleteTestProcedureParams completeTestProcParams = new BoxFlowCompleteTestProcedureParams(_vmaTestData, _estimatedTestTime, _rsm, _stepCounters, ref _progressValue, kCompleteTestProcedureKey);
            try
            {

                _completeTestProc.DataReceivedEvent += new OperationStatusHandler(_completeTestProc_DataReceivedEvent);

                // Ends only when the result handler reports completion or the thread leaves
                // through an exception.
                while (!_isTestCompleted)
                {
                    _currentRequest = new WorkerRequest(_completeTestProc, ProcedureType.GenericCustomPlugInType, completeTestProcParams, IN2PluginBehavior.WorkerPriorityHigh);
                    _IN2ClientPlugin.EnqueueWorkerRequest(_currentRequest);
                    Thread.Sleep(TIME_INTERVAL);
                }
            }
            catch (ThreadAbortException)
            {
                // Reached when StopTest or the result handler aborts the thread.
                _isTestCompleted = true;
            }
            catch (Exception e)
            {
                _isTestCompleted = true;
            }
            finally
            {
                // Removing the handler here stops the next run's subscription from adding a second
                // copy.
                _completeTestProc.DataReceivedEvent -= new OperationStatusHandler(_completeTestProc_DataReceivedEvent);
            }

        }

        #endregion

    }

}
