/*
 * Carries the device list into the box-flow start procedure and carries its results back out: the
 * devices not started, whether the test started, and a report code with its display text. The
 * device list is the caller's own IList, stored as given, while the not-started list is created
 * empty per instance.
 */
using System.Collections.Generic;

using JALBERIO.CommPro.VMA;
using JALBERIO.CommPro.VMA.Interfaces;

using System.Collections.Generic;





namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    class BoxFlowTestStartProcedureParams : ProcedureParams
    {
        private IList<IFxVMADeviceData> _fxVmaDevList;
        private IList<IFxVMADeviceData> _KOfxVmaDevList;
        private bool _testStarted;
        /// <summary>
        /// Defaults to the success code, so ReportMessage reads "Starting Box Flow Test" until the
        /// procedure sets another value.
        /// </summary>
        TestStartProcedureReport _report = TestStartProcedureReport.STARTING_BOX_FLOW_TEST;
        public BoxFlowTestStartProcedureParams(IList<IFxVMADeviceData> fxVmaDevs)
        {
            _fxVmaDevList = fxVmaDevs;
            _KOfxVmaDevList = new List<IFxVMADeviceData>();
        }

        public IList<IFxVMADeviceData> FxVmaDevs
        {
            get { return _fxVmaDevList; }
        }
        public IList<IFxVMADeviceData> FxVmaDevsNotStarted
        {
            get { return _KOfxVmaDevList ; }
        }
        public bool TestStarted
        {
            get { return _testStarted; }
            set { _testStarted = value; }
        }

        public TestStartProcedureReport Report
        {
            get { return _report; }
            set { _report = value; }
        }

        public string ReportMessage
        {
            get { return _testStartProcedureReportToString(_report); }
        }

        /// <summary>
        /// Codes outside the three handled cases map to an empty string.
        /// </summary>
        private string _testStartProcedureReportToString(TestStartProcedureReport report)
        {
            string strReport = string.Empty;
            switch (report)
            {
                case TestStartProcedureReport.START_ERROR_WRITING_TEST_PARAMETERS:
                    strReport = "Error Writing Test Parameters";
                    break;
                case TestStartProcedureReport.START_ERROR_STARTING_TEST:
                    strReport = "Error Starting Test";
                    break;
                case TestStartProcedureReport.STARTING_BOX_FLOW_TEST:
                    strReport = "Starting Box Flow Test";
                    break;
            }
            return strReport;
        }
    }
}
