using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Leds
{
    /// <summary>
    /// Represents an led specifically built within a display application.
    /// </summary>
    public interface IApplicationLed
    {
        /// <summary>
        /// Led is the physical led this application led drives.
        /// </summary>
        string Name { get; }

        ILed Led { get; }

        /// <summary>
        /// Each condition sets blinking per state of one source.
        /// </summary>
        GenericSet<ILedCondition> LedConditions { get; set; }
    }
}
