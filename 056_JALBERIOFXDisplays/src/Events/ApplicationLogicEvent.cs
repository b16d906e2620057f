/*
 * Models one alarm event of a display application and supplies offsets to the display compiler. An
 * event is built either from a control-application event, which gives its export index and a
 * status text for each enabled state, or from explicit values; both paths end in the Text setter,
 * which registers the text with the application's language set and records the index it returns.
 * Text, and the string offset the compiler asks for, are then read back through that index from
 * the master language, while the other offsets live in a per-table dictionary filled by SetOffset.
 * Clone copies the settings and text index but gives the copy its own cloned status texts.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Events;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.FX.Displays.Languages;

namespace JALBERIO.FX.Displays.Events
{
    /// <summary>
    /// A logic event of the control application as the display shows it: its text (kept in the
    /// application languages like the other user texts), the texts of its states, the password
    /// level, the priority and the visualization modality.
    /// </summary>
    [Serializable]
    public class ApplicationLogicEvent : IApplicationLogicEvent, ICompile, IDisplayCompilableItem
    {
        #region Attributes

        /// <summary>
        /// Cached copy of the text; the getter overwrites it from the master language whenever
        /// _textUTId is above 0.
        /// </summary>
        private string _text;
        /// <summary>
        /// Index of the text in the application languages; 0 means none is registered, and both
        /// Text and GetOffset consult the languages only when it is above 0.
        /// </summary>
        private int _textUTId;
        private bool _allowsAcknowledgePassword;
        private int _exportIndex;
        private bool _isVisible;
        private EventsDisplayMode _modality;
        private ILevel _passwordLevel;
        private ILevel _priority;
        private ObservableSet<IUserText> _statuses;
        private ILogicEvent _relatedEvent;
        private DisplayApplication _application;
        private int _index;
        /// <summary>
        /// Offsets written by SetOffset, keyed by table; a table that was never set reads back as
        /// "FFFF".
        /// </summary>
        private Dictionary<eDBTableType, string> _offsets = new Dictionary<eDBTableType, string>();

        #endregion

        #region ctor

        /// <summary>
        /// New event for a control event: every enabled state of the event gets its status text.
        /// </summary>
        internal ApplicationLogicEvent(string name, ILogicEvent ctrlEvent, ILevel passwordLevel, ILevel priority, DisplayApplication app)
            : this(name, false, ctrlEvent.ExportIndex, true, EventsDisplayMode.None, passwordLevel, priority, new ObservableSet<IUserText>(), app)
        {
            // The control event is kept only as a reference; its export index was already copied
            // by the chained constructor, which also created the empty status set filled below.
            _relatedEvent = ctrlEvent;
            // A control event with no States list yields an event with an empty status set, and
            // states whose IsEnabled is false are skipped.
            if (ctrlEvent.States != null)
            {
                foreach (ILogicEventState state in ctrlEvent.States)
                {
                    if (state.IsEnabled)
                    {
                        _statuses.Add(new ApplicationEventStatus(state, app));
                    }
                }
            }
        }

        internal ApplicationLogicEvent(string text, bool allowsAcknowledgePassword, int exportIndex, bool isVisible, EventsDisplayMode modality,
                                       ILevel passwordLevel, ILevel priority, ObservableSet<IUserText> statuses, DisplayApplication app)
        {
            // The application has to be stored before Text is assigned at the end, because the
            // setter reaches the language set through it.
            _application = app;
            _allowsAcknowledgePassword = allowsAcknowledgePassword;
            _exportIndex = exportIndex;
            _isVisible = isVisible;
            _modality = modality;
            _passwordLevel = passwordLevel;
            _priority = priority;
            _statuses = statuses;
            // Going through the setter registers the text in the languages; with a null text the
            // comparison with the still-null field finds them equal, so nothing is registered and
            // the index stays 0.
            Text = text;
        }

        private ApplicationLogicEvent(ApplicationLogicEvent original)
        {
            // The copy shares the text index, so both events read the same language record;
            // levels, related event and application are shared references as well.
            _text = original._text;
            _textUTId = original._textUTId;
            _allowsAcknowledgePassword = original._allowsAcknowledgePassword;
            _exportIndex = original._exportIndex;
            _isVisible = original._isVisible;
            _modality = original._modality;
            _passwordLevel = original._passwordLevel;
            _priority = original._priority;
            _relatedEvent = original._relatedEvent;
            _application = original._application;
            // Status texts are cloned one by one, so edits to the copy's statuses leave the
            // original's untouched; the offset table and Index are not copied and start empty and
            // at 0.
            _statuses = new ObservableSet<IUserText>();
            foreach (IUserText status in original._statuses)
            {
                _statuses.Add((IUserText)status.Clone());
            }
        }

        #endregion

        #region IApplicationLogicEvent Members

        /// <summary>
        /// As for the event statuses, a text index above 0 reads the text from the master language.
        /// </summary>
        public string Text
        {
            get
            {
                // Reading refreshes the cached field, so once a text is registered the master
                // language decides what this property returns.
                if (_textUTId > 0)
                {
                    _text = _application.Languages.GetMasterLanguage()[_textUTId].Text;
                }
                return _text;
            }
            set
            {
                // Assigning the same string does nothing; a different one calls RemoveTextByIndex
                // with the old index and then stores the index AddTextAndGetIndex returns for the
                // new text.
                if (value != _text)
                {
                    _text = value;
                    ApplicationLanguageSet languages = _application.Languages as ApplicationLanguageSet;
                    languages.RemoveTextByIndex(_textUTId, value);
                    _textUTId = languages.AddTextAndGetIndex(value, _application);
                }
            }
        }

        public PointTypeEnum PointType
        {
            // Every application event reports itself as an alarm point.
            get { return PointTypeEnum.Alarm; }
        }

        public bool AllowsAcknowledgePassword
        {
            get { return _allowsAcknowledgePassword; }
            set { _allowsAcknowledgePassword = value; }
        }

        public ILevel PasswordLevel
        {
            get { return _passwordLevel; }
            set { _passwordLevel = value; }
        }

        public int ExportIndex
        {
            get { return _exportIndex; }
        }

        public bool IsVisible
        {
            get { return _isVisible; }
            set { _isVisible = value; }
        }

        public ILevel Priority
        {
            get { return _priority; }
            set { _priority = value; }
        }

        public EventsDisplayMode VisualizationModality
        {
            get { return _modality; }
            set { _modality = value; }
        }

        public ObservableSet<IUserText> Statuses
        {
            get { return _statuses; }
        }

        public ILogicEvent RelatedEvent
        {
            get { return _relatedEvent; }
            set { _relatedEvent = value; }
        }

        /// <summary>
        /// Setting this directly skips the language registration done by Text, and the getter will
        /// then read whatever master-language record this index names.
        /// </summary>
        internal int TextUTId
        {
            get { return _textUTId; }
            set { _textUTId = value; }
        }

        #endregion

        #region ICompile Members

        /// <summary>
        /// The event text is a record of the master language, so its string offset comes from
        /// there; the type offset of the alarm is the one the application table gives to
        /// APP_DataPoints; every other table keeps what the compiler stored ("FFFF" before).
        /// </summary>
        public string GetOffset(eDBTableType type)
        {
            if (type == eDBTableType.ApplicationStrings && _textUTId > 0)
            {
                return ((ICompile)_application.Languages.GetMasterLanguage()[_textUTId]).GetOffset(eDBTableType.Strings);
            }
            // Example: after SetOffset(APP_DataPoints, "0A10"), a request for
            // AppTableTypeOffestAlarms returns "0A10"; a table never set returns "FFFF", and
            // ApplicationStrings with text index 0 falls through to the dictionary like any other
            // table.
            if (type == eDBTableType.AppTableTypeOffestAlarms)
            {
                type = eDBTableType.APP_DataPoints;
            }
            string offset;
            return _offsets.TryGetValue(type, out offset) ? offset : "FFFF";
        }

        public void SetOffset(eDBTableType type, string offset)
        {
            _offsets[type] = offset;
        }

        #endregion

        #region IDisplayCompilableItem Members

        public int Index
        {
            get { return _index; }
            set { _index = value; }
        }

        #endregion

        #region ICloneable Members

        public object Clone()
        {
            // See the private constructor for what the copy shares and what it clones.
            return new ApplicationLogicEvent(this);
        }

        #endregion

        public override string ToString()
        {
            // Goes through the Text getter, so lists show the current master-language text.
            return Text;
        }
    }
}
