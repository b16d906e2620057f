/*
 * Fetches box-flow test files from a single VMA device through a private-transfer file upload and
 * returns their raw bytes. Each public read first uploads the summary file at instance 0. It then
 * rejects the read if the summary shows no completed test. Otherwise it uploads the requested
 * file: the test interface table at instance 1 or the first test result at instance 2. For the
 * result read it also checks a 4-byte value in the summary. Every upload runs start, sequential
 * read and end against the device id that the provider callback returns for the stored address.
 */
using System;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.CommPro.VMA;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProBacNet.Engine.FxVMA;
using JALBERIO.FXCommProBacNet.Engine.Services;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    internal class BoxFlowReadTestTableResult
    {
        /// <summary>
        /// File object type that MakeObjIdentifier combines with one of the instance numbers below
        /// to address a file on the device.
        /// </summary>
        internal const int BOX_FLOW_FILE_TYPE = 1000;
        internal const int BOX_FLOW_FILE_INFO_OBJ_INST = 0;
        internal const int BOX_FLOW_TEST_INTERFACE_TABLE_OBJ_INST = 1;
        internal const int FIRST_BOX_FLOW_TEST_RES_OBJ_INST = 2;
        internal const int SECOND_BOX_FLOW_TEST_RES_OBJ_INST = 3;
        internal const int THIRD_BOX_FLOW_TEST_RES_OBJ_INST = 4;

        IFxVMADeviceData _fxVmaDev;
        /// <summary>
        /// Resolves the stored device address to the controller whose DeviceId the uploads use.
        /// </summary>
        private DeviceProviderCallBack _deviceProvider;

        public BoxFlowReadTestTableResult(IFxVMADeviceData _fxVmaDev, DeviceProviderCallBack devProvider)
        {
            this._fxVmaDev = _fxVmaDev; 
            this._deviceProvider = devProvider;
        }

        public byte[] ReadVMATestResult()
        {
            try
            {
                // Checks the summary file before uploading the result file at instance 2.
                return _readFxVMA(FIRST_BOX_FLOW_TEST_RES_OBJ_INST);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public byte[] ReadVMATestTable()
        {
            try
            {
                // Checks only the low bit of the summary, not the result value, before uploading
                // the table at instance 1.
                return _readFxVMA(BOX_FLOW_TEST_INTERFACE_TABLE_OBJ_INST);
            }
            catch
            {
                throw;
            }
        }

        private byte[] _readFxVMA(int objectInstance)
        {
            Int32 number_of_test_set;
            Single RV_1_pos;
            byte[] testFile;
            byte[] retVal;
            try
            {
                //download test files
                testFile = _requestBoxFlowTestFile(BOX_FLOW_FILE_INFO_OBJ_INST); // Read summary file

                number_of_test_set = Convert.ToInt32(testFile[0]);
                // OR-ing with 0xFE leaves 0xFE only when bit 0 is clear. A first byte of 0 or 2
                // throws; 1 or 3 continues.
                if ((number_of_test_set | 0xFE) == 0xFE)
                {
                    //The test was unsuccesful or was not performed
                    throw new Exception(eFxVMALocalization.ERR_TEST_NOT_PERFORMED.ToString());
                }

                if (objectInstance == FIRST_BOX_FLOW_TEST_RES_OBJ_INST)
                {
                    byte[] res = new byte[4];
                    // Summary bytes 4..7 hold the value. The array needs at least 8 bytes or
                    // Array.Copy throws.
                    Array.Copy(testFile, 4, res, 0, 4 );
                    // Reversed before BitConverter reads it, so the file's most-significant-first
                    // order is decoded correctly on a little-endian machine.
                    Array.Reverse(res);
                    // The Int32 is widened to Single, so the zero check below is an exact
                    // integer-zero test.
                    RV_1_pos = BitConverter.ToInt32(res, 0);
                    if (RV_1_pos == 0.0)
                    {
                        throw new Exception(eFxVMALocalization.ERR_TEST_NOT_PERFORMED.ToString());
                    }
                }
                
                retVal = _requestBoxFlowTestFile(objectInstance);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return retVal;

        }

        private byte[] _requestBoxFlowTestFile(int objectInstance)
        {
            byte[] fileValue = null;
            try
            {
                Int32 status;
                // The device id is looked up on every upload, so each call goes through the
                // callback again.
                int d = _deviceProvider(_fxVmaDev.Address).DeviceId;
                int objID = BACnetUtility.MakeObjIdentifier(BOX_FLOW_FILE_TYPE, objectInstance);

                // The three steps must run in this order. Any nonzero status stops the sequence
                // and throws that step's localized key text, so a failed end step also discards
                // bytes already read.
                status = PrivateTransfertWrapper.StartFileUpload(d, objID);
                if (status != 0)
                    throw new ApplicationException(eFxVMALocalization.ERR_VMA_BOX_FLOW_START_DOWNLOAD_FILE.ToString());

                status = PrivateTransfertWrapper.SequentialUpload(d, objID, out fileValue);
                if (status != 0)
                    throw new ApplicationException(eFxVMALocalization.ERR_VMA_BOX_FLOW_READ_FILE.ToString());

                status = PrivateTransfertWrapper.EndFileUpload(d, objID);
                if (status != 0)
                    throw new ApplicationException(eFxVMALocalization.ERR_VMA_BOX_FLOW_END_DOWNLOAD_FILE.ToString());

            }
            catch (Exception ex)
            {
                throw ex;
            }
            return fileValue;
        }

    }
}
