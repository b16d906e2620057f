namespace JALBERIO.FX.Displays.Interfaces.Languages
{
    /// <summary>
    /// Represents system text to be shown in a particular situation.
    /// </summary>
    public interface IApplicationSystemText : IUserText
    {
        /// <summary>
        /// Gets the capability.
        /// </summary>
        /// <value>The capability.</value>
        ICapability Capability { get; }

        /// <summary>
        /// Gets the id of this system text.
        /// </summary>
        int Id { get; }
    }
}
