namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
    /// <summary>
    /// Describes a firmware task.
    /// </summary>
    public interface IFirmwareTask : IFirmwareItem
    {
        /// <summary>
        /// Gets the firmware type code.
        /// </summary>
        /// <value>The firmware type code.</value>
        TaskTypeEnum FirmwareTypeCode { get; }
    }
}
