/*
 * Declares the simulator's direction, watch-mode and scope enums; each numbers its members from
 * zero in declared order.
 */
namespace JALBERIO.FX.Common.Simulator
{
    public enum eSimulDir
    {
        Input,
        Output,
        InpOut
    }

    public enum eWatchMode
    {
        Monitoring,
        InstantWatching
    }

    public enum eSimulScope
    {
        ObjectSimulation,
        MacroSimulation,
        DeviceSimulation,
        ApplicationSimulation,
        NoSimulationScope
    }
}
