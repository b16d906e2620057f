/*
 * Decodes one box-flow test record with a fixed layout. Bytes 0-3 hold a timestamp, byte 4 the
 * test index, 5 the steps, 6 the hysteresis, 7 the starting mode, 8-11 the stroke time, 12 the
 * status, 13 the error summary, 14-17 the rated flow, 18-19 the data size, and the sample data
 * starts at byte 20. Each multi-byte value is reversed before BitConverter reads it, so big-endian
 * data decodes on a little-endian host. Most getters wrap a failure in
 * BoxFlowDataDeconverterException, which names the field.
 */
using System;
using System.Collections.Generic;


namespace JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel
{
    class BoxFlowDataDeconverter
    {

        #region Fields

        byte[] _stream;

        #endregion

        #region Constructors

        public BoxFlowDataDeconverter(byte[] s)
        {
            _stream = s;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Not wrapped: a stream shorter than 4 bytes throws from Array.Copy directly. Example: 00
        /// 00 01 00 reverses to 00 01 00 00 and reads as 256.
        /// </summary>
        public int GetTimeStamp()
        {
            
            Byte[] buffer = new byte[4];
            Array.Copy(_stream, buffer, buffer.Length);
            
            Array.Reverse(buffer);
            Int32 x = BitConverter.ToInt32(buffer, 0);
            
            return x;
        
        }
        
        public UInt16 BoxFlowTestIndex()
        {

            try
            {
                // A stream of 4 bytes or fewer throws IndexOutOfRangeException here, which is
                // wrapped with the index field.
                return Convert.ToUInt16(_stream[4]);
            }
            catch (Exception e)
            {
                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eBoxFlowTestIndex);
            }

        }

        public int GetTestSteps()
        {

            int tstSteps = 0;

            try
            {
                tstSteps = Convert.ToInt32(_stream[5]);
            }
            catch (Exception e)
            {

                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eTestSteps);
            }

            return tstSteps;
        
        }

        public TestHysteresis GetTestHysteresis()
        {

            try
            {
                // The byte is parsed as its decimal text, and Enum.Parse accepts any numeric
                // string, so a byte matching no TestHysteresis member still returns that number
                // and does not throw.
                return (TestHysteresis)Enum.Parse(typeof(TestHysteresis), _stream[6].ToString(), true);
            }
            catch (Exception e)
            {

                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eHisteresis);
            }

        
        }

        public ActuatorStartingMode GetActuatorStartingMode()
        {

            try
            {
                // Parsed the same way as hysteresis, so a number that is not a defined mode still
                // comes back as a cast value.
                return (ActuatorStartingMode)Enum.Parse(typeof(ActuatorStartingMode), _stream[7].ToString(), true);
            }
            catch (Exception e)
            {
                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eStartingMode);
            }

        }

        public Single GetStrokeTime()
        {

            Single strokeTime;

            try
            {
                Byte[] buffer = new byte[4];
                // Reads bytes 8-11 as a big-endian IEEE single.
                Array.Copy(_stream, 8, buffer, 0, buffer.Length);

                Array.Reverse(buffer);
                strokeTime = BitConverter.ToSingle(buffer, 0);
            }
            catch (Exception e)
            {
                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eStrokeTime);
            }

            return strokeTime;
        
        }

        public BoxFlowTestStatus GetTestStatus()
        {

            try
            {
                // Parsed the same way as hysteresis, so a status byte matching no member still
                // casts without error.
                return (BoxFlowTestStatus)Enum.Parse(typeof(BoxFlowTestStatus), _stream[12].ToString(), true);
            }
            catch (Exception e)
            {

                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eTestStatus);
            }

        
        }

        public byte GetErrorSummaty()
        {

            try
            {
                // Returns the byte as it is, with no decoding.
                return _stream[13];
            }
            catch (Exception e)
            {
                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eErrorSummary);
            }

        
        }

        public Single GetRatedBoxFlow()
        {

            Single boxFlow;

            try
            {
                Byte[] buffer = new byte[4];
                // Reads bytes 14-17 as a big-endian single.
                Array.Copy(_stream, 14, buffer, 0, buffer.Length);

                Array.Reverse(buffer);
                boxFlow = BitConverter.ToSingle(buffer, 0);
            }
            catch (Exception e)
            {
                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eRatedBoxFlow);
            }

            return boxFlow;
        
        }

        /// <summary>
        /// Signed 16-bit, big-endian: bytes 00 10 give 16, which makes two samples. Bytes from 80
        /// 00 upward give a negative size.
        /// </summary>
        public int GetDataTestSize()
        {

            int datatestSize = 0;

            try
            {
                Byte[] buffer = new byte[2];
                Array.Copy(_stream, 18, buffer, 0, buffer.Length);

                Array.Reverse(buffer);
                datatestSize = BitConverter.ToInt16(buffer, 0);
            }
            catch (Exception e)
            {

                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eDataSize);
            }

            return datatestSize;
        
        }

        public byte[] GetRawDataTest()
        {

            Byte[] buffer;


            try
            {
                // A negative size makes the array allocation throw, and a stream shorter than 20
                // plus the size makes Array.Copy throw; both are wrapped as the data-test field.
                buffer = new byte[GetDataTestSize()];
                Array.Copy(_stream, 20, buffer, 0, buffer.Length);
            }
            catch (Exception e)
            {
                throw new BoxFlowDataDeconverterException("", e, eN2BoxFlowTestFile.eDataTest);
            }

            return buffer;
        
        }

        /// <summary>
        /// Each sample is 8 bytes: a big-endian speed float, then a big-endian pressure float.
        /// Integer division drops leftover bytes, so a size of 20 gives 2 samples and ignores the
        /// last 4 bytes. Exceptions from the two size reads pass up already wrapped.
        /// </summary>
        public List<TestSample> GetDataTest()
        {

            List<TestSample> testsamples = new List<TestSample>();

            Byte[] rawDataTest = GetRawDataTest();
            int dataTestSize = GetDataTestSize();

            int numberOfItems = dataTestSize / 8;

            Byte[] array;
            float speeed;
            float pressure;

            int indexInc = 8;

            for (int i = 0; i < numberOfItems; i++)
            {

                array = new byte[4];

                // Offset of sample i: i = 2 starts at byte 16 of the raw data, and its pressure at
                // byte 20.
                int l = i * indexInc;
                Array.Copy(rawDataTest, l, array, 0, array.Length);
                Array.Reverse(array);
                speeed = BitConverter.ToSingle(array, 0);

                array = new byte[4];

                l += 4;
                Array.Copy(rawDataTest, l, array, 0, array.Length);
                Array.Reverse(array);
                pressure = BitConverter.ToSingle(array, 0);

                TestSample sample = new TestSample(speeed, pressure);

                testsamples.Add(sample);

            }

            return testsamples;

        
        }


    #endregion

    }


}
