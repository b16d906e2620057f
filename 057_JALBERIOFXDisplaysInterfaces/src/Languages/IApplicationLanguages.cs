namespace JALBERIO.FX.Displays.Interfaces.Languages
{
    /// <summary>
    /// /// Represents the set of languages available in a display application.
    /// </summary>
    public interface IApplicationLanguages : System.Collections.Generic.IEnumerable<IApplicationLanguage>
    {
        /// <summary>
        /// Languages are keyed by id string; AddLanguage returns the id used.
        /// </summary>
        int Count { get; }

        IApplicationLanguage this[string language] { get; }

        IApplicationLanguage GetMasterLanguage();

        /// <summary>
        /// The id must already be one of the application's languages.
        /// </summary>
        void SetMasterLanguage(string language);

        string AddLanguage(string language, string description);

        void RemoveLanguage(string language);

        bool ContainsLanguage(string langID);
    }
}
