namespace JALBERIO.FX.Displays.Interfaces.Leds
{
    /// <summary>
    /// Represents a particular led blinking mode.
    /// </summary>
    public interface IBlinkingMode
    {
        /// <summary>
        /// Id is the blinking mode value; Description is for display.
        /// </summary>
        BlinkingModeEnum Id { get; }

        /// <summary>
        /// Gets the String Description of the Blinking Mode.
        /// </summary>
        string Description { get; }
    }
}
