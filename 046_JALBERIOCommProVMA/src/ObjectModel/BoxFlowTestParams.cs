/*
 * Holds the settings of one box-flow test as plain get/set properties with no range checks. The
 * constructor gives usable defaults, so a test can be described before any device data is read.
 * BoxFlowTestResults overwrites most of these values in place when it decodes raw results.
 */
using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA.ObjectModel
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
        /// Defaults are Open starting mode, a stroke time of 90, 4 steps, one-way hysteresis, a
        /// settling time of 60 and a rated flow of zero; EffStrokeTime is not set here and so
        /// starts at the decimal default of 0.
        /// </summary>
        public BoxFlowTestParams()
        {
            this._startingMode = ActuatorStartingMode.Open;
            this._testStrokeTime = 90f;
            this._testSteps = 4;
            this._testType = TestHysteresis.eOneWay;
            this._settlingTime = 60;
            this._ratedBoxFlow = 0.0M;
        }

        public ActuatorStartingMode StartingMode
        {
            get
            {
                return _startingMode;
            }
            set
            {
                _startingMode = value;
            }
        }

        /// <summary>
        /// Stored as float; decoded results reach this setter through an explicit cast to float.
        /// </summary>
        public float TestStrokeTime
        {
            get
            {
                return _testStrokeTime;
            }
            set
            {
                _testStrokeTime = value;
            }
        }

        public int TestSteps
        {
            get
            {
                return _testSteps;
            }
            set
            {
                _testSteps = value;
            }
        }

        public TestHysteresis TestHysteresis
        {
            get
            {
                return _testType;
            }
            set
            {
                _testType = value;
            }
        }

        public int SettlingTime
        {
            get
            {
                return _settlingTime;
            }
            set
            {
                _settlingTime = value;
            }
        }

        /// <summary>
        /// When filled from raw results, the value passes through float before becoming decimal, so
        /// it carries only float precision.
        /// </summary>
        public decimal RatedBoxFlow
        {
            set
            {
                _ratedBoxFlow = value;
            }
            get
            {
                return _ratedBoxFlow;
            }
        }

        /// <summary>
        /// Effectvive stroke time
        /// </summary>
        public decimal EffStrokeTime
        {
            // Neither the constructor nor SetRawTestResults writes this value, so it stays 0 until
            // a caller sets it.
            set
            {
                _effStrokeTime = value;
            }
            get
            {
                return _effStrokeTime;
            }
        }
    }
}
