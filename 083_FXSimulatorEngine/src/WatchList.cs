using System;
using JALBERIO.FX;
using JALBERIO.Common.Items;
using JALBERIO.FX.Common;
using JALBERIO.FX.Simulator;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Devices;
using ISimulableOutput = JALBERIO.FX.ISimulableOutput;

namespace FXSimulatorEngine
{
    /// <summary>
    /// Members are numbered implicitly from 0, so Dispatchable is the default, and inserting a
    /// member earlier would renumber any stored or cast values.
    /// </summary>
    public enum eListEntryState
    {
        Dispatchable,
        Dispatched,
        Removable,
        Removed,
        DispatchableSAS
    };

    /// <summary>
    /// Allows the type of input to determine how the input is displayed on the SAS and FX Builder.
    /// </summary>
    public enum eListableType
    {
        Variable = 0,
        Signal,
        Object
    };

    public enum eWriteState
    {
        /// <summary>
        /// As 0, Unwritten is what an uninitialised eWriteState field holds.
        /// </summary>
        Unwritten = 0,
        Written,
        Deleted
    };

    /// <summary>
    /// handles a notification from the simulator engine about a list update.
    /// </summary>
    public delegate void mdlWatchListUpdate(ISimulableOutput simOutput, eWatchMode wmMode);
}
