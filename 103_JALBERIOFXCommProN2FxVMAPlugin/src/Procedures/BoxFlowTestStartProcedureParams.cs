/*
 * Input and output holder for the test-start procedure: the caller supplies the device list, and
 * the procedure fills the not-started list, TestStarted and Report, which ReportMessage turns into
 * a fixed English text.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FxCommProN2.FxVMAPlugin.Data;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.Procedures
{
    class BoxFlowTestStartProcedureParams : ProcedureParams
    {
        
        private IList<IFxVMADeviceData> _fxVmaDevList;
        private IList<IFxVMADeviceData> _KOfxVmaDevList;
        /// <summary>
        /// Stays false until the start procedure has started every device without a write error and
        /// no cancellation was pending.
        /// </summary>
        private bool _testStarted = false;

        /// <summary>
        /// Starts as Success, so a run that never assigns Report still reports success.
        /// </summary>
        private TestStartProcedureReport _report = TestStartProcedureReport.Success;
		
        /// <summary>
        /// <see cref="BoxFlowTestStartProcedureParams"/>
        /// </summary>
        /// <param name="fxVmaDevs"></param>
        public BoxFlowTestStartProcedureParams(IList<IFxVMADeviceData> fxVmaDevs)
        {
            // Holds the caller's list object itself rather than a copy; the not-started list
            // starts empty and is only added to.
            this._fxVmaDevList = fxVmaDevs;
            this._KOfxVmaDevList = new List<IFxVMADeviceData>();

        }
        /// <summary>
        /// Get the list of fxVmas selected for tests Start
        /// </summary>
        public IList<IFxVMADeviceData> FxVmaDevs 
        {
            get
            {
                return this._fxVmaDevList;
            }
        }

        /// <summary>
        /// Get the list of fxVmas KO for Test Start
        /// </summary>
        public IList<IFxVMADeviceData> FxVmaDevsNotStarted
        {
            get
            {
                return _KOfxVmaDevList;
            }
        }
        public bool TestStarted
        {
            get
            {
                return this._testStarted;
            }

            set
            {
                this._testStarted = value;
            }
        }

        public TestStartProcedureReport Report 
        {
            get 
            { 
                return this._report;
            }

            set
            {
                this._report = value;
            }
        }

        public string ReportMessage
        {
            get
            {
                return this._testStartProcedureReportToString(_report);
            }
        }

        private string _testStartProcedureReportToString(TestStartProcedureReport report)
        {
            string res = string.Empty;
            // A report value without a case here yields an empty string.
            switch (report)
            {
                case TestStartProcedureReport.ErrorWritingTestPars:
                    res = "Error Writing Test Parameters";
                    break;
                case TestStartProcedureReport.ErrorStartingTest:
                    res = "Error Starting Test";
                    break;
                case TestStartProcedureReport.Success:
                    res = "Starting Box Flow Test";
                    break;
            }
            return res;
        }

        


    }

    
}
