using JALBERIO.CommPro.VMA;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.FxVMA
{
    /// <summary>
    /// Resolves a controller from an address string; may return null if none matches.
    /// </summary>
    public delegate IController DeviceProviderCallBack(string addr);

    /// <summary>
    /// Step and status messages of the complete box-flow test.
    /// </summary>
    public delegate void VMAPMessageHandler(object sender, ProgressMessageEventArgs e);
}

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Outcome of starting the box-flow test on the selected controllers.
    /// </summary>
    public enum TestStartProcedureReport
    {
        STARTING_BOX_FLOW_TEST,
        START_ERROR_WRITING_TEST_PARAMETERS,
        START_ERROR_STARTING_TEST
    }
}
