/*
 * Builds LED conditions and their modes for an IApplicationLed's LedConditions.
 */
using JALBERIO.Common;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Interfaces.Leds
{
    /// <summary>
    /// Represents an IApplicationLed instance builder.
    /// </summary>
    public interface IApplicationLedBuilder : IBuilder
    {
        ILedCondition CreateLedCondition(IApplicationSource source);

        /// <summary>
        /// Pairs one state of the source with a blinking mode.
        /// </summary>
        ILedConditionMode CreateLedConditionMode(IState status, IBlinkingMode mode);
    }
}
