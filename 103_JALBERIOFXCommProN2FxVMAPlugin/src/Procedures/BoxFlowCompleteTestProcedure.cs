/*
 * Runs one polling pass of a box-flow test over a set of VMA devices on a BackgroundWorker. Begin
 * reads each active device's TestStatus output, advances a per-device step counter when the status
 * changes, and sends progress messages and worker progress while all devices move in step. When
 * every active device reports status 5, 6 or 7, or no device is active, it downloads each device's
 * result table into its first test object and writes 0 to its TestEnable item. The step counters,
 * progress value and device list live in the params object passed as the worker argument, and the
 * counter dictionary is shared with whoever created that object.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.ComponentModel;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FXCommProN2.FxVMAPlugin;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.Common.Types;
using System.Resources;


namespace JALBERIO.FxCommProN2.FxVMAPlugin.Procedures
{
    /// <summary>
    /// This is the worker argument for the complete-test procedure. The step counter dictionary is
    /// held by reference, so counters added, raised or removed by the procedure are seen by the
    /// code that supplied it.
    /// </summary>
    class BoxFlowCompleteTestProcedureParams : ProcedureParamsGuid
    {
        private IList<IFxVMADeviceData> _fxVmaDevList;
        // estimated test time
        private float _estimatedTestTime;
        // resource for globalization
        private ResourceManager _rsm;
        // dictionary of test step counters (one counter for each actuator)
        private Dictionary<string, int> _stepCounters;
        // flag di fine test
        private bool _isComplete;
        // message for dialog's progress bar 
        private int _progressValue;

        public BoxFlowCompleteTestProcedureParams(IList<IFxVMADeviceData> fxVmaDevs, float time, ResourceManager rsm, Dictionary<string, int> stepCounters, ref int progressValue, Guid g) : base(g)
        {
            _fxVmaDevList = fxVmaDevs;
            // The time is stored scaled by 1000; for example, 90 becomes 90000.
            _estimatedTestTime = time * 1000;
            _rsm = rsm;
            _stepCounters = stepCounters;
            _isComplete = false;
            // The ref value is copied once here. Later progress updates change ProgressValue only,
            // not the caller's variable.
            _progressValue = progressValue;
        }
        
        public float EstimatedTestTime
        {
            get { return _estimatedTestTime; }
        }

        public IList<IFxVMADeviceData> FxVmaDevs
        {
            get { return _fxVmaDevList; }
        }

        public ResourceManager Rsm
        {
            get { return _rsm; }
        }

        public Dictionary<string, int> StepCounters
        {
            get { return _stepCounters; }
        }

        public bool IsComplete
        {
            get { return _isComplete; }
            set { _isComplete = value; }
        }

        public int ProgressValue
        {
            get { return _progressValue; }
            set { _progressValue = value; }
        }
    }

    class BoxFlowCompleteTestProcedure : IProcedure
    {
        protected DoWorkEventArgs _eDoWorkEventArgs;
        protected BackgroundWorker _worker;
        protected BoxFlowCompleteTestProcedureParams _params;
        // dictionary of test step counters (one for each actuator)
        private Dictionary<string, int> _stepCounters;

        public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;

        /// <summary>
        /// Returns false on an early cancel, or on any exception after raising DeviceOfflineEvent.
        /// Otherwise it returns true, including while the test is still running and after a cancel
        /// seen mid-way.
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return false;
            }

            try
            {
                _worker = worker;

                _eDoWorkEventArgs = e;
                // The worker argument must be this params type, or the cast throws and the catch
                // below reports the device offline.
                _params = (BoxFlowCompleteTestProcedureParams)e.Argument;
                _stepCounters = _params.StepCounters;
                
                bool startTest = true;
                
                if (!_worker.CancellationPending)
                {
                    // The status pass returns true once the test has finished on all active
                    // devices, so startTest being false means the results should be fetched.
                    startTest = !_readAllFxVMAStatus();
                }

                if(_worker.CancellationPending)
                {
                    Cancel();
                }
                else if(!startTest)
                {
                    // Analisi dei dati
                    // scarico la tabella dati
                    _params.IsComplete = true;
                    // IsComplete is set before the download, so it stays true even if reading a
                    // result table fails.
                    _readAllFxVMAResult(_params.Rsm);

                    // spengo i flag test enable
                    byte n2Ad;
                    IFxCustomNetworkItem custItem;
                    foreach (IFxVMADeviceData dev in _params.FxVmaDevs)
                    {
                        // Devices marked offline during the status pass are skipped, so no write
                        // is attempted on them.
                        if (dev.ToBeTested && dev.NetStatusDuringTest == NetworkStatus.Online)
                        {
                            n2Ad = System.Convert.ToByte(((IN2Device)(dev.IN2Device)).N2Address);
                            // The TestEnable item of the first test object supplies both the
                            // reference and the value type used to write 0.
                            custItem = dev.IBoxFlowTestObjects[0][eBoxFlowTestItem.eTestEnable];
                            dev.IN2Device.ValueProvider.WriteCustomPointValue(n2Ad, custItem.Reference,
                                custItem.Item.Type.CreateValue(0));
                        }
                    }
                }

            }
            catch 
            {
                if (DeviceOfflineEvent != null)
                {
                    DeviceOfflineEvent(this);
                }
                return false;
            }

            return true;
        }

        public void Cancel()
        {
            _eDoWorkEventArgs.Cancel = true;
        }

        /// <summary>
        /// Polls the TestStatus output of each active device. It returns true only when every
        /// device read reports status 5, 6 or 7; any other status or any read error makes it false,
        /// and with no active device it returns true. A device's counter is raised on each change
        /// to status 1, 3 or 4, and messages and progress go out only while all counters agree.
        /// </summary>
        private bool _readAllFxVMAStatus()
        {
            ICommProN2ValueProvider provider = null;
            byte bNodeN2Address;
            bool r = true;
            int i;

            string message;
            bool found = false;
            int stepCounter;

            StringBuilder messageBuilder = new StringBuilder();

            int testSteps = 0;
            bool allFxVMADevsRunning;
            int stepCounterRef;
            int counterOfflineVMA;
            IValue current;

            int necessaryProgressValue = 0;
            // legge stato test effettuato
            foreach (IFxVMADeviceData fxVma in _params.FxVmaDevs)
            {
                if (fxVma.ToBeTested && fxVma.NetStatusDuringTest == NetworkStatus.Online)
                {
                    // Counters are keyed by the N2 address string. A new device starts at -1, so
                    // its first change to status 1 brings it to 0.
                    if (!_stepCounters.ContainsKey(((IN2Device)fxVma.IN2Device).N2Address))
                    {
                        _stepCounters.Add(((IN2Device)fxVma.IN2Device).N2Address, -1);
                    }

                    found = true;
                    // primo box: tutti i box condividono le stesse variabili di stato!!!
                    IBoxFlowTestObject tmpObj = fxVma.IBoxFlowTestObjects[0];

                    bNodeN2Address = System.Convert.ToByte(((IN2Device)(fxVma.IN2Device)).N2Address);
                    provider = fxVma.IN2Device.ValueProvider;

                    i = 0;
                    // Finds the output named TestStatus by linear search; i then indexes that
                    // output.
                    while (i <fxVma.IBoxFlowTestObjects[0].Outputs.Count)
                    {
                        if (fxVma.IBoxFlowTestObjects[0].Outputs[i].Item.Name.Equals("TestStatus"))
                        {
                            break;
                        }
                        i++;
                    }
                    IFxCustomNetworkItem read = fxVma.IBoxFlowTestObjects[0].Outputs[i];
                    try
                    {
                        current = provider.ReadRawMemory(bNodeN2Address, read.Reference, read.Item.Type.ID);

                        // The read value is an enum whose state value is the status number checked
                        // below.
                        stepCounter = System.Convert.ToInt32(((IEnumValue)current).ToState().Value);
                        if (stepCounter != 7 && stepCounter != 6 && stepCounter != 5)
                        {
                            r = false;
                        }

                        // The new value is compared with the one stored on the item at the end of
                        // the previous pass. This way counters and messages react only to a change
                        // of status, not to every poll.
                        if (!current.Equals(read.Item.Value))
                        {
                            if (stepCounter == 3 || stepCounter == 4 || stepCounter == 1)
                            {
                                _stepCounters[((IN2Device)fxVma.IN2Device).N2Address]++;
                            }

                            messageBuilder.Remove(0, messageBuilder.Length);
                            allFxVMADevsRunning = true;
                            stepCounterRef = -2;
                            counterOfflineVMA = 0;

                            foreach (IFxVMADeviceData fv in _params.FxVmaDevs)
                            {
                                if (fv.NetStatusDuringTest == NetworkStatus.Online && fv.ToBeTested)
                                {
                                    // Despite its name, this counts the devices that are still
                                    // online and marked to be tested.
                                    counterOfflineVMA++;
                                }
                            }
                            
                            // Counters must exist for exactly the active devices and all hold the
                            // same value. For example, counters 2 and 2 let messages through,
                            // while 2 and 1 hold them back until the other device reaches the same
                            // step.
                            if(_stepCounters.Count == counterOfflineVMA)
                            {
                                foreach (KeyValuePair<string, int> item in _stepCounters)
                                {
                                    if (stepCounterRef == -2)
                                    {
                                        stepCounterRef = item.Value;
                                    }
                                    else
                                    {
                                        if (stepCounterRef != item.Value)
                                        {
                                            allFxVMADevsRunning = false;
                                            break;
                                        }
                                    }
                                }
                            }
                            else
                            {
                                allFxVMADevsRunning = false;
                            }

                            if (allFxVMADevsRunning)
                            {
                                // messaggi da mostrare in stato Idle
                                switch (stepCounter)
                                {
                                    // Status 1 adds a fixed 10 to the progress bar as well as
                                    // showing its message.
                                    case 1:
                                        // start position
                                        message = FxVMAUtils.GetGenericConstFromResx(_params.Rsm, "MESS_DRIVES_START_POSITION");
                                        messageBuilder.AppendFormat("{0}", message);
                                        // Update progress bar
                                        _updateProgressBar(10);
                                        break;
                                    case 3:
                                        // away from start position
                                        message = FxVMAUtils.GetGenericConstFromResx(_params.Rsm, "MESS_DRIVES_AWAY_FROM_START_POSITION");
                                        messageBuilder.AppendFormat("{0}", message);
                                        break;
                                    case 4:
                                        // back to start position
                                        message = FxVMAUtils.GetGenericConstFromResx(_params.Rsm, "MESS_DRIVES_BACK_TO_START_POSITION");
                                        messageBuilder.AppendFormat("{0}", message);
                                        break;
                                }

                                if (stepCounter == 3 || stepCounter == 4)
                                {
                                    // Steps are doubled unless hysteresis is one-way; for example,
                                    // 4 steps two-way gives 8.
                                    testSteps = tmpObj.BoxFlowTestParams.TestSteps;
                                    testSteps = tmpObj.BoxFlowTestParams.TestHysteresis 
                                        == TestHysteresis.eOneWay ? testSteps : testSteps * 2;

                                    // update progress
                                    necessaryProgressValue = (int)(90 / testSteps) * _stepCounters[((IN2Device)fxVma.IN2Device).N2Address];
                                    // The target progress is (90 / steps) × counter in integer
                                    // arithmetic. For example, 8 steps gives 11 per step, so
                                    // counter 3 aims at 33, and the message reads ". Step 3 - 8 ".
                                    messageBuilder.AppendFormat(". Step {0} - {1} ", _stepCounters[((IN2Device)fxVma.IN2Device).N2Address].ToString(), testSteps.ToString());
                                }

                                if (stepCounter == 3 || stepCounter == 4 || stepCounter == 1)
                                {
                                    if (DataReceivedEvent != null)
                                    {
                                        int stepCounterp = _stepCounters[((IN2Device)fxVma.IN2Device).N2Address];
                                        DataReceivedEvent(this, new ProgressMessageEventArgs(ProcedureType.PointRead, messageBuilder.ToString(), stepCounterp, false));
                                        // Progress only moves forward: the bar is raised by the
                                        // missing amount and never lowered. This runs only when a
                                        // DataReceivedEvent handler is attached.
                                        if (_params.ProgressValue < necessaryProgressValue)
                                        {
                                            _updateProgressBar(necessaryProgressValue - _params.ProgressValue);
                                        }
                                    }
                                }
                            }

                            // aggiorna tmp object con nuovo stato
                            read.Item.Value = current;
                        }
                    }
                    catch (ReadCustomPointException)
                    {
                        // A failed point read counts as not finished but leaves the device online,
                        // so it is polled again on the next pass.
                        r = false;
                    }
                    catch
                    {
                        // Any other error takes the device out of the test. It is marked offline
                        // and its counter removed, so the count check above still matches the
                        // number of active devices.
                        r = false;
                        // device offline
                        fxVma.NetStatusDuringTest = NetworkStatus.Offline;
                        _stepCounters.Remove(((IN2Device)fxVma.IN2Device).N2Address);

                        if (DataReceivedEvent != null)
                        {
                            DataReceivedEvent(this, new ProgressMessageEventArgs(ProcedureType.PointRead,
                                ((IN2Device)(fxVma.IN2Device)).Name + " OFFLINE"));

                        }
                    }
                }
            }

            // With no active device there is nothing to wait for, so the pass reports finished.
            if (!found)
            {
                r = true;
            }
            return r;
        }

        /// <summary>
        /// Sends one download message with progress 0, then reads each active device's result table
        /// and parses it into that device's first test object. A point read error clears the result
        /// flag and moves on to the next device; other exceptions reach the catch in Begin.
        /// </summary>
        private bool _readAllFxVMAResult(ResourceManager rsm)
        {
            bool r = true;
            BoxFlowReadTestTableResult readTableResult = null;
            IBoxFlowTestObject boxFlowTestObj = null;
            // byte array result letto da FXVMA
            byte[] result = null;

            string message = string.Empty;

            message = FxVMAUtils.GetGenericConstFromResx(rsm, "MESS_DOWNLOAD_RESULT_DEVICE");
            if (DataReceivedEvent != null)
            {
                DataReceivedEvent(this, new ProgressMessageEventArgs(ProcedureType.PointRead, message, 0, true));
            }

            foreach (IFxVMADeviceData fxVma in _params.FxVmaDevs)
            {
                if (fxVma.ToBeTested && fxVma.NetStatusDuringTest == NetworkStatus.Online)
                {
                    boxFlowTestObj = fxVma.IBoxFlowTestObjects[0];
                    try
                    {
                        readTableResult = new BoxFlowReadTestTableResult(fxVma);
                        result = readTableResult.ReadVMATestResult();
                        boxFlowTestObj.BoxFlowTestResult.SetRawTestResults(result);
                    }
                    catch (ReadCustomPointException)
                    {
                        r = false;
                    }
                }
            }

            return r;
        }

        /// <summary>
        /// Adds the step to the stored progress, caps it at 100 and reports it to the worker when
        /// one is set; for example, 95 plus 10 becomes 100.
        /// </summary>
        private void _updateProgressBar(int fProgressStep)
        {
            _params.ProgressValue = ((int)_params.ProgressValue) + fProgressStep;
            if (_params.ProgressValue > (float)100.0)
            {
                _params.ProgressValue = 100;
            }
            if (_worker != null)
            {
                _worker.ReportProgress((int)_params.ProgressValue);
            }
        }
    }
}
