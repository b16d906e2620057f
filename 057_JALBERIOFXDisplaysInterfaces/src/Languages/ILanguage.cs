namespace JALBERIO.FX.Displays.Interfaces.Languages
{
    /// <summary>
    /// Represents a language which the application supports.
    /// </summary>
    public interface ILanguage
    {
        /// <summary>
        /// The id of the language.
        /// </summary>
        string Id { get; }

        /// <summary>
        /// A string describing the language.
        /// </summary>
        string Description { get; }


        /// <summary>
        /// Indicates whether the language is the default master language.
        /// </summary>
        bool IsDefaultMaster { get; }

        /// <summary>
        /// Indicates whether the language is currently used bythe application.
        /// </summary>
        bool InUse { get; }

    }
}
