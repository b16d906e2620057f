/*
 * Starts the box-flow test on every VMA device flagged for testing, in two phases. First the test
 * parameters of each flagged device are written. Only if every write succeeds does the second
 * phase run, which toggles each device's TestEnable item from 0 to 1. Begin records the outcome in
 * the shared params object, in Report and TestStarted. Both phases check the worker for
 * cancellation between devices, and all writes go through _writeVmaItem as 3-byte private-transfer
 * commands.
 */
using System;
using System.Linq;
using System.Text;

using System.ComponentModel;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.FxVMA;
using JALBERIO.CommPro.VMA;
using JALBERIO.CommPro.VMA.Interfaces;

using System.Text;

using System.ComponentModel;

using JALBERIO.CommPro.VMA.Interfaces;

using JALBERIO.FXCommProBacNet.Engine.FxVMA;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Utilities.Threading;




namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Begin must run before Cancel, because Cancel uses the DoWorkEventArgs and params stored by
    /// Begin.
    /// </summary>
    class BoxFlowTestStartProcedure : IProcedure
    {
        #region Members
        protected DoWorkEventArgs _eDoWorkEventArgs;
        protected BackgroundWorker _worker;
        protected BoxFlowTestStartProcedureParams _params;

        private DeviceProviderCallBack _deviceProvider;
        #endregion

        #region Service functions
        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="deviceProvider"></param>
        internal BoxFlowTestStartProcedure(DeviceProviderCallBack devProvider)
        {
            _deviceProvider = devProvider;
        }
        #endregion

        #region private events
        private event OperationStatusHandler DataReceivedEventDelegate;
        private event NetworkStatusHandler DeviceOfflineEventDelegate;
        #endregion

        #region public events

        public event OperationStatusHandler DataReceivedEvent
        {
            add { DataReceivedEventDelegate += value; }
            remove { DataReceivedEventDelegate -= value; }
        }

        public event NetworkStatusHandler DeviceOfflineEvent
        {
            add { DeviceOfflineEventDelegate += value; }
            remove { DeviceOfflineEventDelegate -= value; }
        }
        #endregion

        #region IProcedure implementation

        /// <summary>
        /// Report has three outcomes. A failed parameter write gives
        /// START_ERROR_WRITING_TEST_PARAMETERS, and the start phase is then skipped. A failed start
        /// gives START_ERROR_STARTING_TEST, and a full success gives STARTING_BOX_FLOW_TEST.
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            bool bResult = false;
            if (worker.CancellationPending)
            {
                e.Cancel = true;
                bResult = false;
            }
            else
            {
                try
                {
                    _worker = worker;
                    _eDoWorkEventArgs = e;
                    _params = (BoxFlowTestStartProcedureParams)e.Argument;

                    //either at least one VMA has not write his test parameters or any VMA has not started test
                    bResult = _writeAllVMAsTestParmas();
                    if (bResult)
                    {
                        bResult = _startAllVMAsTest();
                        _params.Report = bResult ? TestStartProcedureReport.STARTING_BOX_FLOW_TEST : TestStartProcedureReport.START_ERROR_STARTING_TEST;
                    }
                    else
                    {
                        _params.Report = TestStartProcedureReport.START_ERROR_WRITING_TEST_PARAMETERS;
                    }

                }
                catch (System.Exception)
                {
                    // Any exception escaping either phase cancels the work and clears TestStarted;
                    // Report keeps whatever value it held.
                    e.Cancel = true;
                    _params.TestStarted = false;
                    bResult = false;
                }
            }

            return bResult;
        }

        public void Cancel()
        {
            _eDoWorkEventArgs.Cancel = true;
            _params.TestStarted = false;
        }
        #endregion

        #region private methods
        /// <summary>
        /// A failed device does not stop the loop; the remaining devices are still written. Only
        /// cancellation breaks out early.
        /// </summary>
        private bool _writeAllVMAsTestParmas()
        {
            bool bAllOk = true;
            foreach (IFxVMADeviceData fxVmaDev in _params.FxVmaDevs)
            {
                if (_worker.CancellationPending)
                {
                    _eDoWorkEventArgs.Cancel = true;
                    bAllOk = false;
                    break;
                }
                // _writeVMATestParmas writes only the device passed.
                if (fxVmaDev.ToBeTested && !_writeVMATestParmas(fxVmaDev))
                {
                    bAllOk = false;
                    // A device is added once when its own write fails.
                    _params.FxVmaDevsNotStarted.Add(fxVmaDev);
                }
            }
            return bAllOk;
        }
        
        /// <summary>
        /// The four items are written in a fixed order: steps, starting mode, settling time, then
        /// hysteresis. An exception at any point leaves the earlier items written and the later
        /// ones unwritten, and the method returns false.
        /// </summary>
        private bool _writeVMATestParmas(IFxVMADeviceData dev)
        {
            bool bAllOk = true;
            try
            {
                IController iCntrl;
                IBoxFlowTestObject iCipObj;
                IFxCustomNetworkItem cipItem;
                if (_worker.CancellationPending)
                {
                    _eDoWorkEventArgs.Cancel = true;
                    return false;
                }
                if (dev.ToBeTested)
                {
                    // Convert.ToByte throws on addresses above 255, which fails the write for
                    // this device.
                    byte bAddress = Convert.ToByte(dev.Address);
                    iCntrl = _deviceProvider(dev.Address);
                    iCipObj = dev.IBoxFlowTestObjects[0];

                    cipItem = iCipObj[eBoxFlowTestItem.eStepsRequired];
                    _writeVmaItem(iCntrl, cipItem);

                    cipItem = iCipObj[eBoxFlowTestItem.eStartingMode];
                    _writeVmaItem(iCntrl, cipItem);

                    cipItem = iCipObj[eBoxFlowTestItem.eSettlingTime];
                    _writeVmaItem(iCntrl, cipItem);           
                     
                    cipItem = iCipObj[eBoxFlowTestItem.eTestHysteresis];
                    _writeVmaItem(iCntrl, cipItem);
                }
            }
            catch (System.Exception)
            {
                bAllOk = false;
            }
            return bAllOk;
        }

        /// <summary>
        /// A WriteBoxFlowPointException for one device only clears bAllOk, and the loop moves on to
        /// the next device. Devices that fail here are reflected only in the return value, not in
        /// FxVmaDevsNotStarted.
        /// </summary>
        private bool _startAllVMAsTest()
        {
            //UDC test writing
            bool bAllOk = true;
            HiPerformanceTimer t = new HiPerformanceTimer();
            try
            {
                IController iCntrl;
                IFxCustomNetworkItem cipItem;
                foreach (IFxVMADeviceData fxVmaDev in _params.FxVmaDevs)
                {
                    if (_worker.CancellationPending)
                    {
                        _eDoWorkEventArgs.Cancel = true;
                        bAllOk = false;
                        break;
                    }
                    if (fxVmaDev.ToBeTested)
                    {
                        try
                        {
                            byte bAddress = Convert.ToByte(fxVmaDev.Address);
                            iCntrl = _deviceProvider(fxVmaDev.Address);
                            cipItem = fxVmaDev.IBoxFlowTestObjects[0][eBoxFlowTestItem.eTestEnable];
                            // TestEnable is first written as 0, then after a pause written as 1.
                            // The device is marked Online as soon as the 0 write returns without
                            // throwing.
                            _writeVmaItem(iCntrl, cipItem, cipItem.Item.Type.CreateValue(0));
                            fxVmaDev.NetStatusDuringTest = eFxVMANetworkStatus.Online;
                            //small delay between disabling ENABLE_OBJ and enabling ENABLE_OBJ
                            t.Start();
                            // The loop sleeps 50 ms per pass until the timer reports 2.0 elapsed
                            // or cancellation is requested, so cancelling shortens the pause but
                            // still performs the write of 1.
                            while (t.ElapsedTime() < (2.0d) && !_worker.CancellationPending)
                            {
                                System.Threading.Thread.Sleep(50);
                            }
                            t.Stop();
                            _writeVmaItem(iCntrl, cipItem, cipItem.Item.Type.CreateValue(1));
                        }
                        catch (JALBERIO.CommPro.VMA.WriteBoxFlowPointException)
                        {
                            bAllOk = false;
                        }
                    }
                }
            }
            catch (JALBERIO.CommPro.VMA.WriteBoxFlowPointException)
            {
                bAllOk = false;
            }

            if (bAllOk && !_worker.CancellationPending)
            {
                // TestStarted is set only when every device started and no cancellation is
                // pending. It is followed by a second pause, and Begin returns only after that
                // pause.
                _params.TestStarted = true;
                //Small delay
                t.Start();
                while (t.ElapsedTime() < (2.0d) && !_worker.CancellationPending)
                {
                    System.Threading.Thread.Sleep(50);
                }
                t.Stop();
            }
            return bAllOk;
        }

        /// <summary>
        /// The 3-byte command header is built the same way as in the table read: the hex Reference
        /// big-endian, then the low byte of Factor. The payload is the item's current value from
        /// ValueToRaw.
        /// </summary>
        private void _writeVmaItem(IController cntrl, IFxCustomNetworkItem cnItem)
        {
            byte[] bytesValue = null, bufCmd = null, oid = null;
            bytesValue = Converter.ValueToRaw(cnItem.Item, true);
            bufCmd = new byte[3];
            oid = BitConverter.GetBytes(Convert.ToUInt16(cnItem.Reference, 16));
            Array.Reverse(oid);
            Array.Copy(oid, 0, bufCmd, 0, 2);
            Array.Copy(BitConverter.GetBytes((short)cnItem.Item.Type.TypeInfo.Factor), 0, bufCmd, 2, 1);

            PrivateTransfertWrapper.WriteCpData(cntrl.DeviceId, Convert.ToInt32("0xFFFFFFFF", 16), bufCmd, bytesValue);
        }

        /// <summary>
        /// Stores the value on the item before writing, so the item keeps the last value written.
        /// </summary>
        private void _writeVmaItem(IController cntrl, IFxCustomNetworkItem cnItem, Common.Types.IValue value)
        {
            cnItem.Item.Value = value;
            _writeVmaItem(cntrl, cnItem);
        }
        #endregion
    }
}
