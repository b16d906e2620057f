/*
 * Exposes one box flow test of a device: its input and output points, a lookup by test item, its
 * parameters and its last result.
 */
using System.Collections.Generic;

namespace JALBERIO.CommPro.VMA.Interfaces
{
    public interface IBoxFlowTestObject
    {
        IList<IFxCustomNetworkItem> Inputs { get; }
        IList<IFxCustomNetworkItem> Outputs { get; }
        IFxCustomNetworkItem this[eBoxFlowTestItem id] { get; }
        IBoxFlowTestParams BoxFlowTestParams { get; set; }
        IBoxFlowTestResults BoxFlowTestResult { get; }
    }
}
