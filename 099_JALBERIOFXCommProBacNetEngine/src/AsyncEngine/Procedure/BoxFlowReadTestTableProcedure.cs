/*
 * Reads the box-flow test table of every VMA device that is flagged for testing and loads its test
 * parameters from the device. Begin takes a BoxFlowReadTestTableProcedureParams from the worker
 * argument and calls _readVMATestTable once per flagged device. _readVMATestTable builds the
 * device's test objects from the table reply, then reads each input item over private transfer. A
 * device that fails is unflagged, added to FxVmaDevsNotStarted and given an ErrorMessage. Begin
 * returns the outcome of the last read it attempted.
 */
using System;
using System.Linq;
using System.Text;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FXCommProBacNet.Engine.FxVMA;
using System.ComponentModel;
using JALBERIO.CommPro.VMA;


using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Common.Items;
using JALBERIO.CommPro.VMA;


namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    class BoxFlowReadTestTableProcedure : IProcedure
    {
        #region Members
        /// <summary>
        /// Begin sets these three fields, and only when the worker is not already cancelling, so
        /// Cancel relies on Begin having run first.
        /// </summary>
        protected DoWorkEventArgs _eDoWorkEventArgs;
        protected BackgroundWorker _worker;
        protected BoxFlowReadTestTableProcedureParams _params;

        /// <summary>
        /// Maps a device address to its IController. Used for the private-transfer reads and for
        /// the status probe after a failure.
        /// </summary>
        private DeviceProviderCallBack _deviceProvider;
        private IObjectAccessService _objAccessService = null;
        #endregion

        #region Service functions
        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="deviceProvider"></param>
        internal BoxFlowReadTestTableProcedure(IObjectAccessService objAccessService, DeviceProviderCallBack devProvider)
        {
            _objAccessService = objAccessService;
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
        /// bResult is overwritten by each _readVMATestTable call, so the return value is the last
        /// flagged device's outcome. It stays false when no device is flagged. A failure inside the
        /// inner catch leaves it unchanged.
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
                    _params = (BoxFlowReadTestTableProcedureParams)e.Argument;
                    // ErrorMessages is cleared on each run, so it only ever holds this run's
                    // failures.
                    _params.ErrorMessages.Clear();
                    //read each vmadevice test table
                    foreach (IFxVMADeviceData fxVmaDev in _params.FxVmaDevs)
                    {
                        if (fxVmaDev.ToBeTested)
                        {
                            try
                            {
                                // A false return means the table was read but at least one of the
                                // six expected items was missing.
                                bResult = _readVMATestTable(fxVmaDev, _params.SettlingTimeDefault);
                                if (!bResult)
                                {
                                    fxVmaDev.ToBeTested = false;
                                    _params.FxVmaDevsNotStarted.Add(fxVmaDev);
                                    ErrorMessage tmpErrorMessage = new ErrorMessage();
                                    tmpErrorMessage.address = fxVmaDev.Address;
                                    tmpErrorMessage.mess = eFxVMALocalization.TEST_TABLE_READ_ERROR.ToString();
                                    _params.ErrorMessages.Add(tmpErrorMessage);
                                }
                            }
                            catch
                            {
                                ErrorMessage tmpErrorMessage = new ErrorMessage();
                                fxVmaDev.ToBeTested = false;
                                _params.FxVmaDevsNotStarted.Add(fxVmaDev);
                                tmpErrorMessage.address = fxVmaDev.Address;
                                IController tmpController = _deviceProvider(fxVmaDev.Address);
                                IPropertyData data = new PropertyData(tmpController.DeviceObject().BACnetObjectIdentifier(), (int)BACnetPropertyIdentifier.SystemStatus);
                                // A zero return from ReadProperty is reported as DEVICE_OFFLINE
                                // and any other value as NOT_RESPONDING. If this probe itself
                                // throws, the exception reaches the outer catch, the loop stops
                                // and Begin returns false.
                                if (_objAccessService.ReadProperty(tmpController.DeviceId, ref data) == 0)
                                {
                                    tmpErrorMessage.mess = eFxVMALocalization.DEVICE_OFFLINE.ToString();
                                }
                                else
                                {
                                    tmpErrorMessage.mess = eFxVMALocalization.NOT_RESPONDING.ToString();
                                }
                                _params.ErrorMessages.Add(tmpErrorMessage);
                            }

                        }
                    }
                }
                catch
                {
                    bResult = false;
                }
            }
            return bResult;
        }

        /// <summary>
        /// Only flags the stored DoWorkEventArgs as cancelled. The device loop in Begin does not
        /// check cancellation between devices.
        /// </summary>
        public void Cancel()
        {
            _eDoWorkEventArgs.Cancel = true;
        }
        #endregion

        #region private methods
        /// <summary>
        /// Returns true only when all six named parameters were read at least once. Exceptions are
        /// rethrown, so Begin's inner catch handles them.
        /// </summary>
        private bool _readVMATestTable(IFxVMADeviceData dev, int settlingTimeDefault)
        {
            #region Method variables

            byte[] bufResp = null, bufOut = null;
            byte[] bufCmd = null;

            bool bIsRValueRead = false, bIsStepsRead = false, bIsHystRead = false
                , bIsModeRead = false, bIsSettlingTimeRead = false, bIsEffRead = false;
            bool bResult = true;
            BoxFlowReadTestTableResult boxFlowTable = new BoxFlowReadTestTableResult(dev, this._deviceProvider);

            #endregion

            try
            {
                // The trailing comment describes the reply as an array of object identifiers.
                // BuildBoxFlowTestObjects turns it into dev.IBoxFlowTestObjects, and only element
                // 0 is used below.
                bufResp = boxFlowTable.ReadVMATestTable(); // The result is an array with object identifiers 
                IController iCntrl = _deviceProvider(dev.Address);
                dev.BuildBoxFlowTestObjects(bufResp);

                // This default stays in place only if no "SettlingTime" input is read; the switch
                // overwrites it otherwise.
                dev.IBoxFlowTestObjects[0].BoxFlowTestParams.SettlingTime = settlingTimeDefault;

                foreach (IFxCustomNetworkItem cipItem in dev.IBoxFlowTestObjects[0].Inputs)
                {
                    byte[] oid = new byte[2];
                    // Reference is parsed as hexadecimal into a UInt16 and reversed so the high
                    // byte comes first on a little-endian host. For example, "1A2B" gives 0x1A2B,
                    // GetBytes yields [0x2B,0x1A], and the reversal produces [0x1A,0x2B].
                    oid = BitConverter.GetBytes(Convert.ToUInt16(cipItem.Reference, 16));
                    Array.Reverse(oid);
                    bufCmd = new byte[3];
                    Array.Copy(oid, 0, bufCmd, 0, 2);
                    // The command is 3 bytes: two identifier bytes, then the first byte of Factor
                    // as a short. On a little-endian host that is the low byte, so a Factor of 10
                    // puts 0x0A in bufCmd[2].
                    Array.Copy(BitConverter.GetBytes((short)cipItem.Item.Type.TypeInfo.Factor), 0, bufCmd, 2, 1);

                    PrivateTransfertWrapper.ReadCpData(iCntrl.DeviceId, Convert.ToInt32("0xFFFFFFFF", 16), bufCmd, out bufOut);

                    // The raw reply is decoded with the item's own type, and the switch then
                    // copies the value into BoxFlowTestParams by item name. Names outside the six
                    // cases are stored on the item only.
                    cipItem.Item.Value = Converter.RawToValue(cipItem.Item.Type, bufOut, true);
                    switch (cipItem.Item.Name)
                    {
                        case "TestStrokeTime":
                            bIsRValueRead = true;
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.TestStrokeTime = (float)((Common.Types.INumericValue)cipItem.Item.Value).InternalValue;
                            break;
                        case "StepsRequired":
                            bIsStepsRead = true;
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.TestSteps = Convert.ToInt32(((Common.Types.INumericValue)cipItem.Item.Value).InternalValue);
                            break;
                        case "TestHysteresis":
                            bIsHystRead = true;
                            // Any enum state above zero selects the bidirectional test; zero or
                            // less selects one-way.
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.TestHysteresis = ((Common.Types.IEnumValue)cipItem.Item.Value).ToState().Value > 0 ? TestHysteresis.eBidirectionalTest : TestHysteresis.eOneWay;
                            break;
                        case "StartingMode":
                            bIsModeRead = true;
                            // Any enum state above zero selects Close; otherwise Open.
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.StartingMode = (((Common.Types.IEnumValue)cipItem.Item.Value).ToState().Value > 0) ? ActuatorStartingMode.Close : ActuatorStartingMode.Open;
                            break;
                        case "SettlingTime":
                            bIsSettlingTimeRead = true;
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.SettlingTime = Convert.ToInt32(((Common.Types.INumericValue)cipItem.Item.Value).InternalValue);
                            break;
                        case "EffStrokeTime":
                            bIsEffRead = true;
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.EffStrokeTime = Convert.ToDecimal(((Common.Types.INumericValue)cipItem.Item.Value).InternalValue);
                            break;
                    }
                }

                if (!bIsRValueRead || !bIsStepsRead || !bIsHystRead || !bIsModeRead || !bIsSettlingTimeRead || !bIsEffRead)
                    bResult = false;
            }
            catch
            {
                bResult = false;
                throw;
            }

            return bResult;
        }
        #endregion
    }
}
