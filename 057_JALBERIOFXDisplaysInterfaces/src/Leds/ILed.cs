namespace JALBERIO.FX.Displays.Interfaces.Leds
{
    /// <summary>
    /// Represents one led on the display device
    /// </summary>
    public interface ILed
    {
        /// <summary>
        /// Id identifies the physical led; IconId is looked up in resources.
        /// </summary>
        int Id { get; }

        string Name { get; }

        /// <summary>
        /// Gets the id of the icon.
        /// </summary>
        /// <value>The icon id.</value>
        int IconId { get; }
    }
}
