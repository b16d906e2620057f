using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Interfaces.Leds
{
    /// <summary>
    /// Represents a possible blinking mode for a particular status of the datapoint.
    /// </summary>
    public interface ILedConditionMode
    {
        /// <summary>
        /// Pairs one state of the source with the blinking mode used while it is active.
        /// </summary>
        IState State { get; set; }

        IBlinkingMode BlinkingMode { get; set; }
    }
}
