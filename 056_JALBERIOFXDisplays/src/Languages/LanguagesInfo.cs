/*
 * Holds the display localization settings: a list of supported capabilities, a set of languages, a
 * language count limit and the id of a default master language. Text lookups go through
 * GetMasterOrDefaultLanguage, which picks a language by id, falls back to the default master id,
 * and passes the call to the concrete Language it finds.
 */
namespace JALBERIO.FX.Displays.Languages
{
    using System;
    using System.Collections.Generic;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Languages;
    using JALBERIO.Utilities.Collections.Generics;

    /// <summary>This class represents the concrete implementation of the 'ILanguagesInfo'
    /// that describes the supported capabilities and available languages</summary>
    [Serializable]
    internal class LanguagesInfo : ILanguagesInfo
    {
    #region Constants

        /// <summary>
        /// Node and attribute names and slash-separated node paths for the localization XML; no
        /// member of this class reads them.
        /// </summary>
        public const string LOCALIZATION_FILE = "languages.xml";

        public const string LANGUAGEINFO_NODE       = "LanguagesInfo";
        public const string MAX_LANGUAGES           = "MaxLanguages";

        public const string CAPABILITY_NODE         = "Localization/Capabilities/Capability";
        public const string CAPABILITY_ID           = "Id";
        public const string CAPABILITY_DESCRIPTION  = "Description";

        public const string LANGUAGE_NODE           = "Localization/Languages/Language";
        public const string TEXT_NODE               = "Texts/Text";
        public const string TEXT_ID                 = "Id";
        public const string TEXT_VALUE              = "Value";

        public const string LANGUAGE_ID             = "Id";
        public const string LANGUAGE_DESCRIPTION    = "Description";
        public const string LANGUAGE_ISMASTER       = "IsMaster";

        public const string SYSTEM_TEXT             = "SystemTexts/SystemText"; 
        public const string SYSTEM_TEXT_FWID        = "FirmwareId";
        public const string SYSTEM_TEXT_ID          = "TextId";
        public const string SYSTEM_TEXT_TEXT        = "Text";
        public const string SYSTEM_TEXT_MAXLENGTH   = "MaxLength";

        public const string APPLICATION_TEXT           = "ApplicationTexts/ApplicationText"; 
        public const string APPLICATION_TEXT_ID        = "Id";
        public const string APPLICATION_TEXT_TEXTID    = "TextId";
        public const string APPLICATION_TEXT_MAXLENGTH = "MaxLength";

        /// <summary>
        /// Capability ids as plain ints. The set has gaps, with no constant for 5 or 7, so a loop
        /// from 0 to 9 would also visit ids with no named capability.
        /// </summary>
        public const int CAPABILTY_EVENTS             = 0;
        public const int CAPABILTY_ACCOUNTS           = 1;
        public const int CAPABILTY_EVENTS_TRENDS      = 2;
        public const int CAPABILTY_COMMON             = 3;
        public const int CAPABILTY_TRENDS             = 4;
        public const int CAPABILTY_SCHEDULERS         = 6;
        public const int CAPABILTY_SYSTEM             = 8;
        public const int CAPABILTY_PREFERENCE         = 9;

    #endregion

    #region Private fields

        private IList<ICapability> _capabilities;
        private ObservableSet<ILanguage> _languages;
        private string _defaultMasterLanguage;
        private int _maxLanguages;

    #endregion

    #region C'tors

        /// <summary>Public constructor</summary>
        public LanguagesInfo()
        {
            // Both collections start empty and MaxLanguages starts at 1. The default master
            // language id stays null until DefaultMasterLanguageId is set, so before that the
            // fallback lookup matches nothing.
            _capabilities = new List<ICapability>();
            _languages = new ObservableSet<ILanguage>();
            _maxLanguages = 1;
        }

    #endregion

    #region Public methods

        /// <summary> Gets or sets the max languages
        /// <para>ReadWrite property</para> </summary>
        /// <value> The max languages</value>
        public int MaxLanguages
        {
            get { return _maxLanguages; }
            set { _maxLanguages = value; }
        }

        /// <summary>Gets the supported capabilities</summary>
        /// <value>The 'IList' of 'ICapability' items</value>
        public IList<ICapability> SupportedCapabilities
        {
            // Returns the internal list itself, so callers add and remove capabilities directly on
            // this object.
            get { return _capabilities; }
        }

        /// <summary>Gets the available languages
        /// <para>The first element of the list must be always the master</para>
        /// </summary>
        /// <value>The 'IList' of 'ILanguage' elements</value>
        public ObservableSet<ILanguage> SupportedLanguages
        {
            // Returns the live set, not a copy, so changes made by callers are seen by GetLanguage
            // and the text lookups.
            get { return _languages; }
        }

        public ILanguage GetLanguage(string languageId)
        {
            // Returns the first language whose Id equals languageId; a language with a null Id
            // makes the Equals call throw.
            return _languages.Find(delegate(ILanguage l) { 
                return l.Id.Equals(languageId); 
            });
        }

        internal string GetApplicationTextString(string langageKey, int capabilityId, int textId)
        {
            // The resolved language must exist and be a Language; otherwise language is null and
            // the next line throws NullReferenceException.
            Language language = GetMasterOrDefaultLanguage(langageKey);

            return language.GetApplicationTextString(capabilityId, textId);
        }

        internal DefaultApplicationText GetDefaultApplicationText(string langageKey, int capabilityId, int textId)
        {
            Language language = GetMasterOrDefaultLanguage(langageKey);

            return language.GetDefaultApplicationText(capabilityId, textId);
        }

        internal Language GetMasterOrDefaultLanguage(string masterKey)
        {
            // Two passes: first the requested key, then the default master id. For example, with
            // languages "en" and "fr", default "en" and key "de", the first Find misses and the
            // second returns "en".
            ILanguage language = _languages.Find(delegate(ILanguage l) { return l.Id.Equals(masterKey); });
            if (language == null)
            {
                language = _languages.Find(delegate(ILanguage l) { return l.Id.Equals(_defaultMasterLanguage); });
            }

            // The as cast gives null when the match is an ILanguage but not this Language class,
            // and also when both lookups miss.
            return language as Language;
        }

        /// <summary>
        /// Id used as the fallback in GetMasterOrDefaultLanguage when the requested key is not
        /// among the languages.
        /// </summary>
        internal string DefaultMasterLanguageId
        {
            get { return _defaultMasterLanguage; }
            set { _defaultMasterLanguage = value; }
        }

    #endregion
    }
}
