namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Describes a DisplayApplication item that is related with some firmware logic (like button tasks).
    /// </summary>
    public interface IFirmwareItem
    {
        /// <summary>
        /// Gets the firmware code.
        /// </summary>
        /// <value>The firmware code.</value>
        int FirmwareCode { get; }
    }
}
