/*
 * Reads the last stored box flow test result table from every device marked for testing, on a
 * BackgroundWorker, and checks that all of them ran the same number of steps. Begin takes the
 * device list from the BoxFlowReadLastTestResultProcedureParams in e.Argument and has
 * _readAllFxVMAResult fill each device's first box flow test object with its raw table. It then
 * compares step counts and reports the outcome as its return value.
 */
using System;
using System.Linq;
using JALBERIO.CommPro.VMA;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using System.Windows.Forms;
using System.ComponentModel;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProBacNet.Engine.FxVMA;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    class BoxFlowReadLastTestResultProcedure : IProcedure
    {
        /// <summary>
        /// This is the event that happens whenever returns data from FX BOX.
        /// </summary>
        public event JALBERIO.FXCommProBacNet.Engine.ObjectModel.OperationStatusHandler DataReceivedEvent;

        /// <summary>
        /// This is the event that happens whenever returns data from FX BOX.
        /// </summary>
        public event JALBERIO.FXCommProBacNet.Engine.ObjectModel.NetworkStatusHandler DeviceOfflineEvent;

        protected DoWorkEventArgs                           _eDoWorkEventArgs;
        protected BackgroundWorker                          _worker;        
        protected BoxFlowReadLastTestResultProcedureParams  _params;
        private DeviceProviderCallBack                      _deviceProvider;

        internal BoxFlowReadLastTestResultProcedure(DeviceProviderCallBack devProvider)
        {
            _deviceProvider = devProvider;
        }


        /// <summary>
        /// Returns false when cancellation is pending on entry, when any read failed, when step
        /// counts differ or on any exception; no progress or messages are sent.
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            int     numberOfSteps   = 0;
            bool    invalidSteps    = false;

            if (worker.CancellationPending == true)
            {
                e.Cancel = true;
                return false;
            }

            try
            {
                _worker             = worker;
                _eDoWorkEventArgs   = e;
                _params             = (BoxFlowReadLastTestResultProcedureParams)e.Argument;


                // Cancellation seen here sets e.Cancel and then falls through to the final return
                // true.
                if (_worker.CancellationPending == true)
                {
                    Cancel();
                }
                else 
                {
                    if (_readAllFxVMAResult())
                    {
                        foreach (var fxVMADev in _params.FxVmaDevs)
                        {
                            if (fxVMADev.ToBeTested)
                            {
                                // The first device under test fixes the expected count, TestSteps
                                // doubled unless hysteresis is one-way; a count of 0 leaves it
                                // unset, so the next device sets it instead.
                                if (numberOfSteps == 0)
                                {
                                    numberOfSteps = fxVMADev.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps * 
                                                    ((fxVMADev.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay) ? 1 : 2);
                                }
                                else
                                {
                                    // E.g. 5 two-way steps give 10 and a later device with 10
                                    // one-way steps matches, while 5 one-way steps give 5 and end
                                    // the loop with false.
                                    if ( numberOfSteps != fxVMADev.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps *
                                                          ((fxVMADev.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay) ? 1 : 2))
                                    {
                                        invalidSteps = true;
                                        break;
                                    }
                                }
                            }
                        }

                        // With no device marked ToBeTested, invalidSteps stays false and Begin
                        // returns true.
                        if (!invalidSteps)
                        {
                            return true;
                        }
                        else
                        {
                            return false;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            catch
            {
                return false;
            }

            return true;
        }

        public void Cancel()
        {
            // Relies on Begin having stored the DoWorkEventArgs.
            _eDoWorkEventArgs.Cancel = true;
        }

 
        /// <summary>
        /// Ignores network status and catches every exception, marking failure and moving on to the
        /// next device.
        /// </summary>
        private bool _readAllFxVMAResult()
        {
            bool operationSucceed = true;
            BoxFlowReadTestTableResult testResult = null;
            IBoxFlowTestObject boxFlowTestObject = null;
            byte[] testTableResult = null;

            foreach (IFxVMADeviceData element in _params.FxVmaDevs)
            {
                if (element.ToBeTested)
                {
                    boxFlowTestObject = element.IBoxFlowTestObjects[0];

                    try
                    {
                        testResult = new BoxFlowReadTestTableResult(element, _deviceProvider);
                        testTableResult = testResult.ReadVMATestResult();
                        boxFlowTestObject.BoxFlowTestResult.SetRawTestResults(testTableResult);
                    }
                    catch (Exception)
                    {
                        operationSucceed = false;
                    }
                }
            }

            return operationSucceed;
        }
    }
}
