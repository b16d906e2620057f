/*
 * Models one display page whose points live in an observable set, and keeps their layout, per-type
 * counters and translation-table entries in step with the owning DisplayApplication. A point added
 * to the set first goes through the Adding handler, which adjusts its location and state names and
 * then runs CheckAdding; any error other than a lone overlap cancels the add unless the page is
 * virtual. The Added handler then records the highest used row, registers the point's texts in the
 * application language set and increments the application counter for its type, and the Removed
 * handler reverses these steps. Copies rebuild the point set with the same handlers attached, and
 * name and offset lookups go through the page's name text id in the master language.
 */
namespace JALBERIO.FX.Displays.Pages
{
    using System;
    using System.Collections.Generic;
    using System.Xml.Serialization;

    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Buttons;
    using JALBERIO.Common.Displays.Compilers;
    using JALBERIO.Common.Displays.Points;
    using JALBERIO.Common.Displays.Pages;
    using JALBERIO.Common.Types;
    using JALBERIO.FX.Displays.Folders;
    using JALBERIO.FX.Displays.Languages;
    using JALBERIO.FX.Displays.Leds;
    using JALBERIO.FX.Displays.Points;
    using JALBERIO.Utilities.Cloning;
    using JALBERIO.Utilities.Collections;
    using JALBERIO.Utilities.Collections.Generics;

    /// <summary>
    /// Represents a PageEntry
    /// </summary>
    [Serializable]
    public class Page : IPage, IApplicationSource, IApplicationTarget, ICloneable, IActivableItem, ICompilablePage, IDisplayCompilableItem, ICompile, IApplicationDependentItem
    {
        /// <summary>
        /// Cached page label; when _nameUTId is positive the Name getter overwrites it with the
        /// master-language text.
        /// </summary>
        private string _name;
        /// <summary>
        /// Index of the page name in the application language set; 0 means no entry is registered
        /// and Name returns _name unchanged.
        /// </summary>
        private int _nameUTId;
        private IPageType _type;
        private IState _pageEntryState;
        private ITimeout _timeout;
        /// <summary>
        /// Page states offered for selection; every new page starts with a single "Enter" state.
        /// </summary>
        private ObservableSet<IState> _statuses;
        private Folder _folder;
        /// <summary>
        /// Owning application, used for display limits, point counters and the language set; the
        /// point handlers dereference it, so it must be set before any point is added.
        /// </summary>
        protected internal DisplayApplication _appl;
        /// <summary>
        /// Point set whose Adding, Added and Removed events are wired to this page's handlers in
        /// both constructors.
        /// </summary>
        protected internal ObservableSet<IPoint> _points;
        private string _id;
        private string _completeID;
        private string _sourceTargetID;
        private bool _isActive;
        /// <summary>
        /// Highest label row among the page's points, raised in _points_Added and recomputed in
        /// _points_Removed.
        /// </summary>
        private int _lastUsedRow;
        private string _ipStream;
        private int _pageIndex;
        /// <summary>
        /// Set by the constructor for a fixed list of page types; virtual pages keep points that
        /// fail CheckAdding and register their name in the language set on rename.
        /// </summary>
        private bool _isVirtual;

        /// <summary>
        /// Copy constructor: type, entry state, timeout, folder and application are shared by
        /// reference, the state set is a new set holding the same state objects, and the points are
        /// copied with the requested mode.
        /// </summary>
        private Page(Page page, eCloningMode mode)
        {
            _name = page._name;
            // The copy keeps the name text but no translation entry, so its Name getter returns
            // the copied _name instead of reading the original's entry.
            _nameUTId = 0;
            _type = page._type;
            _pageEntryState = page._pageEntryState;
            _timeout = page._timeout;
            _id = page._id;
            _completeID = page._completeID;
            _sourceTargetID = page._sourceTargetID;
            _folder = page._folder;
            _appl = page._appl;
            _statuses = page._statuses.Clone(eCloningMode.Shallow);
            _isActive = page._isActive;
            _lastUsedRow = page._lastUsedRow;
            _ipStream = page._ipStream;
            _pageIndex = page._pageIndex;
            _isVirtual = page._isVirtual;
            // Points are copied last because the add handlers read _appl, which must already be
            // assigned.
            ClonePoints(page, mode);
        }

        /// <summary>
        /// Builds an empty page for the given type; all points are added afterwards through Points
        /// so that they pass the add handlers.
        /// </summary>
        internal Page(string name, IPageType type, IState defaultState, ITimeout defaultTimeout,
                       DisplayApplication appl)
        {
            _name = name;
            _type = type;
            _points = new ObservableSet<IPoint>();
            // Handlers are attached before any point can be added, so no point bypasses the checks
            // or the text registration.
            _points.Added += _points_Added;
            _points.Removed += _points_Removed;
            _points.Adding += _points_Adding;
            _pageEntryState = defaultState;
            _timeout = defaultTimeout;
            _appl = appl;
            _statuses = new ObservableSet<IState>();
            // Default state named "Enter" with value 1.
            _statuses.Add(new PageState("Enter", 1));
            _isActive = true;
            _lastUsedRow = 0;
            _ipStream = "";
            _pageIndex = 0;
            // Page types not listed here leave _isVirtual at its default of false.
            switch (_type.Id)
            {
                case PageTypeEnum.AUTO_COMM_TEST_PAGE :
                case PageTypeEnum.COMM_TEST_PAGE :
                case PageTypeEnum.FRENCH_OPTICAL_COMM_TEST_PAGE :
                case PageTypeEnum.GERMAN_OPTICAL_COMM_TEST_PAGE :
                case PageTypeEnum.GRAPHIC_PAGE :
                case PageTypeEnum.COMM_STAT_PAGE :
                case PageTypeEnum.CAN_STAT_PAGE :
                case PageTypeEnum.BACNET_STAT_PAGE :
                case PageTypeEnum.SCHEDULE_PAGE:
                case PageTypeEnum.EXCEPTION_PAGE:
                    _isVirtual = true;
                    break;
            }
        }

        /// <summary>
        /// Gets the page's id
        /// </summary>
        public string CompleteID
        {
            // Joins the folder id and the page id with a slash, e.g. folder "F1" and page "P3"
            // give "F1/P3"; SetFolder must have run first because _folder is dereferenced.
            get { return _folder.ID + "/" + ID; } 
        }

        /// <summary>
        /// One-time method, must be called be each sublcass to get the type of space
        /// between 2 points (added when sorting)
        /// </summary>
        /// <returns></returns>
        public virtual int GetRowIncrement()
        {
            // Row distance used by PackPoints when it shifts points up; the base page packs one
            // row at a time.
            return 1;
        }

        /// <summary>
        /// determines if a page is virtual, that is
        /// it can be tied up to external events and can
        /// later be updated. They might not have a representation
        /// in the target build.
        /// </summary>
        public bool IsVirtual
        {
            get { return _isVirtual; }
            set { _isVirtual = value; }
        }

		/// <summary>
		/// Gets the page identifier.
		/// </summary>
		public string ID
		{
			get { return _id; }
			set { _id = value; }
		}

        /// <summary>
        /// Gets the page's label.
        /// </summary>
        public string Name
        {
            get
            {
                string name = _name;
                // A positive id means the name is registered, so the master-language text is
                // authoritative and is cached back into _name.
                if (_nameUTId > 0) {
                    name = _appl.Languages.GetMasterLanguage()[_nameUTId].Text;
                    _name = name;
                }
                return name;
            }

            set 
            {
                // Assigning the current name again does nothing, so no text entry is released or
                // added.
                if (value != _name)
                {
                    // For a non-virtual page with no registered id only the cached text changes
                    // and nothing is written to the language set.
                    _name = value;
                    // Virtual pages and pages with a registered name re-register it: the old
                    // translation entry is released and the new text gets a fresh id.
                    if (_isVirtual || _nameUTId > 0)
                    {
                        (_appl.Languages as ApplicationLanguageSet).RemoveTextByIndex(_nameUTId, value);
                        _nameUTId = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(value, _appl);
                    }
                }
            }
        }

        /// <summary>
        /// Gets the page's type.
        /// </summary>
        public IPageType Type
        {
            get { return _type; }
        }

        /// <summary>
        /// Gets and sets the state to use when entering the page.
        /// </summary>
        public IState EntryState
        {
            get { return _pageEntryState; }
            set { _pageEntryState = value; }
        }

        /// <summary>
        /// Gets the label associated to the timeout when escaping the page.
        /// </summary>
        public ITimeout Timeout
        {
            get { return _timeout; }
            set { _timeout = value; }
        }

        /// <summary>
        /// indicates if the page might be linked to a Led
        /// </summary>
        public bool CanBeLinkedToLed
        {
            get
            {
                // Starts from what the page type allows, then refuses as soon as any application
                // LED already returns a condition for this page.
                bool canBeLinked = _type.CanBeLinkedToLed;
                foreach (ApplicationLed led in _appl.ApplicationLeds)
                {
                    if (led.GetCondition(this) != null)
                    {
                        canBeLinked = false;
                        break;
                    }
                }
                return canBeLinked;
            }
        }

        /// <summary>
        /// indictes if the a page can be linked to a button
        /// </summary>
        public bool CanBeLinkedToButton
        {
            get { return _type.CanBeLinkedToButton; }
        }

        /// <summary>
        /// indicates if a point might be placed at that location
        /// </summary>
        /// <param name="l">coordinates to test for the starting
        /// point</param>
        /// <returns></returns>
        public bool CanPlacePointAt(Location l)
        {
            // True only when the target row holds fewer points than MaxPointsOnRow and the page
            // holds fewer than MaxPointsOnPage; e.g. with two points allowed per row and two
            // already on row 4, Y=4 gives false. The X coordinate is not examined.
            bool result = false;
            // Only label rows are counted, so a point whose value or unit label alone sits on this
            // row is not included.
            int _countOnRow = CountPointOnRow(l.Y);
            if (_countOnRow < _appl.Display.PagesInfo.MaxPointsOnRow &&
                Points.Count < _appl.Display.PagesInfo.MaxPointsOnPage)
            {
                result = true;
            }
            return result;
        }

        /// <summary>
        /// indicates if the point is on a given row
        /// </summary>
        /// <param name="pt">point to analyse</param>
        /// <param name="y">row</param>
        /// <returns></returns>
        protected virtual bool _isAtRow(IPoint pt, int y)
        {
            // A point is on row y if its label, its value label or, for numeric points, its unit
            // label sits on that row.
            if (y == pt.PointLabel.CurrentLocation.Y)
            {
                return true;
            }
            if (y == pt.PointValueLabel.CurrentLocation.Y)
            {
                return true;
            }
            if (pt is INumericPoint)
            {
                if (y == (pt as INumericPoint).UoMLabel.CurrentLocation.Y)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// indicates if the point is on a given column
        /// </summary>
        /// <param name="pt">the point ot analyse</param>
        /// <param name="x">the column to test on</param>
        /// <returns></returns>
        protected virtual bool _isAtCol(IPoint pt, int x)
        {
            // Same test as _isAtRow but on the X coordinate of the label, value label and unit
            // label.
            if (x == pt.PointLabel.CurrentLocation.X)
            {
                return true;
            }
            if (x == pt.PointValueLabel.CurrentLocation.X)
            {
                return true;
            }
            if (pt is INumericPoint)
            {
                if (x == (pt as INumericPoint).UoMLabel.CurrentLocation.X)
                {
                    return true;
                }
            }
            return false;
        }
		
		/// <summary>
		/// Gets the InfoPoint List
		/// </summary>
        public ObservableSet<IPoint> Points
        {
            get { return _points; }
        }

        /// <summary>
        /// Gets the count of InfoPoint to display
        /// </summary>
        public virtual int CountActiveInfoPoints
        {
            get
            {
                // Counts points whose IsActive flag is set; every point is treated as an
                // IActivableItem by the loop.
                int activeIPCount = 0;
                foreach (IActivableItem ip in Points)
                {
                    if (ip.IsActive)
                    {
                        activeIPCount++;
                    }
                }
                return activeIPCount;
            }
        }

        /// <summary>
        /// Gets and sets the last row used on
        /// the page
        /// </summary>
        public int LastUsedRow
        {
            get { return _lastUsedRow; }
            set { _lastUsedRow = value; }
        }

        /// <summary>
        /// Performs the sequence to add a point to the list, using the checks
        /// ( introdced for helping the conversion ).
        /// </summary>
        /// <param name="ip">the information point to be checked for adding</param>
        /// <param name="err">an error code injected as a reference, leaves out valuable
        /// information for blocking the add</param>
        /// <returns></returns>
        public virtual IPoint CheckAdding(IPoint ip, out PointAddingErrors err)
        {
            // Error flags are combined with |=, so one call can report several problems; only a
            // null point returns before the other checks.
            err = PointAddingErrors.None;
            IPointsInfo _pointsInfo = _appl.Display.PointsInfo;
            // first we need to ensure that the ip in question is not null
            if (ip == null)
            {
                err |= PointAddingErrors.INFOPOINT_IS_NULL;
                return ip;
            }
            DisplayApplication _app = _appl;
            // second, we need to test that the points list contain less elements
            // than the maximum
            if (_points.Count == _app.Display.PagesInfo.MaxPointsOnPage)
            {
                err |= PointAddingErrors.MAX_POINTS_ON_PAGE_REACHED;
            }

            // we need also to make sure that the point is not out of range
            // if it is not cancel the action, otherwise continue
            if (ip.PointLabel.CurrentLocation.Y >= _app.Display.PagesInfo.PageVirtualRows)
            {
                err |= PointAddingErrors.OUT_OF_ROW_RANGE;
            }

            // then we need to test (based on the point type) that there is no overriding
            switch (ip.Type.Id)
            {
                case PointTypeEnum.Enum:
                    if (_appl.CountEnumPoints >= _pointsInfo.MaxLogicPoints)
                    {
                        err |= PointAddingErrors.MAX_ENUM_POINTS_REACHED;
                    }
                    break;
                case PointTypeEnum.Float:
                    if (_appl.CountFloatPoints >= _pointsInfo.MaxFloatPoints)
                    {
                        err |= PointAddingErrors.MAX_FLOAT_POINT_REACHED;
                    }
                    break;
                case PointTypeEnum.N1:
                    if (_appl.CountN1Points >= _pointsInfo.MaxN1Points)
                    {
                        err |= PointAddingErrors.MAX_N1_POINTS_REACHED;
                    }
                    break;
                case PointTypeEnum.N2:
                    if (_appl.CountN2Points >= _pointsInfo.MaxN2Points)
                    {
                        err |= PointAddingErrors.MAX_N2_POINTS_REACHED;
                    }
                    break;
                case PointTypeEnum.N4:
                    if (_appl.CountN4Points >= _pointsInfo.MaxN4Points)
                    {
                        err |= PointAddingErrors.MAX_N4_POINTS_REACHED;
                    }
                    break;
            }

            // we need also to double check that the information point does not overlap
            // one of the existing infoPoint in the collection
            IPoint _overlapped = IsPointOverlapped(ip);
            if (_overlapped != null)
            {
                err |= PointAddingErrors.PointOverlapped;
            }

            // Returns the existing point that overlaps ip, not ip itself; the result is null when
            // there is no overlap even if other flags were raised.
            return _overlapped;
        }

        /// <summary>
        /// Calculates the amount of points placed at a given row
        /// </summary>
        /// <param name="row">row to calculate against</param>
        /// <returns></returns>
        protected internal virtual int CountPointOnRow(int row)
        {
            // Counts points by label row only, the same rule CanPlacePointAt and PackPoints rely
            // on.
            int count = 0;
            foreach (IPoint point in _points)
            {
                if (point.PointLabel.CurrentLocation.Y == row)
                {
                    count++;
                }
            }
            return count;
        }

        /// <summary>
        /// Makes sure that the state labels do not go off the max allowed length
        /// during construction
        /// </summary>
        /// <param name="ip">the point to apply the test against</param>
        protected internal void SetValidStateName(InfoPoint ip)
        {
            // Limits enum and preference state names to the display's MaxValueLength. Callers only
            // pass Enum and Preference points, because statuses remains null for any other data
            // point kind.
            IPointsInfo _pInfo = _appl.Display.PointsInfo;
            int _max = _pInfo.MaxValueLength;
            ObservableSet<IEnumStatus> statuses = null;
            IDataPoint _data = ip.DataPoint;
            // The language-preference test comes before the plain preference test, and only
            // renamed states with a non-empty associated language are collected.
            if (_data is ILanguagePreferenceDataPoint)
            {
                statuses = new ObservableSet<IEnumStatus>();
                foreach (ILanguagePreferenceStatus state in ((_data as LanguagePreferenceDataPoint).RenamedStatuses))
                {
                    if (!string.IsNullOrEmpty(state.AssociatedLanguage))
                    {
                        statuses.Add((IEnumStatus)state);
                    }
                }
            }
            else if (_data is PreferenceDataPoint)
            {
                statuses = (_data as PreferenceDataPoint).RenamedStatuses;
            }
            else
            {
                if (_data is EnumDataPoint)
                {
                    statuses = (_data as EnumDataPoint).EnumStatuses;
                }
            }
            // Each name is flattened by FilterStatus and then cut to the maximum, e.g. with a
            // limit of 8 "Occupied Mode" becomes "Occupied".
            foreach (IEnumStatus IState in statuses)
            {
                string filtName = FilterStatus(IState);
                if (filtName.Length > _max)
                {
                    filtName = filtName.Substring(0, _max);
                }
                // EnumStatus names are not overwritten: when the filtered text differs, it is
                // registered in the language set and its id is assigned to the state; other status
                // types receive the filtered text directly.
                EnumStatus state = IState as EnumStatus;
                if (state != null)
                {
                    if (!state.Name.Equals(filtName))
                    {
                        int id = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(filtName, _appl);
                        state.SetNameUTId(id);
                    }
                }
                else
                {
                    IState.Name = filtName;
                }
            }
        }

        /// <summary>
        /// Returns a filtered name for the status
        /// </summary>
        /// <param name="status"></param>
        /// <returns></returns>
        protected internal virtual string FilterStatus(IEnumStatus status)
        {
            // Converts the name through the display's character table; subclasses can override
            // this to filter differently.
            return _appl.Display.CharactersInfo.GetFlat(status.Name);
        }

        /// <summary>
        /// Valiadate the initial point of positionning to ensure that it's
        /// within page's boundaries
        /// </summary>
        /// <param name="ip">point to test against</param>
        protected internal virtual void SetValidPointLocation(IPoint ip)
        {
        }

        /// <summary>
        /// Processes the excel strategy for placing the first point ont
        /// the row
        /// </summary>
        /// <param name="start"></param>
        protected internal virtual Location GetInitLocation(Location start)
        {
            // Returns a new Location with the same coordinates; subclasses can override this to
            // pick a different first position on the row.
            Location retLoc = new Location(start.X, start.Y);
            return retLoc;
        }

        /// <summary>
        /// Gets the last row used by the current page to place points.
        /// </summary>
        /// <returns></returns>
        protected internal virtual int GetLastUsedRow(Location startLocation, int pointsToAdd)
        {
            // Assumes one point per row, e.g. starting at row 3 and adding 4 points gives 7.
            int _retVal = startLocation.Y + pointsToAdd;
            return _retVal;
        }

        /// <summary>
        /// Performs the actions linked to the candidate add error
        /// for a point
        /// </summary>
        /// <param name="errCode">error code to process</param>
        /// <param name="args"> notify args context to complete with actions</param>
        protected internal virtual void PerformErrorAction(PointAddingErrors errCode, NotifyCollectionEventArgs args)
        {
            // we pass here if one or more check conditions has failed
            if (errCode != PointAddingErrors.PointOverlapped)
            {
                // Any flag combination other than a lone overlap cancels the add; e.g.
                // PointOverlapped together with OUT_OF_ROW_RANGE cancels, while PointOverlapped
                // alone lets the point in.
                args.Cancel = true;
            }
        }
		
		#region IPage Members

        /// <summary>
        /// A source is a Led
        /// </summary>
        public string SourceID
        {
            // Source and target ids are both CompleteID, so the same id identifies the page to
            // LEDs and to buttons.
            get { return CompleteID; }
        }

        /// <summary>
        /// A target is a Button
        /// </summary>
        public string TargetID
        {
            get { return CompleteID; }
        }

        /// <summary>
        /// Gets the available states for this page
        /// </summary>
        public ObservableSet<IState> AvailableStatuses
        {
            // Returns the live set, so changes made by callers apply to this page directly.
            get { return _statuses; }
        }
		#endregion
        private void _points_Adding(object sender, EventArgs e)
        {
            // Order matters: the location is adjusted and the state names are shortened before
            // CheckAdding runs, so the checks see the final values. The item must be an InfoPoint.
            NotifyCollectionEventArgs args = e as NotifyCollectionEventArgs;
            var pInfo = _appl.Display.PagesInfo;
            InfoPoint ip = (InfoPoint)args.Item;
            SetValidPointLocation(ip);

            if (ip.Type.Id == PointTypeEnum.Enum ||
                    ip.Type.Id == PointTypeEnum.Preference)
            {
                SetValidStateName(ip);
            }

            PointAddingErrors _errCode;
            CheckAdding(ip, out _errCode);
            // Virtual pages accept a point whatever errors CheckAdding reports.
            if (!IsVirtual && _errCode != PointAddingErrors.None)
            {
                PerformErrorAction(_errCode, args);
            }
        }

        private void _points_Added(object sender, NotifyCollectionEventArgs arg)
        {
            // Items that are not InfoPoint are ignored, so they get no row tracking, text entries
            // or counter increment.
            InfoPoint ip = arg.Item as InfoPoint;
            if (ip == null)
            {
                return;
            }
            int _pRow = ip.PointLabel.CurrentLocation.Y;
            // Only the label row raises the last used row.
            if (_pRow > _lastUsedRow)
            {
                _lastUsedRow = _pRow;
            }

            // set ut-id
            SetPointLabels(ip);
            _appl.IncCounter(ip.Type);
            if (ip.CanBeReplaced)
            {
                // Replacement events are handled only for points that declare they can be
                // replaced; change events are handled for every added point.
                ip.PointReplaced += Page_PointReplaced;
            }
            ip.PointChanged += Page_PointChanged;
        }

        internal void Page_PointChanged(object sender, NotifyCollectionEventArgs e)
        {
            var pInfo = _appl.Display.PagesInfo;
            InfoPoint ip = (InfoPoint)sender;
            // Re-applies the location rule after any change to the point.
            SetValidPointLocation(ip);
        }

        /// <summary>
        /// Builds a new data point from args.Item and carries the existing translations over to it
        /// before swapping it into the InfoPoint.
        /// </summary>
        internal void Page_PointReplaced(object sender, NotifyCollectionEventArgs args)
        {
            InfoPoint ip = sender as InfoPoint;
            DataPoint pt = ip.DataPoint as DataPoint;
            string ptLabel = "";
            if (ip.Type.Id == PointTypeEnum.Enum)
            {
                var _builder = _appl.BuildersPool.GetBuilder<IPointsBuilder>();
                EnumDataPoint _dp = (EnumDataPoint)_builder.CreateDataPoint(args.Item);
                // New enum states are matched to old ones by Value; e.g. if the old states have
                // values 0 and 1 and the new ones 0, 1 and 2, states 0 and 1 keep the old text ids
                // and selection, and only state 2 gets a new entry.
                foreach (EnumStatus st in _dp.EnumStatuses)
                {
                    ObservableSet<IEnumStatus> _states = (pt as EnumDataPoint).EnumStatuses;
                    EnumStatus _enumSt = (EnumStatus)_states.Find(delegate(IEnumStatus state)
                    {
                        return state.Value == st.Value;
                    });
                    if (_enumSt != null)
                    {
                        st.SetNameUTId(_enumSt.NameUTId);
                        st.IsSelected = _enumSt.IsSelected;
                    }
                    else
                    {
                        // An unmatched state gets a new entry for its name, its previous id is
                        // released, and the new id is stored.
                        int _id = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(st.Name, _appl);
                        (_appl.Languages as ApplicationLanguageSet).RemoveTextByIndex(st.NameUTId, ""); 
                        st.SetNameUTId(_id);
                    }
                }
                ptLabel = _dp.PointLabel;
                // The new data point starts with the old label id before it replaces the old one
                // in the InfoPoint.
                _dp.SetLabelUTId(pt.LabelUTId);
                ip.ReplaceDataPoint(_dp);
            }
            else
            {
                NumericDataPoint _dp = pt as NumericDataPoint;
                if (_dp != null)
                {
                    // For numeric points the label comes from the referenced item's flattened
                    // name; for other kinds ptLabel stays an empty string.
                    ptLabel = _appl.Display.CharactersInfo.GetFlat(_dp.ReferencedItem.Name);
                }
                // Truncated to the display's MaxStringLength, e.g. a limit of 16 keeps the first
                // 16 characters.
                if (ptLabel.Length > _appl.Display.MaxStringLength)
                {
                    ptLabel = ptLabel.Substring(0, _appl.Display.MaxStringLength);
                }

            }
            // Registers ptLabel and assigns its id to the data point the InfoPoint holds at this
            // moment.
            int id2 = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(ptLabel, _appl);
            ((ip.DataPoint as DataPoint)).SetLabelUTId(id2);
        }

        private void _points_Removed(object sender, NotifyCollectionEventArgs arg)
        {
            InfoPoint ip = arg.Item as InfoPoint;
            // The counter is decreased before the rows are recomputed; unlike _points_Added, the
            // item is not checked for null.
            _appl.DecCounter(ip.Type);
            
            // recalculate the last used row
            int _pRow = ip.PointLabel.CurrentLocation.Y;
            // A rescan is needed only when the removed point held the highest row; e.g. with label
            // rows 2, 5 and 5, removing one row-5 point rescans to 5, and removing the only row-5
            // point gives 2. An empty page ends at 0.
            if (_pRow == _lastUsedRow)
            {
                _lastUsedRow = 0;
                foreach (InfoPoint infoPoint in this.Points)
                {
                    int row = infoPoint.PointLabel.CurrentLocation.Y;
                    if (row > _lastUsedRow)
                    {
                        _lastUsedRow = row;
                    }
                }
            }
            // clean up !
            ClearPointLabels(ip);
        }
		
		/// <summary>
        /// Determines if a point would overlapp an existing point of the page
        /// </summary>
        /// <param name="ip">point to check</param>
        /// <returns></returns>
        protected virtual IPoint IsPointOverlapped(IPoint ip)
        {
            // Returns the first existing point whose IsOverlapped reports a clash with ip, or null
            // when none does.
            IPoint overlapped = null;
            var _pLabel = ip.PointLabel;
            var _pValue = ip.PointValueLabel;
            foreach (InfoPoint infoPoint in _points)
            {
                if (infoPoint.IsOverlapped(ip))
                {
                    overlapped = infoPoint;
                    break;
                }
            }
            return overlapped;
        }

        private void ClonePoints(Page copy, eCloningMode mode)
        {
            // A fresh set with its own handlers, so the copy never shares the source page's point
            // collection.
            _points = new ObservableSet<IPoint>();
            _points.Added += new EventHandler<NotifyCollectionEventArgs>(_points_Added);
            _points.Adding += new EventHandler<NotifyCollectionEventArgs>(_points_Adding);
            _points.Removed += new EventHandler<NotifyCollectionEventArgs>(_points_Removed);
            // Copies are added through Points after the handlers are attached, so each copy passes
            // the same add handlers as a new point.
            foreach (InfoPoint ip in copy._points)
            {
                InfoPoint clone = (InfoPoint)ip.Copy(mode);
                _points.Add(clone);
            }
        }

        internal void SetFolder(Folder folder)
        {
            // Needed before CompleteID or either CompleteName is read, since they use the folder's
            // id and name.
            _folder = folder;
        }

        internal void SetNameUTId(int id)
        {
            // The id stored here is what Name and GetOffset read from the master language.
            _nameUTId = id;
        }

        internal virtual void PackPoints(IPoint removedPoint)
        {
            // Acts only when exactly one point's label sits on the removed point's row; otherwise
            // that row is still in use and nothing moves.
            int removedPointRow = removedPoint.PointLabel.CurrentLocation.Y;
            int count = CountPointOnRow(removedPointRow);
            if (count == 1)
            {
                int increment = GetRowIncrement();
                // Every point whose label lies below the emptied row moves up by GetRowIncrement;
                // e.g. with increment 1 and a removed row of 3, a point on row 5 moves to row 4.
                // The value label and, for numeric points, the unit label move by the same amount.
                IList<IPoint> _points = this._points.FindAll(delegate(IPoint pt)
                {
                    return pt.PointLabel.CurrentLocation.Y > removedPointRow;
                });
                foreach (IPoint p in _points)
                {
                    Location _start = p.PointLabel.CurrentLocation;
                    Location _new = new Location(_start.X, p.PointLabel.CurrentLocation.Y - 1);
                    p.PointLabel.Move(p.PointLabel.CurrentLocation.X, p.PointLabel.CurrentLocation.Y - increment);
                    p.PointValueLabel.Move(p.PointValueLabel.CurrentLocation.X, p.PointValueLabel.CurrentLocation.Y - increment);

                    INumericPoint p2 = p as INumericPoint;
                    if (p2 != null)
                    {
                        p2.UoMLabel.Move(p2.UoMLabel.CurrentLocation.X, p2.UoMLabel.CurrentLocation.Y - increment);
                    }
                }
            }
        }

        internal IList<IPoint> GetPointsAtRow(int row)
        {
            // Uses the same rule as _isAtRow: a point matches when its label, value label or unit
            // label is on the row.
            return _points.FindAll(delegate(IPoint p)
            {
                if (p.PointLabel.CurrentLocation.Y == row ||
                    p.PointValueLabel.CurrentLocation.Y == row)
                {
                    return true;
                }
                if (p is INumericPoint)
                {
                    if ((p as INumericPoint).UoMLabel.CurrentLocation.Y == row)
                    {
                        return true;
                    }
                }
                return false;
            });
        }

        /// <summary>
        /// Releases the label entry and resets its id to 0, then clears the per-type entries that
        /// SetPointLabels created.
        /// </summary>
        internal void ClearPointLabels(IPoint ip)
        {
            DataPoint _dPt = ip.DataPoint as DataPoint;
            ((_appl.Languages as ApplicationLanguageSet)).RemoveTextByIndex(_dPt.LabelUTId, "");
            _dPt.SetLabelUTId(0);
            switch (ip.Type.Id)
            {
                case PointTypeEnum.Preference:
                    {
                        // Marks the referenced preference as no longer used and releases each
                        // renamed state's text entry.
                        PreferenceDataPoint pref = _dPt as PreferenceDataPoint;
                        (pref.ReferencedItem as Preference).InUse = false;
                        ObservableSet<IEnumStatus> _states = pref.RenamedStatuses;
                        foreach (LogicStatus status in _states)
                        {
                            (_appl.Languages as ApplicationLanguageSet).RemoveTextByIndex(status.NameUTId, "");
                            status.SetNameUTId(0);
                        }
                    }
                    break ;
                case PointTypeEnum.System:
                    {
                        // System points only clear the InUse flag; the method returns at once.
                        SystemDataPoint pref = _dPt as SystemDataPoint;
                        (pref.ReferencedItem as JALBERIO.FX.Displays.Points.SystemItem).InUse = false;
                        return;
                    }
                case PointTypeEnum.Enum:
                    {
                        ObservableSet<IEnumStatus> _states = (_dPt as EnumDataPoint).EnumStatuses;
                        // Only selected enum states are affected: their occurrence count is
                        // decreased and their text id is reset.
                        foreach (EnumStatus status in _states)
                        {
                            if (status.IsSelected)
                            {
                                status.ChangeOccurences(false);
                                status.SetNameUTId(0);
                            }
                        }
                        break;
                    }
                case PointTypeEnum.N1:
                case PointTypeEnum.N2:
                case PointTypeEnum.N4:
                case PointTypeEnum.Float:
                    {
                        // Numeric points release the invalid-value text and the unit text of the
                        // first representation, which is assumed to exist, and of the second one
                        // when present.
                        NumericDataPoint _dp = ip.DataPoint as NumericDataPoint;
                        (_appl.Languages as ApplicationLanguageSet).RemoveTextByIndex(_dp.InvalidLabelUTId, "");
                        _dp.SetInvalidLabelID(0);
                        NumericRepresentation _repr = _dp.Representations[0] as NumericRepresentation;
                        (_appl.Languages as ApplicationLanguageSet).RemoveTextByIndex(_repr.GetUoMId(), "");
                        _repr.SetUomLabelId(0);
                        if (_dp.Representations.Count > 1)
                        {
                            _repr = _dp.Representations[1] as NumericRepresentation;
                            (_appl.Languages as ApplicationLanguageSet).RemoveTextByIndex(_repr.GetUoMId(), "");
                            _repr.SetUomLabelId(0);
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Counterpart of ClearPointLabels: registers the point label and then the per-type texts
        /// in the application language set, storing each returned id.
        /// </summary>
        internal void SetPointLabels(IPoint ip)
        {
            DataPoint _dPt = ip.DataPoint as DataPoint;
            int id = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(_dPt.PointLabel, _appl);
            _dPt.SetLabelUTId(id);
            switch (ip.Type.Id)
            {
                case PointTypeEnum.Preference:
                    {
                        ((ip.DataPoint as PreferenceDataPoint).ReferencedItem as Preference).InUse = true;
                        ObservableSet<IEnumStatus> _states = (ip.DataPoint as PreferenceDataPoint).RenamedStatuses;
                        foreach (LogicStatus status in _states)
                        {
                            id = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(status.Name, _appl);
                            status.SetNameUTId(id);
                        }
                        break;
                    }
                case PointTypeEnum.System:
                    {
                        ((ip.DataPoint as SystemDataPoint).ReferencedItem as JALBERIO.FX.Displays.Points.SystemItem).InUse = true;
                        return;
                    }
                case PointTypeEnum.Enum:
                    {
                        ObservableSet<IEnumStatus> _states = (ip.DataPoint as EnumDataPoint).EnumStatuses;
                        // Every enum state gets a fresh entry, not just the selected ones.
                        foreach (EnumStatus status in _states)
                        {
                            id = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(status.Name, _appl);
                            status.SetNameUTId(id);
                        }
                        break;
                    }
                case PointTypeEnum.N1:
                case PointTypeEnum.N2:
                case PointTypeEnum.N4:
                case PointTypeEnum.Float:
                    {
                        NumericDataPoint _dp = ip.DataPoint as NumericDataPoint;
                        // Registers the invalid-value label and the unit labels of the first
                        // representation and, if present, the second.
                        id = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(_dp.InvalidLabel, _appl);
                        _dp.SetInvalidLabelID(id);
                        var _repr = _dp.Representations[0] as NumericRepresentation;
                        id = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(_repr.UoMLabel, _appl);
                        _repr.SetUomLabelId(id);
                        if (_dp.Representations.Count > 1)
                        {
                            _repr = _dp.Representations[1] as NumericRepresentation;
                            id = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(_repr.UoMLabel, _appl);
                            _repr.SetUomLabelId(id);
                        }
                        break;
                    }
            }
        }

        internal int NameUTId
        {
            get { return _nameUTId; }
        }

        #region IClonable Members

        public IPage Copy(eCloningMode mode)
        {
            // Uses the copy constructor, so the copy shares folder, type and application but has
            // its own point set built with the given cloning mode.
            return new Page(this, mode);
        }

        public object Clone()
        {
            // Clone always uses deep mode for the points.
            return new Page(this, eCloningMode.Deep);
        }

        #endregion

        #region IActivableItem Members

        /// <summary>
        /// Sets or retrieves whether a page has to been activated or
        /// not
        /// </summary>
        public bool IsActive
        {
            get { return _isActive; }
            set { _isActive = value; }
        }
        #endregion

        #region ICompilablePage Members

        /// <summary>
        /// Gets the InfoPoint information stream
        /// </summary>
        public string InfoPointStream
        {
            get { return _ipStream; }
            set { _ipStream = value; }
        }

        /// <summary>
        /// Gets or sets the page index, that is, its placement (position) in the
        /// target display.
        /// </summary>
        public int Index
        {
            get { return _pageIndex; }
            set { _pageIndex = value; }
        }

        public virtual string GetOffset(eDBTableType type)
        {
            // Page table offsets come from the master-language entry at _nameUTId; any other table
            // type gets "FFFF".
            if (type == eDBTableType.PAGE_TABLE)
            {
                return (_appl.Languages.GetMasterLanguage()[_nameUTId] as ICompile).GetOffset(type);
            }
            return "FFFF";
        }

        public void SetOffset(eDBTableType type, string offset)
        {
        }

        #endregion

        #region IApplicationTarget Members

        string IApplicationTarget.CompleteName
        {
            get
            {
                // Gives folder name, a dot, and either the type's ButtonAssociationName or the
                // page name, e.g. folder "Main" and page "Setpoints" give "Main.Setpoints".
                string _pageName = Name;
                if (Type.ButtonAssociationName != null)
                {
                    _pageName = Type.ButtonAssociationName;
                }
                return _folder.Name + "." + _pageName;
            }
        }

        #endregion

        #region IApplicationSource Members

        string IApplicationSource.CompleteName
        {
            get
            {
                // Same as the target name, but the LED association name of the type takes
                // precedence.
                string _pageName = Name;
                if (Type.LedAssociationName != null)
                {
                    _pageName = Type.LedAssociationName;
                }
                return _folder.Name + "." + _pageName;
            }
        }

        #endregion

        #region IApplicationDependentItem members
        /// <summary>
        /// Sets the application used by the item to build its content.
        /// </summary>
        /// <param name="app">the application.</param>
        public void SetApplication(IDisplayApplication app)
        {
            // Replaces the application reference and passes the same application to the data point
            // of every current point, each of which must implement IApplicationDependentItem.
            _appl = app as DisplayApplication;
            foreach (IPoint pt in _points)
            {
                (pt.DataPoint as IApplicationDependentItem).SetApplication(app);
            }
        }
        #endregion
    }
}
