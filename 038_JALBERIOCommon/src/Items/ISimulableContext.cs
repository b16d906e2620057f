using System;

using JALBERIO.Common.Objects;


namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Simulable Item interface
    /// </summary>
    public interface ISimulableContext : IComparable
    {

        /// <summary>
        /// The index of the target device in the shared variable storage of the simulator
        /// </summary>
        byte DeviceIndex { get; }

        /// <summary>
        /// The index of the target object in the shared variable storage of the simulator
        /// </summary>
        int BaseIndex { get; }

        /// <summary>
        /// Whether the simulated object is an input or an output.
        /// </summary>
        eDirection Direction { get; }
    }
}
