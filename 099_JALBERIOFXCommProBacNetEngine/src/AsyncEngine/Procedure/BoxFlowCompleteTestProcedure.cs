/*
 * Runs one polling pass of a box flow test over a set of FX/VMA devices on a BackgroundWorker. It
 * reads each device's TestStatus point and turns status changes into step messages and worker
 * progress. Begin takes the device list, step counters and progress value from the
 * BoxFlowCompleteTestProcedureParams in e.Argument; the counters live in that object, so counts
 * carry over when the same params are passed again. When every online device under test reports a
 * completed status, it reads and stores each result table, then writes value 0 to each device's
 * test-enable item. A device failing with anything other than ReadBoxFlowPointException is marked
 * BACnetOffline and left out of later passes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using JALBERIO.CommPro.VMA;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using System.Windows.Forms;
using System.ComponentModel;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProBacNet.Engine.FxVMA;
using JALBERIO.Common.Types;
using System.Runtime.CompilerServices;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Begin must run before Cancel or any helper, because they all use the worker, event args and
    /// params that Begin stores.
    /// </summary>
    class BoxFlowCompleteTestProcedure : IProcedure
    {
        /// <summary>
        /// This is the event that happens whenever returns from data from Step/Hysteresis from FX BOX.
        /// </summary>
        public event VMAPMessageHandler ProgressMessageEvent;

        /// <summary>
        /// This is the event that happens whenever returns data from FX BOX.
        /// </summary>
        public event JALBERIO.FXCommProBacNet.Engine.ObjectModel.OperationStatusHandler DataReceivedEvent;

        /// <summary>
        /// This is the event that happens whenever returns data from FX BOX.
        /// </summary>
        public event JALBERIO.FXCommProBacNet.Engine.ObjectModel.NetworkStatusHandler DeviceOfflineEvent;

        /// <summary>
        /// Kept from the latest Begin call so Cancel and the read helpers flag cancellation on the
        /// same DoWorkEventArgs.
        /// </summary>
        protected DoWorkEventArgs                       _eDoWorkEventArgs;
        protected BackgroundWorker                      _worker;        
        protected BoxFlowCompleteTestProcedureParams    _params;
        /// <summary>
        /// Same dictionary object as _params.StepCounters, keyed by device address; a value is -1
        /// until the first counted step and is changed in place.
        /// </summary>
        Dictionary<String, int>                         _stepCounters;
        /// <summary>
        /// Maps a device address to its IController; that controller's DeviceId addresses every
        /// read and write.
        /// </summary>
        private DeviceProviderCallBack                  _deviceProvider;

        internal BoxFlowCompleteTestProcedure(DeviceProviderCallBack  devProvider)
        {
            _deviceProvider = devProvider;
        }

        /// <summary>
        /// Returns false on cancellation or on any exception, and true otherwise, including a pass
        /// in which some device has not finished yet; _params.IsComplete is set only on the pass
        /// that reads the results.
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            if (worker.CancellationPending == true)
            {
                e.Cancel = true;
                return false;
            }

            try
            {
                bool readingFinished = false;

                _worker                     = worker;
                _eDoWorkEventArgs           = e;
                _params                     = (BoxFlowCompleteTestProcedureParams)e.Argument;
                _stepCounters               = _params.StepCounters;

                readingFinished = true;

                if (!_worker.CancellationPending)
                {
                    // Holds the negation of the status pass: it becomes false only when every
                    // online device under test reported a completed status, or none was under
                    // test, which opens the result branch below.
                    readingFinished = !_readAllFxVMAStatus();
                }

                // Cancellation can arrive during the status pass, which then has already set
                // e.Cancel and returned false.
                if (_worker.CancellationPending == true)
                {
                    Cancel();
                }
                else if (!readingFinished)
                {
                    _params.IsComplete = true;

                    // Reads and stores every online device's result table before any test-enable
                    // write.
                    _readAllFxVMAResult();

                    foreach (var element in _params.FxVmaDevs)
                    {
                        if (worker.CancellationPending == true)
                        {
                            e.Cancel = true;

                            return false;
                        }

                        // Only devices still Online get the write, so one marked BACnetOffline by
                        // the status pass is skipped.
                        if ((element.ToBeTested) &&
                            element.NetStatusDuringTest == eFxVMANetworkStatus.Online)
                        {
                            byte                    binaryFxDeviceAddress;
                            IFxCustomNetworkItem    reactUnderTestItem;
                            IController             device;

                            binaryFxDeviceAddress   = Convert.ToByte(element.Address);
                            reactUnderTestItem      = element.IBoxFlowTestObjects[0][eBoxFlowTestItem.eTestEnable];
                            device                  = _deviceProvider(element.Address);

                            // Raw bytes for value 0 in the test-enable item's own type, so the
                            // encoding matches that point's data type.
                            byte[] valueWrite       = Converter.ValueToRaw(reactUnderTestItem.Item.Type, reactUnderTestItem.Item.Type.CreateValue(0), true);
                            // The reference is hex text parsed to 16 bits; on a little-endian
                            // machine Reverse puts the high byte first, e.g. "1A2B" gives
                            // {0x2B,0x1A} and then {0x1A,0x2B}.
                            byte[] refBytes         = BitConverter.GetBytes(Convert.ToUInt16(reactUnderTestItem.Reference, 16));
                            Array.Reverse(refBytes);

                            // Three-byte point address: two reference bytes, then the first byte
                            // of the type factor taken as a short (its low byte on little-endian),
                            // e.g. factor 1 gives {0x1A,0x2B,0x01}.
                            byte[] refInfBytes      = new byte[3];
                            Array.Copy(refBytes, 0, refInfBytes, 0, 2);
                            Array.Copy(BitConverter.GetBytes((short)(reactUnderTestItem.Item.Type.TypeInfo.Factor)), 0, refInfBytes, 2, 1);

                            // The hex text converts to the Int32 with all bits set (-1), the same
                            // argument the status read passes.
                            PrivateTransfertWrapper.WriteCpData(device.DeviceId, Convert.ToInt32("0xFFFFFFFF", 16), refInfBytes, valueWrite);
                        }
                    }
                }
            }
            catch
            {
                // Exceptions from the reads, conversions or device lookup end up here; listeners
                // get an Offline status text and Begin returns false without setting e.Cancel.
                if (ProgressMessageEvent != null)
                    ProgressMessageEvent(this, new ProgressMessageEventArgs(NetworkStatus.Offline.ToString()));

                return false;
            }

    
            return true;
        }

        /// <summary>
        /// Only flags cancellation on the stored DoWorkEventArgs, so Begin must have run first.
        /// </summary>
        public void Cancel()
        {
            _eDoWorkEventArgs.Cancel = true;
        }

        /// <summary>
        /// Reads every online device under test once. It returns true when all of them report a
        /// completed status or none is under test, and false while any is still running, on any
        /// read failure, or on cancellation.
        /// </summary>
        private bool _readAllFxVMAStatus()
        {
            Boolean                                                             readingFinished                  = true;
            int                                                                 status                           = 0;
            // Set once any device qualifies; if it stays false the method reports finished, since
            // there is nothing to wait for.
            Boolean                                                             bSendMessage                     = false;
            StringBuilder                                                       stepMessage                      = new StringBuilder();
            // Declared outside the loop, so a retest status, which skips the step calculation,
            // reuses the progress value computed last.
            int                                                                 maxSteps                         = 0;
            int                                                                 progress                         = 0;

            foreach (IFxVMADeviceData element in _params.FxVmaDevs)
            {

                if (_worker.CancellationPending == true)
                {
                    _eDoWorkEventArgs.Cancel = true;

                    return false;
                }

                if ((element.ToBeTested) &&
                    element.NetStatusDuringTest == eFxVMANetworkStatus.Online)
                {
                    // A device seen for the first time gets a counter of -1, so its first counted
                    // status change brings it to 0.
                    if (!_stepCounters.ContainsKey(element.Address))
                        _stepCounters.Add(element.Address, -1);
                   
                    bSendMessage = true;

                    byte fxAddress = Convert.ToByte(element.Address);
                    IController device = _deviceProvider(element.Address);
                    int bGetIndex = 0;
                    // Stops at the first output named TestStatus, which supplies the reference,
                    // type and last known value.
                    for (bGetIndex = 0; bGetIndex < element.IBoxFlowTestObjects[0].Outputs.Count; bGetIndex++)
                    {
                        if (element.IBoxFlowTestObjects[0].Outputs[bGetIndex].Item.Name.Equals("TestStatus"))
                            break;
                    }
                    IFxCustomNetworkItem boxStatus = element.IBoxFlowTestObjects[0].Outputs[bGetIndex];

                    JALBERIO.Utilities.Tracer.LogTracer.WriteMessage("VMA Device address:" + fxAddress + " Status " + boxStatus);
                    
                    try
                    {
                        // Prepare parameters to read FX/VMA BoxFlow object status value.
                        byte[] refBytes         = new byte[2];
                        // Same three-byte address layout as the test-enable write in Begin.
                        refBytes                = BitConverter.GetBytes(Convert.ToUInt16(boxStatus.Reference, 16));
                        Array.Reverse(refBytes);

                        byte[] readingRef       = new byte[3];
                        byte[] res              = null;
                        Array.Copy(refBytes, 0, readingRef, 0, 2);
                        Array.Copy(BitConverter.GetBytes((short)(boxStatus.Item.Type.TypeInfo.Factor)), 0, readingRef, 2, 1);

                        PrivateTransfertWrapper.ReadCpData(device.DeviceId, Convert.ToInt32("0xFFFFFFFF", 16), readingRef, out res);

                        // res receives the raw point value, which is decoded with the status
                        // item's own type.
                        IValue value = Converter.RawToValue(boxStatus.Item.Type, res, true);

                        // The status is an enum value; ToState yields a name/value pair whose
                        // integer Value is what the checks below compare.
                        status = Convert.ToInt32(((INameValueCouple<int, string>)((IEnumValue)value).ToState()).Value);

                        //Test Status: 7 = Test complete! Pass Transaction, 6 = Test complete! Fail Transaction, and 5 = Test complete! No Transaction.
                        if (!(status == 7 || status == 6 || status == 5))
                            readingFinished = false;


                        //
                        // Only updated if the status change will use in reading the test intervalls.
                        //
                        if (!value.Equals(boxStatus.Item.Value))
                        {
                            // Increments the steps counter in 90 as the test takes 90% of the overall progress completion. 
                            if (status == (int)BoxFlowTestStatus.eAtSetpoint ||
                                status == (int)BoxFlowTestStatus.eBypassedHysteresisValue ||
                                status == (int)BoxFlowTestStatus.eRetest)
                                _stepCounters[element.Address]++;


                            // The builder is shared by all devices, so it is emptied before each
                            // message is built.
                            stepMessage.Remove(0, stepMessage.Length);
                            //Test status Box Value is incremented... in sync for all the members on bucket, then increment the progress bar/
                            bool bStep = true;
                            // -2 means no counter seen yet; -1 can't serve, since it is a real
                            // counter value before the first step.
                            int cStep = -2;
                            int cDevCount = 0;
                            foreach (IFxVMADeviceData fxbObject in _params.FxVmaDevs)
                            {
                                if (fxbObject.NetStatusDuringTest == eFxVMANetworkStatus.Online &&
                                   fxbObject.ToBeTested == true)
                                {
                                    cDevCount++;
                                }
                            } // end foreach

                            // Counters are compared only when every online device under test has
                            // an entry; with three such devices but two entries, one has not been
                            // read yet and no message is sent.
                            if(cDevCount == _stepCounters.Count)
                            {
                                foreach (KeyValuePair<String, int> kvp in _stepCounters)
                                {
                                    if (cStep == -2)
                                        cStep = kvp.Value;
                                    else
                                    {
                                        if (cStep != kvp.Value)
                                        {
                                            bStep = false;
                                            break;
                                        }
                                    }
                                } // end foteach
                            } // end if(cDevCount == _stepCounters.Count)
                            else
                                bStep = false;

                            if (bStep)  // If the Step counters is not in sync yet, test hysteresis in progress, no update on test status value.
                            {
                                switch (status)
                                {
                                    case (int)BoxFlowTestStatus.eRetest:
                                        stepMessage.AppendFormat("{0}", FxVMAUtils.GetConstFromResx(eFxVMALocalization.FxTestRetest.ToString()));
                                        // A retest adds a fixed 10 points of progress, capped at
                                        // 100 by _updateProgressBar.
                                        _updateProgressBar(10);
                                        break;
                                    case (int)BoxFlowTestStatus.eAtSetpoint:
                                        stepMessage.AppendFormat("{0}", FxVMAUtils.GetConstFromResx(eFxVMALocalization.TESTSTATUS_AtTestSetpoint.ToString()));
                                        break;
                                    case (int)BoxFlowTestStatus.eBypassedHysteresisValue:
                                        stepMessage.AppendFormat("{0}", FxVMAUtils.GetConstFromResx(eFxVMALocalization.TESTSTATUS_TestHysteresis.ToString()));
                                        break;
                                }

                                if (status == (int)BoxFlowTestStatus.eAtSetpoint || status == (int)BoxFlowTestStatus.eBypassedHysteresisValue)
                                {
                                    // Two-way hysteresis doubles the step count, e.g. 5 test steps
                                    // give maxSteps 10.
                                    maxSteps = element.IBoxFlowTestObjects[0].BoxFlowTestParams.TestSteps;
                                    maxSteps = (element.IBoxFlowTestObjects[0].BoxFlowTestParams.TestHysteresis == TestHysteresis.eOneWay) ? maxSteps : (maxSteps * 2);
                                    // Integer division comes first: with maxSteps 10 and counter
                                    // 3, 90/10*3 = 27; with maxSteps 7, 90/7 is 12, so step 7
                                    // gives 84.
                                    progress = (90 / maxSteps) * _stepCounters[element.Address];
                                    stepMessage.AppendFormat(". Step {0} - {1} ", _stepCounters[element.Address].ToString(), maxSteps.ToString());
                                }

                                if (status == (int)BoxFlowTestStatus.eAtSetpoint ||
                                    status == (int)BoxFlowTestStatus.eBypassedHysteresisValue ||
                                    status == (int)BoxFlowTestStatus.eRetest)
                                {
                                    // Force update the progress bar depending on the current test status.
                                    if (ProgressMessageEvent != null)
                                    {
                                        // The device's current counter goes out together with the
                                        // message text.
                                        int m_bIndex = _stepCounters[element.Address];
                                        ProgressMessageEvent(this, new ProgressMessageEventArgs(stepMessage.ToString(), m_bIndex, false));
                                        // Progress only moves forward, e.g. stored 20 and computed
                                        // 27 add 7; this sits inside the listener check, so
                                        // without a ProgressMessageEvent subscriber step progress
                                        // is not reported.
                                        if (_params.ProgressValue < progress)
                                            _updateProgressBar(progress - _params.ProgressValue);
                                    }
                                }
                            }
                            
                            // Updated signal value so that does not start the tunning
                            // while one step of the FX/VMA Box has not changed it sts.
                            boxStatus.Item.Value = value;
                        }
                    }
                    catch (ReadBoxFlowPointException)
                    {
                        // A point read error keeps the device online and marks the pass
                        // unfinished.
                        readingFinished = false;
                    }
                    catch
                    {
                        // Any other failure drops the device from later passes and from the result
                        // read, since it is no longer Online.
                        readingFinished = false;
                        element.NetStatusDuringTest = eFxVMANetworkStatus.BACnetOffline;

                        // Removing its counter keeps the dictionary size equal to the number of
                        // online devices under test, which the step-sync check relies on.
                        _stepCounters.Remove(element.Address);

                        if (ProgressMessageEvent != null)
                            ProgressMessageEvent(this, new ProgressMessageEventArgs(element.Name + " OFFLINE"));
                    }
                }
            }

            // No box flow format supported, no need to wait for tunning
            if (!bSendMessage)
                readingFinished = true;
     
            return readingFinished;
        }

        /// <summary>
        /// Fills each online device's first box flow test object with its raw result table. Returns
        /// false if any read raised ReadBoxFlowPointException; other exceptions leave the method.
        /// </summary>
        private bool _readAllFxVMAResult()
        {
            bool                            operationSucceed        = true;
            BoxFlowReadTestTableResult      testResult              = null;
            IBoxFlowTestObject              boxFlowTestObject       = null;
            byte[]                          testTableResult         = null;

            string message = string.Empty;
            message = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FxReadTestResultMessage.ToString());

            if (ProgressMessageEvent != null)
            {
                // Announces the result read with progress 0 before any device is contacted.
                ProgressMessageEvent(this, new ProgressMessageEventArgs(message, 0, true));
            }

            foreach (IFxVMADeviceData element in _params.FxVmaDevs)
            {
                if (_worker.CancellationPending == true)
                {
                    _eDoWorkEventArgs.Cancel = true;
                    return false;
                }

                if ((element.ToBeTested) &&
                    element.NetStatusDuringTest == eFxVMANetworkStatus.Online)
                {
                    boxFlowTestObject = element.IBoxFlowTestObjects[0];

                    try
                    {
                        testResult = new BoxFlowReadTestTableResult(element, _deviceProvider);
                        testTableResult = testResult.ReadVMATestResult();
                        boxFlowTestObject.BoxFlowTestResult.SetRawTestResults(testTableResult);
                    }
                    catch (ReadBoxFlowPointException)
                    {
                        // The loop goes on, so one failed device doesn't stop the others from
                        // being read.
                        operationSucceed = false;
                    }
                }
            }

            return operationSucceed;
        }

        /// <summary>
        /// Adds a step to the stored percentage, clamps it at 100 and reports it through the worker
        /// when one is set, e.g. 95 + 10 stores 100.
        /// </summary>
        void _updateProgressBar(int fProgressStep)
        {
            _params.ProgressValue = _params.ProgressValue + fProgressStep;
            if (_params.ProgressValue > 100)
                _params.ProgressValue = 100;

            if (_worker != null)
                _worker.ReportProgress(_params.ProgressValue);           
        }

    }
}
