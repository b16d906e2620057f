/*
 * A builder that creates LED conditions from a source and pairs a state with a blinking mode.
 */
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Displays.Leds
{
    public interface IApplicationLedBuilder : IBuilder
    {
        ILedCondition CreateLedCondition(IApplicationSource source);

        ILedConditionMode CreateLedConditionMode(IState status, IBlinkingMode mode);
    }
}
