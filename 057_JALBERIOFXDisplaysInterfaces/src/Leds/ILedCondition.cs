using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Leds
{
    /// <summary>
    /// A led condition holds a blinking mode for each IState of a IApplicationSource.
    /// </summary>
    public interface ILedCondition
    {
        /// <summary>
        /// Source supplies the states; BlinkingModes gives one mode per state.
        /// </summary>
        string Name { get; }

        IApplicationSource Source { get; set; }

        GenericSet<ILedConditionMode> BlinkingModes { get; set; }
    }
}
