/*
 * Keeps the languages of one display application in a dictionary keyed by language id, with one of
 * them marked as master, and keeps their user and system texts in step. New texts are looked up in
 * the master by content; a text not found gets a free id from the application and is copied into
 * every language under that id. Each text counts its uses, and RemoveTextByIndex drops it once the
 * count falls to zero. Every language's InnerTextChanged event is wired to
 * master_InnerTextChanged, so a change to a master text pushes its MasterLength into the same text
 * in the other languages; SetMasterLanguage redoes this for all texts at once. Clone copies the
 * languages but not the application, so SetApplication or SetupApplication must attach one before
 * any method that reads _application.
 */
namespace JALBERIO.FX.Displays.Languages
{
    using System;
    using System.Collections.Generic;
    using System.Collections;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Languages;

    [Serializable()]
    internal class ApplicationLanguageSet : IApplicationLanguages, IEnumerable<IApplicationLanguage>, ICloneable, IApplicationDependentItem
    {
        #region constants

        /// <summary>
        /// Element and attribute names for the languages section; none of them is read inside this
        /// class.
        /// </summary>
        public const string APD_LANGUAGES = "Languages";

        public const string APD_LANGUAGE = "Language";
        public const string APD_LANGUAGE_ID = "Id";
        public const string APD_LANGUAGE_DESCR = "Description";

        public const string APD_LANGUAGE_USERTEXTS = "UserTexts";
        public const string APD_LANGUAGE_USERTEXT = "UserText";
        public const string APD_LANGUAGE_USERTEXT_ID = "Id";

        public const string APD_LANGUAGE_SYSTEMTEXTS = "SystemTexts";
        public const string APD_LANGUAGE_SYSTEMTEXT = "SysText";
        public const string APD_LANGUAGE_TEXT_CAPABILITY = "CapId";
        public const string APD_LANGUAGE_TEXT_FWId = "FwId";

        public const string APD_LANGUAGE_APPTEXTS = "ApplicationTexts";
        public const string APD_LANGUAGE_APPTEXT = "AppText";
        public const string APD_LANGUAGE_TEXT = "Text";
        public const string APD_LANGUAGE_TEXT_SwId = "SwId";

        #endregion
        
        #region attributes

        /// <summary>
        /// Owner whose Display supplies the language catalog and MaxStringLength; it is null in a
        /// clone until an application is attached again.
        /// </summary>
        private IDisplayApplication  _application;
        /// <summary>
        /// Keyed by language id; values are treated as ApplicationLanguage throughout, so other
        /// implementations would fail the casts.
        /// </summary>
        private Dictionary<string, IApplicationLanguage> _languages;
        /// <summary>
        /// Key of the master entry in _languages; the one-argument constructor leaves it null until
        /// SetMasterLanguage sets it.
        /// </summary>
        private string _masterLanguage;

        #endregion

        #region private methods

        /// <summary>
        /// Copies each language through its ICloneable.Clone and subscribes this set to the copy's
        /// event, so the clone keeps syncing text lengths on its own, separate from the original.
        /// </summary>
        private ApplicationLanguageSet(ApplicationLanguageSet originalLanguages)
        {
            _masterLanguage = originalLanguages._masterLanguage;
            _application = null;
            _languages = new Dictionary<string, IApplicationLanguage>(originalLanguages.Count);
                        
            foreach (KeyValuePair<string, IApplicationLanguage> keyValPair in originalLanguages._languages)
            {
                IApplicationLanguage clonedLang = (IApplicationLanguage)((ICloneable)keyValPair.Value).Clone();
                (clonedLang as ApplicationLanguage).InnerTextChanged += new EventHandler(master_InnerTextChanged);
                _languages.Add(keyValPair.Key, clonedLang);
            }
        }

        /// <summary>
        /// Starts the set with a single master language and flags the matching catalog language as
        /// in use; ids the catalog does not know are kept but not flagged.
        /// </summary>
        internal ApplicationLanguageSet(IDisplayApplication appl, string masterLang, string masterLangDescr)
        {
            _application = appl;
            _masterLanguage = masterLang;
            _languages = new Dictionary<string, IApplicationLanguage>();
            ApplicationLanguage master = new ApplicationLanguage(appl, masterLang, masterLangDescr);
            ILanguage lang = _application.Display.LanguagesInfo.GetLanguage(masterLang);
            if (lang != null)
                (lang as Language).InUse = true;

            master.InnerTextChanged += new EventHandler(master_InnerTextChanged);
            _languages.Add(masterLang, master);
        }

        /// <summary>
        /// Starts empty with no master; LoadLanguage or AddLanguage fill it.
        /// </summary>
        internal ApplicationLanguageSet(IDisplayApplication appl)
        {
            _application = appl;
            _masterLanguage = null;
            _languages = new Dictionary<string, IApplicationLanguage>();
        }
        #endregion

        #region event handler

        /// <summary>
        /// Only master changes are forwarded: for each other language the text with the same id
        /// gets MaxLength set to the master's MasterLength. For example, if master text 7 reports
        /// MasterLength 20, text 7 in every other language gets MaxLength 20.
        /// </summary>
        private void master_InnerTextChanged(object sender, EventArgs e)
        {
            IApplicationLanguage lang = (IApplicationLanguage)sender;
            if (lang.IsMaster)
            {
                // The event must carry TextChangedEventArgs, because args is dereferenced without
                // a check.
                TextChangedEventArgs args = e as TextChangedEventArgs;

                UserText txt = args.Text as UserText;
                int id = args.TextId;
                UserText t;
                foreach (ApplicationLanguage l in _languages.Values)
                {
                    if (l.LanguageID != _masterLanguage)
                    {
                        // System texts are looked up through GetSystemText and user texts through
                        // GetUserText, even when both use the same id.
                        if (txt is IApplicationSystemText && (txt as ApplicationSystemText).IsSystemText == true)
                            t = l.GetSystemText(id) as UserText;
                        else
                            t = l.GetUserText(id);
                        t.MaxLength = txt.MasterLength;
                    }
                }
            }
        }

        #endregion

        #region IApplicationLanguages Members

        public int Count
        {
            get { return _languages.Count; }

        }

        /// <summary>
        /// Dictionary lookup, so an unknown id throws KeyNotFoundException instead of returning
        /// null.
        /// </summary>
        public IApplicationLanguage this[string language]
        {
            get
            {
                return _languages[language];
            }
        }

        public IApplicationLanguage GetMasterLanguage()
        {
            return _languages[_masterLanguage];
        }

        /// <summary>
        /// The existence check uses the indexer, so an unknown id throws before anything changes.
        /// Once the master is switched, the new master's texts are reset, and then their
        /// MasterLength is copied into every other language.
        /// </summary>
        public void SetMasterLanguage(string language)
        {
            if (_languages[language] != null)
            {
                _masterLanguage = language;

                ApplicationLanguage realmaster = _languages[_masterLanguage] as ApplicationLanguage;
                // The reset runs before the loops below read MasterLength from these same texts.
                foreach (UserText txt in realmaster.ApplicationUserTexts)
                    txt.ResetOriginalMaxLength();
                foreach (UserText txt in realmaster.ApplicationSystemTexts)
                    txt.ResetOriginalMaxLength();  

                UserText t;
                UserText tamaster;
                IApplicationSystemText t2;
                foreach (ApplicationLanguage l in _languages.Values)
                {
                    if (l.LanguageID != language)
                    {
                        // User texts are matched by id alone.
                        foreach (int key in realmaster.UserTextsKeys)
                        {
                            t = l.GetUserText(key);
                            tamaster = realmaster.GetUserText(key);
                            t.MaxLength = tamaster.MasterLength;
                        }
                        // System texts are matched by both id and Capability, and Capability is
                        // compared by reference through the object casts, so equal but distinct
                        // capability instances do not match. The search is linear for every master
                        // text.
                        foreach (ApplicationSystemText origine in realmaster.ApplicationSystemTexts)
                        {
                            t2 = null;
                            foreach (ApplicationSystemText txt in l.ApplicationSystemTexts)
                            {
                                if (txt.Id == origine.Id && (object)txt.Capability == (object)origine.Capability)
                                {
                                    t2 = txt;
                                    break;
                                }
                            }
                            // A system text that the other language lacks is skipped.
                            if (t2 != null)
                                (t2 as ApplicationSystemText).MaxLength = origine.MasterLength;
                        }
                    }
                }            
            }
        }

        /// <summary>
        /// The master used to seed the new language's texts comes from the application's current
        /// language set; it is null when the application has no languages yet.
        /// </summary>
        public string AddLanguage(string language, string description)
        {
            IApplicationLanguage master = null;
            if (_application.Languages != null) // if languages have already been loaded for this application
                master = _application.Languages.GetMasterLanguage();
            return AddLanguage(language, description, master);
        }

        public void RemoveLanguage(string language)
        {
            // Removing the master is silently ignored. This comparison ignores case, but the
            // Remove below uses the dictionary's exact-case key.
            if (_masterLanguage.ToUpper().Equals(language.ToUpper()))
            {
                return;
            }
            ILanguage lang = _application.Display.LanguagesInfo.GetLanguage(language);
            // Releases the catalog's in-use flag before the entry is dropped.
            if (lang != null)
                (lang as Language).InUse = false;
            _languages.Remove(language);
        }


        /// <summary>
        /// Reports a missing id on the console as well as returning false.
        /// </summary>
        public bool ContainsLanguage(string langID)
        {
            bool value = false;
            value = _languages.ContainsKey(langID);
            if (!value)
                Console.WriteLine("ApplicationLanguageSet: Language " + langID + " not found in the languages list");
            return value;
        }       
        #endregion

        
        #region private methods
        /// <summary>
        /// Adds a separate UserText, limited to the display's MaxStringLength, to every language
        /// under the same id, so all languages share one id space.
        /// </summary>
        private void AddUserText(int id, string text)
        {
            UserText tmp;
            int maxLength;
            foreach (KeyValuePair<string, IApplicationLanguage> pair in _languages)
            {
                tmp = null;
                maxLength = _application.Display.MaxStringLength;
                if (pair.Key == _masterLanguage)
                    tmp = new UserText(text, maxLength);
                else
                    tmp = new UserText(text, maxLength);
                (pair.Value as ApplicationLanguage).AddUserText(id, tmp);
            }
        }

        /// <summary>
        /// The default application text is wrapped per language and stored through AddUserText, so
        /// it sits among the user texts and can be found later by GetUserTextIndex.
        /// </summary>
        private void AddApplicationText(int id, DefaultApplicationText text)
        {
            IApplicationSystemText appText;
            foreach (KeyValuePair<string, IApplicationLanguage> pair in _languages)
            {
                appText = new ApplicationSystemText(text, false);
                (pair.Value as ApplicationLanguage).AddUserText(id, appText);
            }
        }

        private void RemoveUserText(int key)
        {
            // Removes the id from every language.
            foreach (ApplicationLanguage l in this)
                l.RemoveUserText(key);
        }


        /// <summary>
        /// Unlike SetApplication, this also passes the application down to every language.
        /// </summary>
        internal void SetupApplication(DisplayApplication app)
        {
            _application = app;
            foreach (KeyValuePair<string, IApplicationLanguage> pair in _languages)
            {
                (pair.Value as ApplicationLanguage).SetupApplication(app);
            }
        }

        #endregion


        #region internal methods
        internal string AddLanguage(string language, string description, IApplicationLanguage master)
        {
            return AddLanguage(language, description, master, true);
        }

        /// <summary>
        /// Returns the id actually stored, which can differ from the one requested when
        /// CreateLanguage renames it. With load false the language starts without texts loaded from
        /// the master.
        /// </summary>
        internal string AddLanguage(string language, string description, IApplicationLanguage master, bool load)
        {            
            IApplicationLanguage lang = CreateLanguage(ref language, description);
            (lang as ApplicationLanguage).InnerTextChanged += new EventHandler(master_InnerTextChanged);

            if (lang != null)
            {
                // Reads back the id that CreateLanguage may have changed through ref.
                language = lang.LanguageID;

                if (load)
                {
                    (lang as ApplicationLanguage).LoadUserText(language, master);
                    (lang as ApplicationLanguage).LoadSystemText(language, master);
                }
                // Add throws if the id is already present, which can happen when the catalog knows
                // the language, because CreateLanguage renames only unknown ids.
                _languages.Add(language, lang);
            }
            return language;
        }

        /// <summary>
        /// Adds a language without subscribing to its events or loading texts; an id already
        /// present is ignored.
        /// </summary>
        internal void LoadLanguage(string language, string description)
        {
            if (_languages != null && !_languages.ContainsKey(language))
            {
                ApplicationLanguage lang = new ApplicationLanguage(_application, language, description);
                _languages.Add(language, lang);
            }
        }

        /// <summary>
        /// A catalog language keeps its id and is flagged in use. An unknown id is kept unless it
        /// is "-1" or already taken; in that case ids "lang_N" are generated from the application's
        /// counter until a free one is found. For example, with the counter at 3 and "lang_3"
        /// taken, "lang_4" is chosen and the counter ends at 5.
        /// </summary>
        internal IApplicationLanguage CreateLanguage(ref string language, string description)
        {
            if (_languages == null)
                throw new DisplayException("ApplicationLanguageSet::CreateLanguage : languages not loaded");

            ILanguage lang = _application.Display.LanguagesInfo.GetLanguage(language);
            if (lang == null)
            {
                // Dynamically changing the language id string
                if (_languages.ContainsKey(language) || language == "-1")
                {
                    do
                    {
                        language = "lang_" + (_application as DisplayApplication).NextLanguageIndex;
                        (_application as DisplayApplication).NextLanguageIndex++;
                    }
                    while (_languages.ContainsKey(language));
                }
            }
            else
            {
                (lang as Language).InUse = true;
            }
            return new ApplicationLanguage(_application, language, description);
        }

        /// <summary>
        /// Get application text for the specified language and application.
        /// </summary>
        /// <param name="langKey">Language's keyword.</param>
        /// <param name="capabilityId">Capability's ID.</param>
        /// <param name="textId">Text's ID in the selected application.</param>
        /// <returns>Instance of IApplicationSystemText if exists, null otherwise.</returns>
        internal IApplicationSystemText GetApplicationText(string langKey, int capabilityId, int textId)
        {
            // Throws KeyNotFoundException for an unknown langKey.
            ApplicationLanguage lang = _languages[langKey] as ApplicationLanguage;
            return lang.GetApplicationText(capabilityId, textId);
        }


        internal int AddTextAndGetIndex(string text, DisplayApplication application)
        {
            return AddTextAndGetIndex(text, application, true);
        }

        /// <summary>
        /// Equal strings share one id because the master is searched by content first. Example:
        /// "OK" is not found, so it gets the next free id, say 12, in all languages, and each
        /// copy's count becomes 1; a second "OK" finds 12 and only raises the counts. A null text
        /// returns 0 and adds nothing.
        /// </summary>
        internal int AddTextAndGetIndex(string text, DisplayApplication application, bool incOccurences)
        {
            if (text == null)
            {
                return 0;
            }

            ApplicationLanguage lang = (GetMasterLanguage() as ApplicationLanguage);
            int index = lang.GetUserTextIndex(text);
            if (index < 0)
            {
                // text not found, add it
                index = application.GetFreeUserTextID();
                AddUserText(index, text);
            }
            if (incOccurences == true)
            {
                this.IncOccurenciesByIndex(index);
            }
            return index;
        }

        /// <summary>
        /// Same lookup as AddTextAndGetIndex, but the new text is stored as an application text and
        /// occurrences are always counted.
        /// </summary>
        internal int AddApplicationTextAndGetIndex(DefaultApplicationText appText, DisplayApplication application)
        {
            ApplicationLanguage lang = (GetMasterLanguage() as ApplicationLanguage);
            int index = lang.GetUserTextIndex(appText.Text);
            if (index < 0)
            {
                // text not found, add it
                index = application.GetFreeUserTextID();
                AddApplicationText(index, appText);
            }
            this.IncOccurenciesByIndex(index);
            return index;
        }

        /// <summary>
        /// When the master's text at index already equals newText, the reference is unchanged and
        /// nothing is decremented. Otherwise each language's copy loses one occurrence, and
        /// RemoveUserText drops the id from all languages once a count reaches zero or less.
        /// </summary>
        internal void RemoveTextByIndex(int index, string newText)
        {
            bool decOccurences = true;
            UserText tmpText = ((GetMasterLanguage() as ApplicationLanguage).GetUserText(index));
            if (tmpText!=null && tmpText.Text == newText)
            {
                decOccurences = false;
            }
            if (decOccurences)
            {
                foreach (ApplicationLanguage l in this)
                {
                    tmpText = l.GetUserText(index);
                    if (tmpText != null)
                    {
                        tmpText.Occurencies--;
                        if (tmpText.Occurencies <= 0)
                            this.RemoveUserText(index);
                    }
                }
            }
        }


        internal void IncOccurenciesByIndex(int index)
        {
            this.IncOccurenciesByIndex(index, false);
        }

        /// <summary>
        /// With isMasterExcluded set, only the non-master languages' counts are raised.
        /// </summary>
        internal void IncOccurenciesByIndex(int index, bool isMasterExcluded)
        {
            foreach (ApplicationLanguage l in this)
            {
                if (isMasterExcluded == false || l.IsMaster == false)
                {
                    UserText tmpText = l.GetUserText(index);
                    if (tmpText != null)
                        tmpText.Occurencies++;
                }
            }
        }

        /// <summary>
        /// Empties the texts of every language but keeps the languages themselves and the master
        /// id.
        /// </summary>
        internal void Clear()
        {
            foreach (KeyValuePair<string, IApplicationLanguage> t in _languages)
            {
                t.Value.UserTexts.Clear();
                t.Value.SystemTexts.Clear();
            }
        }

        #endregion

        #region IEnumerable<IApplicationLanguage> Members

        /// <summary>
        /// Enumerates the language objects in dictionary order, which is not guaranteed to put the
        /// master first.
        /// </summary>
        public IEnumerator<IApplicationLanguage> GetEnumerator()
        {
            return _languages.Values.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return _languages.GetEnumerator();
        }


        /// <summary>
        /// Sets only this set's field; the languages keep whatever application they already hold.
        /// </summary>
        public void SetApplication(IDisplayApplication app)
        {
            _application = app;
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// Copy without an application; see the private copy constructor.
        /// </summary>
        public object Clone()
        {
            return new ApplicationLanguageSet(this);
        }

        #endregion
    }
}
