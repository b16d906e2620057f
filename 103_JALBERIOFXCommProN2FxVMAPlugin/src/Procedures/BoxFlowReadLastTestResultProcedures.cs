/*
 * Reads the last stored box-flow test result from every device marked for testing in one
 * BackgroundWorker pass, and checks that all of them used the same effective step count. Begin
 * loads each device's result table into its first test object through _readAllFxVMAResult. It then
 * compares TestSteps, doubled unless hysteresis is one-way, across those devices. It returns false
 * if any read fails, if the counts differ, or on any exception; a cancel seen after setup sets
 * e.Cancel and returns true.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;
using JALBERIO.FXCommProN2.Server;


namespace JALBERIO.FxCommProN2.FxVMAPlugin.Procedures
{
    class BoxFlowReadLastTestResultProcedureParams : ProcedureParams
    {
        private IList<IFxVMADeviceData> _fxVmaDevList;

        public BoxFlowReadLastTestResultProcedureParams(IList<IFxVMADeviceData> fxVmaDevs)
        {
            _fxVmaDevList = fxVmaDevs;
        }

        public IList<IFxVMADeviceData> FxVmaDevs
        {
            get { return _fxVmaDevList; }
        }
    }

    class BoxFlowReadLastTestResultProcedure : IProcedure
    {
        protected DoWorkEventArgs _eDoWorkEventArgs;
        protected BackgroundWorker _worker;
        protected BoxFlowReadLastTestResultProcedureParams _params;

        public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;

        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            // numero di passi in ciascuna corsa di test*2 nel ciclo di isteresi
            int testSteps = 0;
            // flag stesso numero di passi per tutti i VMA
            bool differentSteps = false;
            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return false;
            }

            try
            {
                _worker = worker;

                _eDoWorkEventArgs = e;
                // The worker argument must be this params type; any other type throws and makes
                // Begin return false.
                _params = (BoxFlowReadLastTestResultProcedureParams)e.Argument;
                
                if (!_worker.CancellationPending)
                {
                    if ( _readAllFxVMAResult())
                    {
                        // Controlla se hanno lo stesso numero di passi
                        foreach (IFxVMADeviceData fxVma in _params.FxVmaDevs)
                        {
                            if (fxVma.ToBeTested)
                            {
                                // The first device's count becomes the reference, with 0 serving
                                // as the not-yet-set marker. For example, 4 steps one-way and 2
                                // steps two-way both give 4 and match.
                                if (testSteps == 0)
                                {
                                    testSteps = fxVma.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps *
                                        (fxVma.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis
                                        == TestHysteresis.eOneWay ? 1 : 2);
                                }
                                else if (testSteps != (fxVma.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps *
                                    (fxVma.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis
                                    == TestHysteresis.eOneWay ? 1 : 2)))
                                {
                                    differentSteps = true;
                                    break;
                                }
                            }
                        }
                        // Results already loaded into the devices stay in place even when false is
                        // returned here.
                        if (differentSteps)
                        {
                            return false;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    Cancel();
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
            _eDoWorkEventArgs.Cancel = true;
        }

        /// <summary>
        /// Network status is not checked here and every exception is caught. One failing device
        /// therefore only clears the flag, while the remaining devices still get their results
        /// parsed.
        /// </summary>
        private bool _readAllFxVMAResult()
        {
            bool r = true;
            BoxFlowReadTestTableResult readTableResult = null;
            IBoxFlowTestObject boxFlowTestObj = null;
            // byte array result letto da FXVMA
            byte[] result = null;

            foreach (IFxVMADeviceData fxVma in _params.FxVmaDevs)
            {
                if (fxVma.ToBeTested)
                {
                    boxFlowTestObj = fxVma.IBoxFlowTestObjects[0];
                    try
                    {
                        readTableResult = new BoxFlowReadTestTableResult(fxVma);
                        result = readTableResult.ReadVMATestResult();
                        boxFlowTestObj.BoxFlowTestResult.SetRawTestResults(result);
                    }
                    catch (System.Exception)
                    {
                        r = false;
                    }
                }
            }

            return r;
        }
    }
}
