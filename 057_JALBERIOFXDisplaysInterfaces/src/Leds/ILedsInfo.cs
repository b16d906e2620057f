using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Leds
{
    /// <summary>
    /// Represents the set of available informations about physical leds on a particular display.
    /// </summary>
    public interface ILedsInfo
    {
        /// <summary>
        /// Cap on conditions per led; blinking modes must come from SupportedBlinkingModes.
        /// </summary>
        int MaxConditions { get; }

        /// <summary>
        /// Gets the supported leds.
        /// </summary>
        GenericSet<ILed> SupportedLeds { get; }

        /// <summary>
        /// Gets the supported blinking modes.
        /// </summary>
        GenericSet<IBlinkingMode> SupportedBlinkingModes { get; }
    }
}
