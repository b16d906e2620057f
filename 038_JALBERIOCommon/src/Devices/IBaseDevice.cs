namespace JALBERIO.Common.Devices
{
    /// <summary>
    /// Common interface for devices and device templates having a name.
    /// </summary>
    public interface IBaseDevice
    {
        /// <summary>
        /// Display name shared by devices and device templates.
        /// </summary>
        string Name { get; }
    }
}
