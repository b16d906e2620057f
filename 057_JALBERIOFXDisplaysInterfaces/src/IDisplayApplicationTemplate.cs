namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents a file template that can be used for starting a display application.
    /// </summary>
    public interface IDisplayApplicationTemplate
    {
        /// <summary>
        /// Gets the options' name
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets the description text.
        /// </summary>
        /// <value>The description.</value>
        string Description { get; }

        /// <summary>
        /// Gets the source file.
        /// </summary>
        /// <value>The source file.</value>
        string SourceFile { get; }

        /// <summary>
        /// Returns a value that indicates if this template supports a particular device.
        /// </summary>
        /// <param name="deviceName">Name of the device.</param>
        bool SupportsDevice(string deviceName);
    }
}
