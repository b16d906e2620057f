/*
 * Declares box flow test results: read-only samples and parameters, a settable status and error
 * summary, and a setter for raw bytes.
 */
using System.Collections.ObjectModel;

namespace JALBERIO.CommPro.VMA.Interfaces
{
    public interface IBoxFlowTestResults
    {
        ReadOnlyCollection<TestSample> TestSamples { get; }
        BoxFlowTestStatus TestStatus { get; set; }
        BoxFlowTestErrorSummary TestErrorSummary { get; set; }
        IBoxFlowTestParams TestParams { get; }
        void SetRawTestResults(byte[] b);
    }
}
