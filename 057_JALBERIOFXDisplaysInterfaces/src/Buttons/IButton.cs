namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
    /// <summary>
    /// Represents a physical button.
    /// Example: IApplicationButton bAppl can have, among the others, 3 (actual physical) button1 2 and 3 assigned.
    /// </summary>
    public interface IButton
    {
        /// <summary>
        /// Id identifies the physical button on the device.
        /// </summary>
        int Id { get; }

        string Name { get; }

        /// <summary>
        /// Group collects buttons of the display together.
        /// </summary>
        int Group { get; }

        /// <summary>
        /// Gets the icon id associated to this button. 
        /// The correspondence between number and icons can be obtained from resource manager.
        /// </summary>
        /// <value>The icon id.</value>
        int IconId { get; }

        /// <summary>
        /// These flags limit what an application button using this button may turn on.
        /// </summary>
        bool AllowsPasswordProtection { get; }

        bool AllowsAutorepeat { get; }
    }
}
