/*
 * Wraps one scheduler item of the control application for display editing and compilation. The
 * display name lives as a user text in the application's language set: the setter registers it and
 * keeps the returned index in _nameUTId, and the getter reads the current master-language text
 * back through that index. The status, group, month and week-day sets come from whichever
 * point-type subclass _type happens to be. During compilation SetOffset records table offsets that
 * GetOffset later answers, except the MENU offset, which comes from the name's language record.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.FX.Displays.Points;

namespace JALBERIO.FX.Displays.Schedulers
{
    /// <summary>
    /// A scheduler item of the control application as the display edits it. Its states, groups,
    /// month and day names come from its point type; its name is a user text of the application.
    /// </summary>
    [Serializable]
    public class ApplicationScheduler : IApplicationScheduler, ICompilableWeekScheduler, ICompilableCalendarScheduler
    {
        private IPointType _type;
        private IApplicationItem _item;
        private string _displayName;
        /// <summary>
        /// Index of the name in the master language, as returned by AddTextAndGetIndex; while it is
        /// 0, the display name is only the cached _displayName.
        /// </summary>
        private int _nameUTId;
        private bool _isActive;
        private ILevel _editLevel;
        private ILevel _viewLevel;
        private DisplayApplication _application;
        /// <summary>
        /// Offsets recorded per table type by SetOffset; Clone does not copy them, so a clone
        /// starts with none.
        /// </summary>
        private Dictionary<eDBTableType, string> _offsets = new Dictionary<eDBTableType, string>();

        public event EventHandler ApplicationSchedulerChanged;

        internal ApplicationScheduler(IPointType type, IApplicationItem item, string displayName, ILevel level, DisplayApplication app)
        {
            _type = type;
            _item = item;
            _application = app;
            _editLevel = level;
            _viewLevel = level;
            // Goes through the property so the name is registered as a user text; since
            // _displayName is still null, any non-null name counts as a change, while a null name
            // leaves _nameUTId at 0.
            DisplayName = displayName;
        }

        /// <summary>
        /// Copy for Clone: it shares the point type, item, levels and application with the
        /// original, but takes no event handlers and no offsets.
        /// </summary>
        private ApplicationScheduler(ApplicationScheduler original)
        {
            _type = original._type;
            _item = original._item;
            _displayName = original._displayName;
            _nameUTId = original._nameUTId;
            _isActive = original._isActive;
            _editLevel = original._editLevel;
            _viewLevel = original._viewLevel;
            _application = original._application;
        }

        #region IApplicationScheduler Members

        /// <summary>
        /// Raises ApplicationSchedulerChanged only on a real change.
        /// </summary>
        public bool IsActive
        {
            get { return _isActive; }
            set
            {
                if (_isActive != value)
                {
                    _isActive = value;
                    if (ApplicationSchedulerChanged != null)
                    {
                        ApplicationSchedulerChanged(this, EventArgs.Empty);
                    }
                }
            }
        }

        public IPointType Type
        {
            get { return _type; }
        }

        public string DisplayName
        {
            get
            {
                if (_nameUTId > 0)
                {
                    // The language text wins over the cached field, so a text changed in the
                    // master language shows here and refreshes the cache.
                    _displayName = _application.Languages.GetMasterLanguage()[_nameUTId].Text;
                }
                return _displayName;
            }
            set
            {
                if (value != _displayName)
                {
                    _displayName = value;
                    ApplicationLanguageSet languages = _application.Languages as ApplicationLanguageSet;
                    // The old index (0 on the first set) is passed with the new text before the
                    // new text is added; the index the language set returns then replaces
                    // _nameUTId.
                    languages.RemoveTextByIndex(_nameUTId, value);
                    _nameUTId = languages.AddTextAndGetIndex(value, _application);
                }
            }
        }

        public ILevel EditPasswordLevel
        {
            get { return _editLevel; }
            set { _editLevel = value; }
        }

        public ILevel ViewPasswordLevel
        {
            get { return _viewLevel; }
            set { _viewLevel = value; }
        }

        public IApplicationItem ReferencedItem
        {
            get { return _item; }
        }

        internal int NameUTId
        {
            get { return _nameUTId; }
        }

        #endregion

        #region ICompilableScheduler Members

        public string ItemKey
        {
            get { return _item.Key; }
        }

        /// <summary>
        /// Alternate schedulers are the ones whose item type is the alternate twin of the week or
        /// on/off scheduler type.
        /// </summary>
        public bool IsAlternate
        {
            get
            {
                eSchedulerType type = _item.Type.TypeInfo.SchedulerType;
                return type == eSchedulerType.OnOffAlternate || type == eSchedulerType.WeekOccupancyAlternate;
            }
        }

        public ObservableSet<IEnumStatus> Statuses
        {
            get
            {
                // A point type of another kind yields a fresh empty set on each read, so items
                // added to it are not kept anywhere.
                SchedulerPointType type = _type as SchedulerPointType;
                return type != null ? type.AvailableStatuses : new ObservableSet<IEnumStatus>();
            }
        }

        public ObservableSet<IEnumStatus> Groups
        {
            get
            {
                OccupancySchedulerPointType type = _type as OccupancySchedulerPointType;
                return type != null ? type.AvailableGroups : new ObservableSet<IEnumStatus>();
            }
        }

        public ObservableSet<IEnumStatus> MonthNames
        {
            get
            {
                CalendarSchedulerPointType type = _type as CalendarSchedulerPointType;
                return type != null ? type.AvailableMonthNames : new ObservableSet<IEnumStatus>();
            }
        }

        public ObservableSet<IEnumStatus> WeekDays
        {
            get
            {
                CalendarSchedulerPointType type = _type as CalendarSchedulerPointType;
                return type != null ? type.AvailableWeekDays : new ObservableSet<IEnumStatus>();
            }
        }

        #endregion

        #region ICompile Members

        /// <summary>
        /// MENU is the scheduler name, a record of the master language; ENUM_STATUS is the offset
        /// the status table stored under STATUS_TABLE.
        /// </summary>
        public string GetOffset(eDBTableType type)
        {
            // With a registered name, the MENU offset is the Strings offset of that
            // master-language record, not one stored here.
            if (type == eDBTableType.MENU && _nameUTId > 0)
            {
                return ((ICompile)_application.Languages.GetMasterLanguage()[_nameUTId]).GetOffset(eDBTableType.Strings);
            }
            if (type == eDBTableType.ENUM_STATUS)
            {
                // ENUM_STATUS shares the STATUS_TABLE entry: after SetOffset(STATUS_TABLE,
                // "0A20"), GetOffset(ENUM_STATUS) returns "0A20".
                type = eDBTableType.STATUS_TABLE;
            }
            string offset;
            // A table type with no recorded offset answers "FFFF".
            return _offsets.TryGetValue(type, out offset) ? offset : "FFFF";
        }

        public void SetOffset(eDBTableType type, string offset)
        {
            // Setting the same type again overwrites the earlier offset.
            _offsets[type] = offset;
        }

        #endregion

        public object Clone()
        {
            return new ApplicationScheduler(this);
        }

        public override string ToString()
        {
            return DisplayName;
        }
    }
}
