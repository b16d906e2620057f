using System;
using System.Collections;
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Utilities.Threading;

namespace JALBERIO.FX.Displays.Languages
{
    using JALBERIO.Utilities.Collections.Generics;

    /// <summary>
    /// Access from language collection to applicative texts, to system texts
    /// and to current offset.
    /// </summary>
    [Serializable]
    internal class ApplicationLanguage : IApplicationLanguage, ICompile
    {
        /// <summary>
        /// Event raised when a user text change.
        /// </summary>
        [field: NonSerialized]
        public event EventHandler InnerTextChanged;

        /// <summary>
        /// Id of the language.
        /// <example>fra, eng, etc...</example>
        /// </summary>
        private string _id;

        /// <summary>
        /// Offset for translation.
        /// </summary>
        private string _offset;

        /// <summary>
        /// Description of the language.
        /// <example>Français, English, etc...</example>
        /// </summary>
        private string _description;

        /// <summary>
        /// Application having this language.
        /// </summary>
        private IDisplayApplication _application;

        /// <summary>
        /// Applicative and system texts.
        /// </summary>
        private Dictionary<int, IUserText> _userTexts;

        /// <summary>
        /// Application labels.
        /// </summary>
        private List<IApplicationSystemText> _systemTexts;

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="original">Original ApplicationLanguage.</param>
        public ApplicationLanguage(ApplicationLanguage original)
        {
            // Every field is copied except the application. The clone stays detached until
            // SetApplication or SetupApplication is called, and IsMaster and the load methods
            // dereference the application.
            _id = original._id;
            _offset = original._offset;
            _description = original._description;
            _application = null;

            _userTexts = new Dictionary<int, IUserText>(original._userTexts.Count);
            foreach (KeyValuePair<int, IUserText> kvp in original._userTexts)
            {
                // Clones are stored directly rather than through AddUserText, so this copy does
                // not subscribe to their TextChanged events and raises no InnerTextChanged for
                // them.
                _userTexts.Add(kvp.Key, (IUserText) ((ICloneable) kvp.Value).Clone()); // Double cast needed because .Net 3.5 dot not inherit from IUserText
            }

            _systemTexts = new List<IApplicationSystemText>(original._systemTexts.Count);
            foreach (IApplicationSystemText sText in original._systemTexts)
            {
                // System texts are handled the same way: they are cloned and not hooked to
                // TextChanged.
                _systemTexts.Add((IApplicationSystemText) ((ICloneable) sText).Clone());
            }
        }

        /// <summary>
        /// Constructor using id, description and application.
        /// </summary>
        /// <param name="appl">The application.</param>
        /// <param name="id">Id of the language to create.</param>
        /// <param name="descr">Description of the language to create.</param>
        internal ApplicationLanguage(IDisplayApplication appl, string id, string descr)
        {
            this._id = id;
            this._description = descr;
            this._application = appl;
            this._userTexts = new Dictionary<int, IUserText>();
            this._systemTexts = new List<IApplicationSystemText>();
        }

        /// <summary>
        /// Get a system text by its index.
        /// </summary>
        /// <param name="index">Id of the system text.</param>
        /// <returns>System text of the language.</returns>
        public IApplicationSystemText GetSystemText(int index)
        {
            IApplicationSystemText result = null;

            // An out-of-range index, negative included, yields null rather than throwing.
            if (index >= 0 && index < _systemTexts.Count)
            {
                result = _systemTexts[index];
            }

            return result;
        }

        /// <summary>
        /// Get a system text by its capability and id.
        /// </summary>
        /// <param name="capabilityId">Capability id of the system text.</param>
        /// <param name="swId">Software id of the system text.</param>
        /// <returns>Co text of the language.</returns>
        public IApplicationSystemText GetSystemText(int capabilityId, int swId)
        {
            // Only the system texts list is searched. System texts stored among the user texts are
            // found by GetApplicationText instead. The first match is returned, or null if there
            // is none.
            IApplicationSystemText result = _systemTexts.Find(t => t.Capability.Id == capabilityId && t.Id == swId);
            return result;
        }

        /// <summary>
        /// Determine whether the language is the master one.
        /// </summary>
        /// <value>True if the language is the master one, else false.</value>
        public bool IsMaster
        {
            // BUG: ToUpper() call is a BUG fix as a workaround of fault in compilation (3.0.56.5) of locale language
            // (ja, zh, etc.) when loading display solution. By changing ToUpper() to ToLower() (for example), the
            // compilation pass but the *.fxp file generated doesn't contain this translations.            
            get { return _application.MasterLanguage.ToUpper().Equals(_id.ToUpper()); }
        }

        #region IApplicationLanguage Membres

        /// <summary>
        /// Retourne la liste des textes applicatifs IReadOnlyList.
        /// </summary>
        /// <value>Liste d'interface sur les textes applicatif.</value>
        public IReadOnlyList<IApplicationSystemText> ApplicationSystemTexts
        {
            get { return new ReadOnlyList<IApplicationSystemText>(_systemTexts); }            
        }

        /// <summary>
        /// Retourne la liste des texte utilisateur à afficher à l'utilisateur IEnumerable.
        /// </summary>
        /// <value>Itérateur sur l'ensemble des texte utilisateur.</value>
        public IEnumerable<IUserText> ApplicationUserTexts
        {
            // This is a live view of the dictionary values. It reflects later adds and removes,
            // and enumerating it while texts are added or removed throws.
            get { return _userTexts.Values; }
        }

        /// <summary>
        /// La liste des texte applicatifs.
        /// </summary>
        /// <value>La liste des textes applicatifs.</value>
        [Obsolete("Use ApplicationSystemTexts")]
        public IList<IApplicationSystemText> SystemTexts
        {
            // The inner list itself is returned. Texts added through it are not hooked to
            // TextChanged, unlike those added with AddSystemText.
            get { return _systemTexts; }
        }

        /// <summary>
        /// La liste des texte utilisateur à afficher à l'utilisateur.
        /// </summary>
        /// <value>Matrice associant l'identifiant du texte avec son interface.</value>
        [Obsolete("Use ApplicationUserTexts")]
        public IDictionary<int, IUserText> UserTexts
        {
            get { return _userTexts; }
        }

        #endregion

        #region ILanguage Membres

        /// <summary>
        /// Id of the language.
        /// </summary>
        /// <value>Languaged id ("eng" for example).</value>
        public string LanguageID
        {
            get { return _id; }
        }

        /// <summary>
        /// Description of the language.
        /// </summary>
        /// <value>The description of the language ("English" for example).</value>
        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        /// <summary>
        /// Get or set a text in the language.
        /// </summary>
        /// <param name="id">The id of the text to get or set.</param>
        /// <returns>The text corresponding to the id given.</returns>
        public IUserText this[int id]
        {
            get
            {
                IUserText result = null;

                // Reading an unknown id throws DisplayException, whereas GetUserText returns null.
                if (!_userTexts.TryGetValue(id, out result))
                {
                    throw new DisplayException("The text with id=" + id + " is unknown.");
                }

                return result;
            }
            set
            {
                // Only an existing entry is replaced, and new ids must go through AddUserText. The
                // new value is not hooked to TextChanged here.
                if (_userTexts.ContainsKey(id))
                {
                    _userTexts[id] = value;
                }
                else
                {
                    throw new DisplayException("The text with id=" + id + " is unknown.");
                }
            }
        }

        /// <summary>
        /// Count the texts with id and system texts.
        /// </summary>
        /// <value>The count of texts with id in the language plus number of system texts.</value>
        public int CountAllTexts
        {
            // This is the sum of both collections, e.g. 12 user texts and 5 system texts give 17.
            get { return _userTexts.Count + _systemTexts.Count; }
        }

        /// <summary>
        /// Iterator fot texts with id.
        /// </summary>
        /// <returns>The iterator.</returns>
        public IEnumerator<KeyValuePair<int, IUserText>> GetEnumerator()
        {
            // The generic enumerator yields id/text pairs, while the non-generic one below yields
            // only the texts.
            return _userTexts.GetEnumerator();
        }

        /// <summary>
        /// Non generic iterator.
        /// </summary>
        /// <returns>The iterator.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return _userTexts.Values.GetEnumerator();
        }

        #endregion

        #region ILanguage specialized texts Membres
        /// <summary>
        /// The offset for auto-generated ids.
        /// </summary>
        /// <param name="type">Database type(?).</param>
        /// <returns>Offset for specified database type.</returns>
        public string GetOffset(eDBTableType type)
        {
            return _offset;
        }

        /// <summary>
        /// Sets an offset for autogenerated ids.
        /// </summary>
        /// <param name="type">Database type.</param>
        /// <param name="offset">Offset to be set.</param>
        public void SetOffset(eDBTableType type, string offset)
        {
            _offset = offset;
        }
        #endregion

        /// <summary>
        /// Retourne la liste des ID valides pour les les texts utilisateur.
        /// </summary>
        internal IEnumerable<int> UserTextsKeys
        {
            get { return _userTexts.Keys; }
        }

        /// <summary>
        /// Load userText for the language.
        /// </summary>
        /// <param name="languageId">Id of the language.</param>
        /// <param name="masterLanguage">The master language.</param>
        internal void LoadUserText(string languageId, IApplicationLanguage masterLanguage)
        {
            // Nothing is loaded without a master language.
            if(masterLanguage == null) return;

            foreach (KeyValuePair<int, IUserText> mtKvp in masterLanguage)
            {
                UserText uText = mtKvp.Value as UserText;
                IApplicationSystemText asText = uText as IApplicationSystemText;

                if (asText != null)
                {
                    // A system text takes its definition from the target language's defaults but
                    // keeps the master's current text.
                    DefaultApplicationText foundedtext = (_application.Display.LanguagesInfo as LanguagesInfo).GetDefaultApplicationText(languageId, asText.Capability.Id, asText.Id);
                    uText = new ApplicationSystemText(foundedtext, false);
                    uText.Text = mtKvp.Value.Text;
                }
                else
                {
                    // A plain text copies the master's text and master length into a new object,
                    // so the two languages do not share instances.
                    uText = new UserText(uText.Text, uText.MasterLength);
                }

                // The usage count follows the master in both branches.
                uText.Occurencies = mtKvp.Value.Occurencies;

                // Going through AddUserText hooks the new text to TextChanged and replaces any
                // existing entry with the same id.
                AddUserText(mtKvp.Key, uText);
            }
        }

        /// <summary>
        /// Load system text for the language.
        /// </summary>
        /// <param name="languageId">Id of the language.</param>
        /// <param name="masterLanguage">The master language.</param>
        internal void LoadSystemText(string languageId, IApplicationLanguage masterLanguage)
        {
            // If the display's languages info does not know this language, system texts are copied
            // from the master instead. With neither, none are added. Texts are appended to any
            // already present.
            Language language = (Language)_application.Display.LanguagesInfo.GetLanguage(languageId);

            if (language == null)
            {
                if (masterLanguage != null)
                {
                    foreach (IApplicationSystemText sText in masterLanguage.ApplicationSystemTexts)
                    {
                        ApplicationSystemText appSysText = new ApplicationSystemText(sText as ApplicationSystemText);
                        // Pour assurer la réimportation des texte système si langue erroné.
                        appSysText.MaxLength = appSysText.MasterLength;
                        AddSystemText(appSysText);
                    }
                }
            }
            else
            {
                foreach (DefaultApplicationText dText in language.AvailableSystemTexts)
                {
                    ApplicationSystemText appSysText = new ApplicationSystemText(dText, true);
                    // Pour assurer la réimportation des texte système si langue erroné.
                    appSysText.MaxLength = appSysText.MasterLength;
                    AddSystemText(appSysText);
                }
            }
        }

        /// <summary>
        /// Get the application text specifying its capability's and text ids.
        /// </summary>
        /// <param name="capabilityId">Capability id of the system text.</param>
        /// <param name="textId">Text id (capability text id).</param>
        /// <returns>The application text or null if not found.</returns>
        internal IApplicationSystemText GetApplicationText(int capabilityId, int textId)
        {
            IApplicationSystemText retText = null;

            // User texts are scanned, not the system texts list, and the first match wins. The
            // result is null when none matches.
            foreach (IUserText userText in _userTexts.Values)
            {
                if (userText is IApplicationSystemText)
                {
                    IApplicationSystemText applicationSystemText = userText as IApplicationSystemText;

                    if (applicationSystemText.Capability.Id == capabilityId && applicationSystemText.Id == textId)
                    {
                        retText = applicationSystemText;
                        break;
                    }
                }
            }

            return retText;
        }

        /// <summary>
        /// Get the user text specifying its id.
        /// </summary>
        /// <param name="textId">Text id.</param>
        /// <returns>The user text or null if not found.</returns>
        internal UserText GetUserText(int textId)
        {
            IUserText foundUserText;
            // Both an unknown id and a text that is not a UserText yield null.
            _userTexts.TryGetValue(textId, out foundUserText);

            return foundUserText as UserText;
        }
        
        /// <summary>
        /// Get an applicative text used in an user text.
        /// </summary>
        /// <param name="capabilityId">Capaility id.</param>
        /// <param name="swid">Software id.</param>
        /// <returns>The applicative text or null if none was found.</returns>
        internal UserText GetApplicationTextInUserText(int capabilityId, int swid)
        {
            IUserText foundUserText = null;

            // Every value must be a UserText. Any other IUserText makes this loop throw
            // InvalidCastException.
            foreach (UserText kvp in _userTexts.Values)
            {
                var appSystemText = kvp as IApplicationSystemText;
                if (appSystemText != null)
                {
                    if (appSystemText.Capability.Id == capabilityId && appSystemText.Id == swid)
                    {
                        foundUserText = appSystemText;
                        break;
                    }
                }
            }

            return foundUserText as UserText;
        }

        /// <summary>
        /// Set the updated User Text.
        /// </summary>
        /// <param name="textId">Text id.</param>
        /// <param name="text">User text.</param>
        internal void SetUserText(int textId, IUserText text)
        {
            // Unknown ids are ignored silently, unlike the indexer setter, which throws. The new
            // value is not hooked to TextChanged.
            if (_userTexts.ContainsKey(textId))
            {
                _userTexts[textId] = text;
            }
        }

        /// <summary>
        /// Remove the specified user text.
        /// </summary>
        /// <param name="textId">Text id.</param>
        internal void RemoveUserText(int textId)
        {
            // Unknown ids are ignored.
            if (_userTexts.ContainsKey(textId))
            {
                _userTexts.Remove(textId);
            }
        }

        /// <summary>
        /// Add/update the specified user text.
        /// </summary>
        /// <param name="id">Text id.</param>
        /// <param name="text">User text.</param>
        internal void AddUserText(int id, IUserText text)
        {
            ((UserText)text).TextChanged += ApplicationLanguage_TextChanged;
            // The cast above requires a UserText. An existing id is overwritten rather than
            // rejected.
            if (_userTexts.ContainsKey(id))
            {
                _userTexts[id] = text;
            }
            else
            {
                _userTexts.Add(id, text);
            }
        }

        /// <summary>
        /// Add the specified system text.
        /// </summary>
        /// <param name="text">System text.</param>
        internal void AddSystemText(IApplicationSystemText text)
        {
            ((UserText)text).TextChanged += ApplicationLanguage_TextChanged;
            // No duplicate check is made, so the same text added twice is listed twice and
            // subscribed twice.
            _systemTexts.Add(text);
        }

        /// <summary>
        /// Get the user text id for the specified text.
        /// </summary>
        /// <param name="text">Text value.</param>
        /// <returns>Text id.</returns>
        internal int GetUserTextIndex(string text)
        {
            // Returns the key of the first text whose value is ordinally equal, or -1. With
            // duplicate values, the key returned follows dictionary enumeration order.
            int result = -1;

            foreach (KeyValuePair<int, IUserText> kvp in _userTexts)
            {
                if (kvp.Value.Text == text)
                {
                    result = kvp.Key;
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Get the system texts index for the specified text.
        /// </summary>
        /// <param name="text">Text value.</param>
        /// <returns>Text index in system texts collection.</returns>
        internal int GetSystemTextIndex(string text)
        {
            int result = -1;
            int sText = _systemTexts.Count;

            // result doubles as the loop index. After a full pass with no match it equals the
            // count, e.g. 3 texts give 3, which becomes -1 below. An empty list also ends as -1.
            for (result = 0; result < sText; result++)
            {
                IUserText uText = _systemTexts[result];

                if (uText.Text == text)
                {
                    break;
                }
            }

            if (result >= sText)
            {
                result = -1;
            }

            return result;
        }
        
        /// <summary>
        /// Event handler for user text changed event.
        /// </summary>
        /// <param name="sender">Concerned text.</param>
        /// <param name="e">Event arguments.</param>
        private void ApplicationLanguage_TextChanged(object sender, EventArgs e)
        {
            // The lookups are skipped when nobody listens.
            if (InnerTextChanged != null)
            {
                UserText uText = sender as UserText;

                // Get the old key.                
                string oldText = uText.Text;
                int index;

                // System texts flagged IsSystemText report their position in the system texts
                // list, and all others report their dictionary key. Both are found by the text's
                // current value, so the first equal value wins and -1 means no match.
                if (uText is IApplicationSystemText && ((uText as ApplicationSystemText).IsSystemText == true))
                {
                    index = GetSystemTextIndex(oldText);
                }
                else
                {
                    index = GetUserTextIndex(oldText);
                }

                InnerTextChanged(this, new TextChangedEventArgs(index, uText));
            }
        }

        /// <summary>
        /// Application association.
        /// </summary>
        /// <param name="app">Application associated.</param>
        internal void SetupApplication(DisplayApplication app)
        {
            // This takes the concrete DisplayApplication, whereas SetApplication accepts any
            // IDisplayApplication. Both only replace the reference.
            _application = app;
        }

        /// <summary>
        /// Application association.
        /// </summary>
        /// <param name="app">Application to associate.</param>
        public void SetApplication(IDisplayApplication app)
        {
            _application = app;
        }

        /// <summary>
        /// Clones this language and its content.
        /// </summary>
        /// <returns>Clone of this ApplicationLanguage instance.</returns>
        public object Clone()
        {
            // The clone has no application until one is set; see the copy constructor.
            return new ApplicationLanguage(this);
        }
    }
}
