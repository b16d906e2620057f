/*
 * Reads fields at fixed offsets from a raw box flow test record held as a byte array. The layout
 * is: bytes 0–3 timestamp, 4 test index, 5 step count, 6 hysteresis, 7 starting mode, 8–11 stroke
 * time, 12 status, 13 error summary, 14–17 rated flow, 18–19 data length, and sample data from
 * byte 20. Multi-byte values are reversed before BitConverter reads them, which decodes big-endian
 * data on a little-endian machine. Getters can be called in any order. All but GetTimeStamp and
 * GetDataTest wrap failures in BoxFlowDataDeconverterException, tagged with the failing field.
 */
using System;
using System.Collections.Generic;
using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA.ObjectModel
{
    internal class BoxFlowDataDeconverter
    {
        private byte[] _stream;

        internal BoxFlowDataDeconverter(byte[] s)
        {
            _stream = s;
        }

        internal int GetTimeStamp()
        {
            byte[] stampArray = new byte[4];
            // There is no try block here, so a short or null stream surfaces as the raw exception
            // rather than a BoxFlowDataDeconverterException.
            Array.Copy(_stream, stampArray, stampArray.Length);
            Array.Reverse(stampArray);
            int tempStamp = BitConverter.ToInt32(stampArray, 0);

            return tempStamp;
        }

        internal ushort BoxFlowTestIndex()
        {
            try
            {
                // Converting a byte to ushort cannot fail, so the catch only sees a null stream or
                // one with fewer than five bytes.
                return Convert.ToUInt16(_stream[4]);
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eBoxFlowTestIndex);
            }
        }

        internal int GetTestSteps()
        {
            int retValue = 0;

            try
            {
                    retValue = Convert.ToInt32(_stream[5]);
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eTestSteps);
            }

            return retValue;
        }

        internal TestHysteresis GetTestHysteresis()
        {
            TestHysteresis retValue;
            try
            {
                // Enum.Parse accepts any numeric string, even one with no named member. An unknown
                // byte therefore comes back as an unnamed TestHysteresis value instead of
                // throwing, and the catch mostly covers a stream that is too short.
                retValue = (TestHysteresis)Enum.Parse(typeof(TestHysteresis),
                                                      _stream[6].ToString(),
                                                      true);
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eHisteresis);
            }

            return retValue;
        }

        internal ActuatorStartingMode GetActuatorStartingMode()
        {
            ActuatorStartingMode retValue;
            try
            {
                // The same parsing rule applies as for the hysteresis byte: undefined values pass
                // through unchanged.
                retValue = (ActuatorStartingMode)Enum.Parse(
                                                    typeof(ActuatorStartingMode),
                                                    _stream[7].ToString(),
                                                    true);
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eStartingMode);
            }

            return retValue;
        }

        internal float GetStrokeTime()
        {
            float retValue;
            try
            {
                byte[] timeArray = new byte[4];
                // Reads four bytes from offset 8 and reverses them. For example, bytes 3F 80 00 00
                // decode as 1.0f under IEEE 754.
                Array.Copy(_stream, 8, timeArray, 0, timeArray.Length);
                Array.Reverse(timeArray);
                retValue = BitConverter.ToSingle(timeArray, 0);
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eStrokeTime);
            }

            return retValue;
        }

        internal BoxFlowTestStatus GetTestStatus()
        {
            BoxFlowTestStatus retValue;
            try
            {
                retValue = (BoxFlowTestStatus)Enum.Parse(typeof(BoxFlowTestStatus),
                                                         _stream[12].ToString(),
                                                         true);
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eTestStatus);
            }

            return retValue;
        }

        internal byte GetErrorSummaty()
        {
            byte retValue;

            try
            {
                // The byte is returned as is; its bits are the flags that BoxFlowTestErrorSummary
                // holds and TxtExport describes.
                retValue = _stream[13];
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eErrorSummary);
            }

            return retValue;
        }

        internal float GetRatedBoxFlow()
        {
            float retValue;
            try
            {
                byte[] flowRateArray = new byte[4];
                Array.Copy(_stream, 14, flowRateArray, 0, flowRateArray.Length);
                Array.Reverse(flowRateArray);
                retValue = BitConverter.ToSingle(flowRateArray, 0);
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eRatedBoxFlow);
            }
            return retValue;
        }

        internal int GetDataTestSize()
        {
            int retValue = 0;
            try
            {
                //Acquisizione dei dati del test.
                byte[] dataSizeArray = new byte[2];
                Array.Copy(_stream, 18, dataSizeArray, 0, dataSizeArray.Length);
                Array.Reverse(dataSizeArray);
                // The length is read as a signed 16-bit value: bytes 00 28 give 40, but anything
                // from 80 00 upward is negative. A negative length makes GetRawDataTest fail with
                // an overflow when it sizes its array.
                retValue = BitConverter.ToInt16(dataSizeArray, 0);
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eDataSize);
            }
            return retValue;
        }

        internal byte[] GetRawDataTest()
        {
            byte[] retValue;
            try
            {
                // The length comes from bytes 18–19. A stream shorter than 20 plus that length
                // makes Array.Copy throw, which is reported as eDataTest.
                retValue = new byte[GetDataTestSize()];
                Array.Copy(_stream, 20, retValue, 0, retValue.Length);
            }
            catch (Exception ex)
            {
                throw new BoxFlowDataDeconverterException("", ex, eBoxFlowTestFile.eDataTest);
            }

            return retValue;
        }

        internal List<TestSample> GetDataTest()
        {
            List<TestSample> resultData = new List<TestSample>();
            byte[] streamByte = GetRawDataTest();
            int lenghtArray = GetDataTestSize();
            // Each point is a position float followed by a flow float, taking 2 × eFloat bytes.
            // Integer division drops any trailing partial point: if eFloat is 4, a length of 44
            // gives 5 samples and the last 4 bytes are ignored.
            int sActuatorSteps = lenghtArray / ((int)BytesPerField.eFloat * 2);
            float tempPos, tempFlw;
            int bytePerPoint = (int)BytesPerField.eFloat * 2;

            for (int index = 0; index < sActuatorSteps; index++)
            {
                byte[] tempArray = new byte[(int)BytesPerField.eFloat];
                int pos = index * (int)bytePerPoint;

                // Each float of a point is reversed on its own before decoding, the same way as
                // the header fields.
                Array.Copy(streamByte, pos, tempArray, 0, tempArray.Length);
                Array.Reverse(tempArray);
                tempPos = BitConverter.ToSingle(tempArray, 0);
                
                tempArray = new byte[(int)BytesPerField.eFloat];
                pos += (int)BytesPerField.eFloat;

                Array.Copy(streamByte, pos, tempArray, 0, tempArray.Length);
                Array.Reverse(tempArray);
                tempFlw = BitConverter.ToSingle(tempArray, 0);

                TestSample tempSample = new TestSample(tempPos, tempFlw);

                resultData.Add(tempSample);
            }

            return resultData;
        }   
    }

    internal class BoxFlowDataDeconverterException : System.ApplicationException
    {
        /// <summary>
        /// Identifies which record field failed to decode; callers read it through
        /// DeconverterError.
        /// </summary>
        private eBoxFlowTestFile _fieldError;

        internal BoxFlowDataDeconverterException(string message, eBoxFlowTestFile fieldError)
            : base(message)
        {
            _fieldError = fieldError;
        }

        internal BoxFlowDataDeconverterException(string message, System.Exception innerException, eBoxFlowTestFile fieldError)
            : base(message, innerException)
        {
            _fieldError = fieldError;
        }

        internal eBoxFlowTestFile DeconverterError
        {
            get { return _fieldError; }
        }
    }
}
