using D = JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Implements the LanguageEventArgs class.
    /// This contains the event argument information for the Language events.
    /// </summary>
    public class LanguageEventArgs : CommandEventArgs
    {
        #region Fields
        /// <summary>
        /// Stays null when the single-argument constructor is used.
        /// </summary>
        private D.IApplicationLanguage mLanguage;
        #endregion

        #region Constructors
        /// <summary>
        /// Constructor for the <see cref="LanguageEventArgs" /> class.
        /// </summary>
        /// <param name="commandType">The command used for this event argument.</param>
        public LanguageEventArgs(CommandType commandType)
            : base(commandType)
        { }

        /// <summary>
        /// Constructor for the <see cref="LanguageEventArgs" /> class.
        /// </summary>
        /// <param name="commandType">The command used for this event argument.</param>
        /// <param name="language">The language target of this event.</param>
        public LanguageEventArgs(CommandType commandType, D.IApplicationLanguage language)
            : this(commandType)
        {
            // The language is stored as given; null is accepted and leaves Language empty.
            mLanguage = language;
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Indicates the specific language target of this event.
        /// </summary>
        public D.IApplicationLanguage Language
        {
            // Callers must handle null, since the command-only constructor never assigns a
            // language.
            get { return mLanguage; }
            set { mLanguage = value; }
        }
        #endregion
    }
}
