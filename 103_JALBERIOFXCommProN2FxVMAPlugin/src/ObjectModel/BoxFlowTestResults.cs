/*
 * Holds the data model for one VMA box-flow test: its settings, its outcome status, a raw error
 * byte and the position/flow samples it measured. BoxFlowTestResults starts with default settings
 * and no data. SetRawTestResults fills it from a raw byte payload by passing the bytes to
 * BoxFlowDataDeconverter and copying each value out. The settings object is created once and then
 * updated in place, while the status, error summary and sample list are replaced on every call.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel
{
    class BoxFlowTestParams : IBoxFlowTestParams
    {
        private ActuatorStartingMode _startingMode;
        private float _testStrokeTime;
        private int _testSteps;
        private TestHysteresis _testType;
        private int _settlingTime;
        private decimal _ratedBoxFlow;
        private decimal _effStrokeTime;
        
        /// <summary>
        /// Defaults are open starting mode, stroke time 90, 4 steps, one-way hysteresis, settling
        /// time 60 and rated flow 0. EffStrokeTime keeps decimal's default of 0.
        /// </summary>
        public BoxFlowTestParams()
        {
            _startingMode = ActuatorStartingMode.Open;
            _testStrokeTime = 90;
            _testSteps = 4;
            _testType = TestHysteresis.eOneWay;
            _settlingTime = 60;
            _ratedBoxFlow = 0;
        }

        public ActuatorStartingMode StartingMode
        {
            get { return _startingMode; }
            set { _startingMode = value; }
        }

        public float TestStrokeTime
        {
            get { return _testStrokeTime; }
            set { _testStrokeTime = value; }
        }

        public int TestSteps
        {
            get { return _testSteps; }
            set { _testSteps = value; }
        }

        public TestHysteresis TestHysteresis
        {
            get { return _testType; }
            set { _testType = value; }
        }

        public int SettlingTime
        {
            get { return _settlingTime; }
            set { _settlingTime = value; }
        }

        public decimal RatedBoxFlow
        {
            get { return _ratedBoxFlow; }
            set { _ratedBoxFlow = value; }
        }

        public decimal EffStrokeTime
        {
            get { return _effStrokeTime; }
            set { _effStrokeTime = value; }
        }
    }
    class BoxFlowTestResults : IBoxFlowTestResults
    {
        private List<TestSample> _samplesList;
        private BoxFlowTestStatus _testStatus;
        private BoxFlowTestErrorSummary _testErrorSummary;
        private IBoxFlowTestParams _testParams;

        /// <summary>
        /// Starts with status eNoTestData, an error summary of 0, no samples and default params, so
        /// readers see empty but usable values before any result is loaded.
        /// </summary>
        public BoxFlowTestResults()
        {
            _testStatus = BoxFlowTestStatus.eNoTestData;
            _testErrorSummary = new BoxFlowTestErrorSummary();
            _samplesList = new List<TestSample>();
            _testParams = new BoxFlowTestParams();
        }

        public ReadOnlyCollection<TestSample> TestSamples
        {
            // Builds a new read-only wrapper on every get. SetRawTestResults swaps in a new list,
            // so a wrapper taken earlier keeps showing the previous samples.
            get { return new ReadOnlyCollection<TestSample>(_samplesList); }
        }

        public IBoxFlowTestParams TestParams
        {
            get { return _testParams; }
        }

        /// <summary>
        /// Overwrites starting mode, steps, stroke time, hysteresis and rated flow in the existing
        /// params object, and leaves SettlingTime and EffStrokeTime as they were. Status, error
        /// summary and sample list are replaced with what the payload holds.
        /// </summary>
        public void SetRawTestResults(byte[] b)
        {
            BoxFlowDataDeconverter bfDaD = new BoxFlowDataDeconverter(b);
            
            _testParams.StartingMode = bfDaD.GetActuatorStartingMode();
            _testParams.TestSteps = bfDaD.GetTestSteps();
            _testParams.TestStrokeTime = bfDaD.GetStrokeTime();
            _testParams.TestHysteresis = bfDaD.GetTestHysteresis();
            // The rated flow passes through float before becoming decimal, so it carries only
            // float precision.
            _testParams.RatedBoxFlow = (decimal)(float)bfDaD.GetRatedBoxFlow();

            _testStatus = bfDaD.GetTestStatus();
            _testErrorSummary = new BoxFlowTestErrorSummary(bfDaD.GetErrorSummaty());
            _samplesList = bfDaD.GetDataTest();
        }

        public BoxFlowTestStatus TestStatus
        {
            get { return _testStatus; }
            set { _testStatus = value; }
        }

        public BoxFlowTestErrorSummary TestErrorSummary
        {
            get { return _testErrorSummary; }
            set { _testErrorSummary = value; }
        }
    }

    /// <summary>
    /// Wraps the raw error byte taken from a result payload. No bit of it is interpreted here.
    /// </summary>
    public class BoxFlowTestErrorSummary
    {
        private byte _value;

        public BoxFlowTestErrorSummary()
        {
            _value = 0;
        }

        public BoxFlowTestErrorSummary(byte v)
        {
            _value = v;
        }

        public byte RawValue()
        {
            return _value;
        }

        /// <summary>
        /// This is the setter overload of RawValue; it takes the new byte as its argument.
        /// </summary>
        public void RawValue(byte v)
        {
            _value = v;
        }

        /// <summary>
        /// Prints the byte as a decimal number; for example, 5 gives "5".
        /// </summary>
        public override string ToString()
        {
            return _value.ToString();
        }
    }

    public class TestSample
    {
        private float _flow;
        private float _position;

        /// <summary>
        /// The arguments come position first and flow second, which is the reverse of the field
        /// order.
        /// </summary>
        public TestSample(float p, float f)
        {
            _flow = f;
            _position = p;
        }

        public float Position
        {
            get { return _position; }
            set { _position = value; }
        }

        public float Flow
        {
            get { return _flow; }
            set { _flow = value; }
        }

    }
}
