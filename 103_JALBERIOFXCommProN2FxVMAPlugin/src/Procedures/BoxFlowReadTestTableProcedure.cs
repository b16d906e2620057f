/*
 * Reads each selected device's box-flow test table over the N2 network and turns it into test
 * parameters. Begin walks the device list taken from the params passed as the worker argument. For
 * each device still marked for test it calls ReadVMATestTable, which fetches the raw table through
 * BoxFlowReadTestTableResult's fixed message sequence, builds the device's test objects from it
 * and reads each input point from device memory. A device that fails is unmarked, added to the
 * not-started list and given an error code string.
 */
using System;
using System.ComponentModel;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Generics;
using JALBERIO.FxCommProN2.FxVMAPlugin.Data;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;



namespace JALBERIO.FxCommProN2.FxVMAPlugin.Procedures
{
    /// <summary>
    /// Procedure run on a BackgroundWorker; the worker, its event args and the params are kept in
    /// fields so Cancel can reach the same DoWorkEventArgs that Begin received.
    /// </summary>
    class BoxFlowReadTestTableProcedure : IProcedure
    {


        # region declarations

        protected DoWorkEventArgs _eDoWorkEventArgs;
        protected BackgroundWorker _worker;
        protected BoxFlowReadTestTableProcedureParams _params;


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
        /// Actual class method (implementation of <see cref="IProcedure"/>). This reads the test table of every device selected for the test.
        /// </summary>
        /// <param name="worker">The <see cref="BackgroundWorker"/> implementing the actual operation</param>
        /// <param name="e"></param>
        /// <returns>True if the operation is completed sucessfully, false otherwise</returns>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            // Starts false, so a run with no device marked ToBeTested returns false; otherwise it
            // ends up holding the result of the last device read, not a combined result.
            bool retVal = false;

            // Cancellation is checked only once, before any device is read; the loop below does
            // not poll it.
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
                    _params = (BoxFlowReadTestTableProcedureParams)e.Argument;
                    // Error messages from an earlier run on the same params object are dropped
                    // here, while FxVmaDevsNotStarted is not cleared.
                    _params.ErrorMessages.Clear();

                    //ok start file reading on every device selected for the Test
                    foreach (IFxVMADeviceData fxDev in _params.FxVmaDevs)
                    {
                        if (fxDev.ToBeTested)
                        {
                            try
                            {
                                // A false return means the table was read but at least one of the
                                // six required inputs was missing; exceptions from the read go to
                                // the catch below instead.
                                retVal = ReadVMATestTable(fxDev, _params.SettlingTimeDefault);
                                if (retVal == false)
                                {
                                    // Unmarking the device keeps later steps that filter on
                                    // ToBeTested from using it.
                                    fxDev.ToBeTested = false;
                                    _params.FxVmaDevsNotStarted.Add(fxDev);
                                    ErrorMessage errAddr = new ErrorMessage();
                                    errAddr.address = fxDev.IN2Device.N2Address;
                                    errAddr.mess = "NOT_ALL_PARAMETERS_ARE_PRESENT";
                                    _params.ErrorMessages.Add(errAddr);

                                }

                            }
                            catch
                            {
                                // Any exception while reading lands here, and one ping decides the
                                // message: a device that answers gets BFT_NOT_AVAILABLE, one that
                                // does not is reported off line.
                                ErrorMessage errAddr = new ErrorMessage();
                                fxDev.ToBeTested = false;
                                _params.FxVmaDevsNotStarted.Add(fxDev);
                                errAddr.address = fxDev.IN2Device.N2Address;

                                if (fxDev.IN2Device.NetworkDevice.Ping(1) == true)
                                {
                                    errAddr.mess = "BFT_NOT_AVAILABLE";
                                }
                                else
                                {
                                    errAddr.mess = "DEVICE_OFF_LINE";
                                }

                                _params.ErrorMessages.Add(errAddr);
                            }
                        }
                    }

                }
                catch
                {
                    // Failures outside the per-device handling, such as an argument of the wrong
                    // type, end the run with false and add no error message.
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
            // Only flags the event args; it does not interrupt a read already in progress.
            this._eDoWorkEventArgs.Cancel = true;
        }

        #endregion

        #region private methods

        private byte[] ReadCompileParamsTable(string deviceAddress)
        {
            return null;
        }

        /// <summary>
        /// Returns true only when all six named inputs (TestStrokeTime, StepsRequired,
        /// TestHysteresis, StartingMode, SettlingTime, EffStrokeTime) are among the inputs of the
        /// first test object; each one found sets its flag and copies its value into
        /// BoxFlowTestParams.
        /// </summary>
        private bool ReadVMATestTable(IFxVMADeviceData dev, int settlingTimeDefault)
        {
            bool retVal = true;
            byte[] vmaTestTable = null;
            bool TestSteps = false, TestStrokeTime = false, TestHysteresis = false,
            StartingMode = false, SettlingTime = false, EffStrokeTime = false;


            // Reader bound to this device, whose network connection carries every message of the
            // table read.
            BoxFlowReadTestTableResult testResult = new BoxFlowReadTestTableResult(dev);

            try
            {
                //reding the VMA test file    
                vmaTestTable = testResult.ReadVMATestTable();

                //building test objects with reading file
                dev.BuildBoxFlowTestObjects(vmaTestTable);

                //set settling time default
                dev.IBoxFlowTestObjects[0].BoxFlowTestParams.SettlingTime = settlingTimeDefault;

                // Only the first test object is filled; the default settling time set just above
                // is overwritten if the inputs include SettlingTime.
                foreach (IFxCustomNetworkItem input in dev.IBoxFlowTestObjects[0].Inputs)
                {

                    // Each input's value is read fresh from raw device memory at its reference,
                    // decoded by the item's type ID, before the name switch uses it.
                    input.Item.Value = dev.IN2Device.ValueProvider.ReadRawMemory(Convert.ToByte(dev.IN2Device.N2Address), input.Reference, input.Item.Type.ID);

                    switch (input.Item.Name)
                    {
                        case "TestStrokeTime":
                            TestStrokeTime = true;
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.TestStrokeTime = (float)((INumericValue)input.Item.Value).InternalValue;
                            break;
                        case "StepsRequired":
                            TestSteps = true;
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.TestSteps = Convert.ToInt32(((INumericValue)input.Item.Value).InternalValue);
                            break;
                        case "TestHysteresis":
                            TestHysteresis = true;
                            // Hysteresis is an enum point: a state value above zero, for example
                            // 1, selects two-way testing, while 0 selects one-way.
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.TestHysteresis =
                                ((INameValueCouple<int, string>)((IEnumValue)input.Item.Value).ToState()).Value > 0 ?
                                ObjectModel.TestHysteresis.eTwoWays : ObjectModel.TestHysteresis.eOneWay;
                            break;
                        case "StartingMode":
                            StartingMode = true;
                            // Same rule for the starting mode: a state value above zero selects
                            // Close, zero selects Open.
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.StartingMode =
                                ((INameValueCouple<int, string>)((IEnumValue)input.Item.Value).ToState()).Value > 0 ?
                                ActuatorStartingMode.Close : ActuatorStartingMode.Open;
                            break;
                        case "SettlingTime":
                            SettlingTime = true;
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.SettlingTime = Convert.ToInt32(((INumericValue)input.Item.Value).InternalValue);
                            break;
                        case "EffStrokeTime":
                            EffStrokeTime = true;
                            dev.IBoxFlowTestObjects[0].BoxFlowTestParams.EffStrokeTime = Convert.ToDecimal(((INumericValue)input.Item.Value).InternalValue);
                            break;
                        default:
                            break;
                    }
                }

                // Example: a table that defines every input except EffStrokeTime still fills the
                // other five parameters, but the method returns false and Begin reports
                // NOT_ALL_PARAMETERS_ARE_PRESENT.
                if (!TestStrokeTime || !TestSteps || !TestHysteresis || !StartingMode ||
                    !SettlingTime || !EffStrokeTime)
                {
                    retVal = false;
                }
                       


            }
            catch
            {
                retVal = false;
                // Rethrows so Begin can classify the failure by pinging the device.
                throw;
            }

            return retVal;

        }




        #endregion


    }





    #region testResult Class

    /// <summary>
    /// This class is contained into every single FX VMA device class
    /// </summary>
    class BoxFlowReadTestTableResult
    {

        /// <summary>
        /// Device whose network connection carries every message of the file upload.
        /// </summary>
        private IFxVMADeviceData _fxVmaDev;


        public BoxFlowReadTestTableResult(IFxVMADeviceData _fxVmaDev)
        {
            this._fxVmaDev = _fxVmaDev;
        }

        public IFxVMADeviceData FxVmaDev
        {
            get
            {
                return this._fxVmaDev;
            }
        }

        /// <summary>
        /// Reads file 1 for test index 0; unlike the table read, this path also rejects a file
        /// whose reported size is zero.
        /// </summary>
        public byte[] ReadVMATestResult()
        {
            try
            {
                return ReadFxVMA(1, 0);
            }
            catch (Exception e)
            {
                throw e;
            }

        }

        public byte[] ReadVMATestTable()
        {
            try
            {
                // Reads file 0 for test index 0; the size field of the info reply is not checked
                // on this path.
                return ReadFxVMA(0, 0);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Runs the upload conversation in a fixed order: file-info request, options download
        /// selecting file and test index, sequential-upload start, repeated record uploads,
        /// sequential-upload end. A step that fails throws an exception whose message names that
        /// step, so a returned array means every step succeeded.
        /// </summary>
        private byte[] ReadFxVMA(UInt16 fileIndicator, UInt16 boxFlowTestIndex)
        {

            bool retVal = true;
            //some variables..
            byte[] fileInfoMess;
            byte[] fileUpload;
            int errCode;
            float fileSize = 0;

            //1st message
            try
            {

                fileInfoMess = RequestBoxFlowTestFileInfo();
                errCode = Convert.ToInt32(fileInfoMess[0]);

                // Only bit 0 of the first reply byte decides presence: 0x00 or 0x02 gives 0xFE and
                // throws, while 0x01 or 0x03 gives 0xFF and continues.
                if ((errCode | 0xFE) == 0xFE)
                    throw new Exception("ERR_MESS_FILE_IS_NOT_PRESENT");

                if (fileIndicator == 1)
                {
                    byte[] temp = new byte[4];
                    // Bytes 4 to 7 of the info reply hold the size most significant byte first;
                    // reversing them lets BitConverter on a little-endian machine read them, so 00
                    // 00 01 2C gives 300.
                    Array.Copy(fileInfoMess, 4, temp, 0, temp.Length);
                    Array.Reverse(temp);
                    fileSize = Convert.ToInt32(BitConverter.ToInt32(temp, 0));
                    if (fileSize == 0)
                        throw new Exception("ERR_MESS_FILE_IS_NOT_PRESENT");
                }

                //2n message
                retVal = DownloadOptions(fileIndicator, boxFlowTestIndex);

                //3rd message
                if (retVal)
                    retVal = SequentialUploadRequest();
                else
                    throw new Exception("ERR_MESS_DOWNLOAD_OPTION");

                //Multiple messages
                if (retVal)
                    fileUpload = UploadBoxFlowInterfaceTable();
                else
                    throw new Exception("ERR_MESS_SEQ_UPLOAD_REQUEST");

                //4rd message
                if (retVal)
                    retVal = SequentialUploadEnd();
                else
                    throw new Exception("ERR_MESS_SEQ_UPLOAD_BOXFLOW_INTERFACE_TABLE");

                if (!retVal)
                    throw new Exception("ERR_MESS_SEQ_UPLOAD_END");
            }

            catch (Exception e)
            {

                throw e;
            }

            return fileUpload;

        }

        //1° message
        private byte[] RequestBoxFlowTestFileInfo()
        {

            byte[] retVal = null;

            try
            {

                bool reqReceived;


                // The reqReceived flag of this first upload is ignored; only the returned bytes
                // are used.
                retVal = _fxVmaDev.IN2Device.NetworkDevice.UploadRecord((UInt16)eOptionObjectTypes.eRecordBoxFlowTestData, out reqReceived);

            }
            catch (Exception e)
            {
                throw e;
            }

            return retVal;
        }
        //2° message
        private bool DownloadOptions(UInt16 fileIndicator, UInt16 boxFlowTestIndex)
        {
            bool retVal = true;
            // Two-byte option record: file indicator first, then test index; Convert.ToByte throws
            // for values above 255.
            byte[] options = new byte[2];
            options[0] = Convert.ToByte(fileIndicator);
            options[1] = Convert.ToByte(boxFlowTestIndex);

            try
            {
                _fxVmaDev.IN2Device.NetworkDevice.DownloadRecord((UInt16)eOptionObjectTypes.eBfOptions, options, true);

            }
            catch
            {
                retVal = false;
            }
            return retVal;
        }
        //3° message
        private bool SequentialUploadRequest()
        {
            //if you can request Sequential Upload you can Upload Sequentially
            bool retVal = true;
            byte[] messUpload = new byte[1];
            // Code 2 in this one-byte record starts the sequential upload; SequentialUploadEnd
            // sends 3 on the same record type to stop it.
            messUpload[0] = 2;
            retVal = SequentialUpload(messUpload);
            return retVal;
        }
        //4° message
        private bool SequentialUploadEnd()
        {
            //stop Sequential Upload
            bool retVal = true;
            byte[] messUpload = new byte[1];
            messUpload[0] = 3;
            retVal = SequentialUpload(messUpload);
            return retVal;
        }
        //both 3° e 4°
        private bool SequentialUpload(byte[] messUpload)
        {
            bool retVal = true;
            try
            {
                // Any exception becomes false, and ReadFxVMA then throws its own message for the
                // step that failed.
                _fxVmaDev.IN2Device.NetworkDevice.DownloadRecord((UInt16)eOptionObjectTypes.eRecordBoxFlowTestData, messUpload, true);
            }
            catch
            {
                retVal = false;
            }
            return retVal;
        }
        //5° messages
        private byte[] UploadBoxFlowInterfaceTable()
        {


            bool reqReceived = false;
            byte[] completeFileVector = null;
            byte[] vector = null;
            byte[] record = null;
            byte[] recordData = null;



            // Keeps requesting interface records until the upload call sets reqReceived, so the
            // record returned by that final call is still appended.
            while (reqReceived == false)
            {
                try
                {
                    record = _fxVmaDev.IN2Device.NetworkDevice.UploadRecord((UInt16)eOptionObjectTypes.eBfInterface, out reqReceived);

                    // A null record adds nothing and the loop goes on; if the only call returns
                    // null with the flag set, the method returns null.
                    if (record != null)
                    {

                        if (completeFileVector != null)
                        {
                            // Each pass copies the bytes gathered so far, allocates a larger array
                            // and appends the new record with its first four bytes skipped.
                            // Example: records of 20 and 12 bytes give 16 bytes, then 16 + 8 = 24.
                            vector = new byte[completeFileVector.Length];
                            Array.Copy(completeFileVector, vector, completeFileVector.Length);

                        }
                        else
                        {
                            vector = new byte[0];
                        }

                        recordData = new byte[record.Length - 4];
                        Array.Copy(record, 4, recordData, 0, recordData.Length);

                        completeFileVector = new byte[recordData.Length + vector.Length];

                        if (vector.Length > 0)
                        {
                            Array.Copy(vector, completeFileVector, vector.Length);
                        }
                        Array.Copy(recordData, 0, completeFileVector, vector.Length, recordData.Length);
                    }
                }
                catch (Exception e)
                {
                    throw e;
                }

            }
            return completeFileVector;



        }





    }

    #endregion





}
