namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents a Display that can be used for compiling displays applications.
    /// </summary>
    public interface ICompilableDisplay
    {
        /// <summary>
        /// Gets a string representing DB version.
        /// </summary>
        string DBVersion { get; }
    }
}
