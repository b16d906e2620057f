/*
 * Starts the box-flow test on the selected devices. Begin first writes four test parameters to
 * each device marked ToBeTested, and only if every write succeeds toggles each device's
 * test-enable point from 0 to 1 with a pause between. The outcome is left in the params object as
 * Report and TestStarted, for the caller to read once the worker ends.
 */
using System;
using System.Threading;
using System.ComponentModel;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.Utilities.Threading;
using JALBERIO.Utilities.Collections;
using JALBERIO.FxCommProN2.FxVMAPlugin.Data;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;



namespace JALBERIO.FxCommProN2.FxVMAPlugin.Procedures
{
    class BoxFlowTestStartProcedure : IProcedure
    {


        # region declarations

        /// <summary>
        /// Cancel uses these fields, so it relies on Begin having set them.
        /// </summary>
        protected DoWorkEventArgs _eDoWorkEventArgs;
        protected BackgroundWorker _worker;
        protected BoxFlowTestStartProcedureParams _params;


        #endregion


        #region internal events

        /// <summary>
        /// When a change of value is happening (could be an incremental radingor a single final)
        /// </summary>
        public event OperationStatusHandler DataReceivedEvent;

        /// <summary>
        /// The network handler is fired when the device is considered offline
        /// </summary>
        public event NetworkStatusHandler DeviceOfflineEvent;


        #endregion


        #region Public Methods

        /// <summary>
        /// Actual class method (implementation of <see cref="IProcedure"/>). This writes the test parameters and starts the test on the selected devices.
        /// </summary>
        /// <param name="worker">The <see cref="BackgroundWorker"/> implementing the actual operation</param>
        /// <param name="e"></param>
        /// <returns>True if the operation is completed sucessfully, false otherwise</returns>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            bool retVal = false;

            if (worker.CancellationPending == true)
            {
                e.Cancel = true;
                retVal = false;
            }
            else
            {
                try
                {
                    this._worker = worker;
                    this._eDoWorkEventArgs = e;

                    //get params
                    _params = (BoxFlowTestStartProcedureParams)e.Argument;

                    //first of all write test params on PXM
                    retVal = _writeAllVMAsTestParmas();

                    // If any device's parameter write fails, no device is started at all and the
                    // report says the parameters could not be written.
                    if (retVal == true)
                    {
                        //if the write has gone well star the test
                        retVal = _startAllVMAsTest();
                        _params.Report = retVal ? TestStartProcedureReport.Success : TestStartProcedureReport.ErrorStartingTest;
                    }
                    else
                    {
                        _params.Report = TestStartProcedureReport.ErrorWritingTestPars;
                    }



                }
                catch
                {
                    // Exceptions not handled further down, such as ones other than
                    // WriteCustomPointException from the start phase, cancel the run and clear
                    // TestStarted.
                    e.Cancel = true;
                    _params.TestStarted = false;
                    retVal = false;
                }

            }
            return retVal;
        }

        /// <summary>
        /// Actual class method (extension of IProcedure to avoid naming conflict). Cancel the current operation (File Upload / History Reading, etc.)
        /// </summary>
        public void Cancel()
        {

            _eDoWorkEventArgs.Cancel = true;
            // Clears TestStarted even if the start phase had already set it.
            _params.TestStarted = false;


        }

        #endregion

        #region private methods

        /// <summary>
        /// Writes every tested device even after one fails; failed devices go on
        /// FxVmaDevsNotStarted but stay marked ToBeTested.
        /// </summary>
        private bool _writeAllVMAsTestParmas()
        {
            bool retVal = true;
            //scorro tutti i dispositivi selezionati per il test

            foreach (IFxVMADeviceData dev in this._params.FxVmaDevs)
            {
                if (dev.ToBeTested)
                {
                    if (!_writeVMATestParmas(dev))
                    {
                        retVal = false;
                        _params.FxVmaDevsNotStarted.Add(dev);
                    }
                }
            }

            return retVal;
        }

        private bool _writeVMATestParmas(IFxVMADeviceData dev)
        {
            bool retVal = true;
            ICommProN2ValueProvider valueProvider = null;
            

            try
            {

                // Finds the given device in the list by reference; a device not in the list is not
                // written and still counts as success.
                foreach (IFxVMADeviceData dv in _params.FxVmaDevs)
                {

                    if (dv == dev && dv.ToBeTested)
                    {
                        byte addr = Convert.ToByte(dv.IN2Device.N2Address);
                        valueProvider = dv.IN2Device.ValueProvider;
                        IBoxFlowTestObject boxFlowTestObj = dv.IBoxFlowTestObjects[0];
                        IFxCustomNetworkItem itemToWrite;

                        // Only stroke time, steps, hysteresis and starting mode are written, each
                        // from the item held by the first test object; any write exception fails
                        // the whole device.
                        itemToWrite = boxFlowTestObj[eBoxFlowTestItem.eTestStrokeTime];
                        valueProvider.WriteCustomPointValue(addr, itemToWrite.Reference, itemToWrite.Item.Value);

                        itemToWrite = boxFlowTestObj[eBoxFlowTestItem.eStepsRequired];
                        valueProvider.WriteCustomPointValue(addr, itemToWrite.Reference, itemToWrite.Item.Value);
                        
                        itemToWrite = boxFlowTestObj[eBoxFlowTestItem.eTestHysteresis];
                        valueProvider.WriteCustomPointValue(addr, itemToWrite.Reference, itemToWrite.Item.Value);

                        itemToWrite = boxFlowTestObj[eBoxFlowTestItem.eStartingMode];
                        valueProvider.WriteCustomPointValue(addr, itemToWrite.Reference, itemToWrite.Item.Value);

                    }
                }
            }
            catch (Exception e)
            {
                retVal = false;
            }
            return retVal;
        }

        /// <summary>
        /// For each tested device, while no cancellation is pending, writes 0 to the test-enable
        /// point, waits, then writes 1. A WriteCustomPointException on one device makes the result
        /// false, but the loop goes on to the next device.
        /// </summary>
        private bool _startAllVMAsTest()
        {
            bool retVal = true;
            IValue value = null;
            ICommProN2ValueProvider valueProvider = null;
            HiPerformanceTimer timer = new HiPerformanceTimer();

            try
            {
                foreach (IFxVMADeviceData dev in this._params.FxVmaDevs)
                {
                    if (dev.ToBeTested)
                    {
                        if (!this._worker.CancellationPending)
                        {
                            try
                            {

                                byte addr = Convert.ToByte(dev.IN2Device.N2Address);
                                valueProvider = dev.IN2Device.ValueProvider;
                                IFxCustomNetworkItem ItemToWrite = dev.IBoxFlowTestObjects[0][eBoxFlowTestItem.eTestEnable];
                                // The value is created from the item's own type, so it matches the
                                // point being written.
                                value = ItemToWrite.Item.Type.CreateValue(0);

                                valueProvider.WriteCustomPointValue(addr, ItemToWrite.Reference, value);
                                // Set as soon as the 0 write succeeds, before the restart write.
                                dev.NetStatusDuringTest = NetworkStatus.Online;
                                
                                timer.Start();

                                

                                // Polls every 50 ms until the timer reports 2.0 elapsed, so a
                                // cancellation request cuts the wait short; the 1 is still written
                                // after a cut wait.
                                while (timer.ElapsedTime() < 2.0f)
                                {
                                    if (this._worker.CancellationPending)
                                    {
                                        break;
                                    };
                                    Thread.Sleep(50);
                                }

                                timer.Stop();
                                  
                                value = ItemToWrite.Item.Type.CreateValue(1);

                                //try to RESTART the test
                                valueProvider.WriteCustomPointValue(addr, ItemToWrite.Reference, value);
                            }
                            catch (WriteCustomPointException)
                            {
                                retVal = false;

                            }
                        }
                    }
                }
            }
            catch (WriteCustomPointException)
            {
                retVal = false;
            }
            

            // Example: three devices started with no exception and no cancellation make
            // TestStarted true, then one more wait of the same length runs before returning true.
            if (retVal == true && !this._worker.CancellationPending)
            {

                _params.TestStarted = true;
                timer.Start();

                while (timer.ElapsedTime() < 2.0f)
                {
                    if (this._worker.CancellationPending)
                    {
                        break;
                    };
                    Thread.Sleep(50);
                }
                timer.Stop();
            }

            return retVal;


        }

        #endregion
    }
}
