/*
 * Holds the limits and options a display offers for events: how many events, the maximum lengths
 * of texts, event texts and state texts, whether visualization modes and password protection are
 * allowed, and the set of priorities. Every value is fixed by the internal constructor and exposed
 * read-only, except MaxEvents, which also has a setter. Priorities are looked up by their Id
 * through GetPriority.
 */
using System;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Events
{
    [Serializable]
    public class EventsInfo : IEventsInfo
    {
        #region Xml descriptor Fields
        /// <summary>
        /// Names of the XML node and attributes that describe these settings; the priority entry is
        /// written as a child path under a Priorities node.
        /// </summary>
        public const string EVENTSINFO_NODE = "EventsInfo";
        public const string A_EVENTSINFO_MAX_EVENTS = "MaxEvents";
        public const string A_EVENTSINFO_MAX_TEXT_LENGTH = "MaxTextLength";
        public const string A_EVENTSINFO_MAX_EVENT_TEXT_LENGTH = "MaxEventTextLength";
        public const string A_EVENTSINFO_MAX_EVENT_STATE_TEXT_LENGTH = "MaxEventStateTextLength";
        public const string A_EVENTSINFO_ALLOWS_VISUALIZATION_MODES = "AllowsVisualizationModes";
        public const string A_EVENTSINFO_ALLOWS_PWD_PROTECTION = "AllowsPwdProtection";
        public const string PRIORITY_NODE = "Priorities/Priority";
        public const string A_PRIORITY_ID = "ID";
        public const string A_PRIORITY_NAME = "Name";
        #endregion

        private int _maxEvents;
        /// <summary>
        /// Length limits are only stored here; nothing in this class checks texts against them.
        /// </summary>
        private int _maxTextLength;
        private int _maxEventTextLength;
        private int _maxEventStateTextLength;
        private bool _allowsVisualizationModes;
        private bool _allowsPwdProtection;
        /// <summary>
        /// The constructor keeps the caller's set itself, so SupportedPriorities returns that same
        /// object and changes made through either reference are seen by both.
        /// </summary>
        private ObservableSet<ILevel> _priorities;

        internal EventsInfo(int maxEvents, int maxTextLength, int maxEventTextLength, int maxEventStateTextLength,
                            bool allowsVisualizationModes, bool allowsPwdProtection, ObservableSet<ILevel> priorities)
        {
            _maxEvents = maxEvents;
            _maxTextLength = maxTextLength;
            _maxEventTextLength = maxEventTextLength;
            _maxEventStateTextLength = maxEventStateTextLength;
            _allowsVisualizationModes = allowsVisualizationModes;
            _allowsPwdProtection = allowsPwdProtection;
            _priorities = priorities;
        }

        /// <summary>
        /// Settable: DisplayApplication lowers it to what the controller device supports.
        /// </summary>
        public int MaxEvents
        {
            get { return _maxEvents; }
            set { _maxEvents = value; }
        }

        public int MaxTextLength
        {
            get { return _maxTextLength; }
        }

        public int MaxEventTextLength
        {
            get { return _maxEventTextLength; }
        }

        public int MaxEventStateTextLength
        {
            get { return _maxEventStateTextLength; }
        }

        public ObservableSet<ILevel> SupportedPriorities
        {
            get { return _priorities; }
        }

        /// <summary>
        /// Returns the priority with this id, or null when the display has none.
        /// </summary>
        public ILevel GetPriority(int type)
        {
            // The argument is compared with each level's Id, so callers pass a priority id rather
            // than a position in SupportedPriorities.
            return _priorities.Find(delegate(ILevel priority) { return priority.Id == type; });
        }

        public bool AllowsVisualizationModes
        {
            get { return _allowsVisualizationModes; }
        }

        public bool AllowsPwdProtection
        {
            get { return _allowsPwdProtection; }
        }
    }
}
