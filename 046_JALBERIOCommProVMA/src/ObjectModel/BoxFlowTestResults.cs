/*
 * Holds the outcome of one box-flow test: a status, an error summary, the measured samples and the
 * parameters the device reports. A new instance means "no test data", with an empty sample list
 * and default params. SetRawTestResults decodes a raw byte buffer through BoxFlowDataDeconverter
 * and replaces the status, summary and samples while writing the decoded params into the existing
 * params object.
 */
using System.Collections.Generic;
using JALBERIO.CommPro.VMA.Interfaces;
using System.Collections.ObjectModel;

namespace JALBERIO.CommPro.VMA.ObjectModel
{
    class BoxFlowTestResults : IBoxFlowTestResults
    {
        private List<TestSample> _samplesList;
        private BoxFlowTestStatus _testStatus;
        private BoxFlowTestErrorSummary _testErrorSummary;
        private IBoxFlowTestParams _testParams;

        public BoxFlowTestResults()
        {
            _testStatus = BoxFlowTestStatus.eNoTestData;
            _testErrorSummary = new BoxFlowTestErrorSummary();
            _samplesList = new List<TestSample>();
            _testParams = new BoxFlowTestParams();
        }

        /// <summary>
        /// Each read wraps the current list in a new read-only view; SetRawTestResults swaps in a
        /// new list, so a view taken earlier keeps showing the old samples.
        /// </summary>
        public ReadOnlyCollection<TestSample> TestSamples
        {
            get
            {
                return new ReadOnlyCollection<TestSample>(_samplesList);
            }   
        }

        public IBoxFlowTestParams TestParams
        {
            get { return _testParams; }
        }

        /// <summary>
        /// Params are updated in place, so a reference obtained from TestParams earlier stays
        /// current; SettlingTime and EffStrokeTime are not decoded and keep their previous values.
        /// </summary>
        public void SetRawTestResults(byte[] b)
        {
            BoxFlowDataDeconverter deconverter = new BoxFlowDataDeconverter(b);
            this._testParams.StartingMode = deconverter.GetActuatorStartingMode();
            this._testParams.TestSteps = deconverter.GetTestSteps();
            this._testParams.TestStrokeTime = (float)deconverter.GetStrokeTime();
            this._testParams.TestHysteresis = deconverter.GetTestHysteresis();
            this._testParams.RatedBoxFlow = (decimal)(float)deconverter.GetRatedBoxFlow();
            // The numeric status is cast to the enum without a range check, so an unknown code
            // becomes an undefined enum value.
            this._testStatus = (BoxFlowTestStatus)deconverter.GetTestStatus();
            this._testErrorSummary = new BoxFlowTestErrorSummary(deconverter.GetErrorSummaty());
            this._samplesList = deconverter.GetDataTest();

        }

        #region IBoxFlowTestResults Members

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



        #endregion
    }
}
