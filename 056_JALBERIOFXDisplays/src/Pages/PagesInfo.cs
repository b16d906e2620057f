/*
 * Holds a display's page capabilities. These include the virtual page size, whether icons, images
 * and separators are allowed, per-row and per-page point limits, the supported timeouts, page
 * types and entry states, and the default timeout. The constructor receives values already
 * gathered by its caller and parses only the size string. The sets passed in are stored as given,
 * so the caller and this object share them. Lookup methods scan those sets for a matching id or,
 * for timeouts, the closest value. The public constants hold node paths and attribute names used
 * with this data.
 */
using System;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Displays.Pages
{
    [Serializable]
    public class PagesInfo : IPagesInfo
    {
        /// <summary>
        /// Node name and attribute names for the page capabilities themselves.
        /// </summary>
        public const string PAGESINFO_NODE = "PagesInfo";
        public const string A_PAGESINFO_VIRTUAL_PAGESIZE = "VirtualPageSize";
        public const string A_PAGESINFO_ALLOW_ICONS = "AllowsIcons";
        public const string A_PAGESINFO_ALLOW_IMAGES = "AllowsImages";
        public const string A_PAGESINFO_MAX_POINTS_ONROW = "MaxPointsOnRow";
        public const string A_PAGESINFO_MAX_POINTS_ONPAGE = "MaxPointsOnPage";
        public const string A_PAGESINFO_ALLOW_SEPARATORS = "AllowsSeparators";

        /// <summary>
        /// Node path and attribute names for each timeout entry.
        /// </summary>
        public const string TIMEOUT_NODE = "Timeouts/Timeout";
        public const string A_TIMEOUT_VALUE = "Value";
        public const string A_TIMEOUT_DESCRIPTION = "Description";
        public const string A_TIMEOUT_ISDEFAULT = "IsDefault";

        /// <summary>
        /// Node path and attribute names for each page type entry.
        /// </summary>
        public const string PAGETYPE_NODE = "PageTypes/PageType";
        public const string A_PAGETYPE_ID = "ID";
        public const string A_PAGETYPE_FirmwareCode = "FWCode";
        public const string A_PAGETYPE_TYPE = "Type";
        public const string A_PAGETYPE_DEFAULT_ENTRYSTATE = "DefaultEntryStateID";
        public const string A_PAGETYPE_CAN_LINK_TO_BUTTON = "CanLinkToButton";
        public const string A_PAGETYPE_BUTTON_ASSOCIATION_NAME = "ButtonAssociationName";
        public const string A_PAGETYPE_LED_ASSOCIATION_NAME = "LedAssociationName";
        public const string A_PAGETYPE_CAN_LINK_TO_LED = "CanLinkToLed";
        public const string A_PAGETYPE_DEFAULT_ICONID = "DefaultIconID";

        /// <summary>
        /// Node path and attribute names for each page entry state.
        /// </summary>
        public const string PAGEENTRYSTATE_NODE = "PageEntryStates/PageEntryState";
        public const string A_PAGEENTRYSTATE_ID = "ID";
        public const string A_PAGEENTRYSTATE_NAME = "Name";

        /// <summary>
        /// Element and attribute names for individual pages.
        /// </summary>
        public const string APD_PAGES = "Pages";
        public const string APD_PAGE = "Page";
        public const string APD_PAGE_ID = "Id";
        public const string APD_PAGE_NAME = "Name";
        public const string APD_PAGE_NAME_ID = "MenuNameId";
        public const string APD_PAGE_TYPE = "TypeId";
        public const string APD_PAGE_ENTRY_STATE = "EntryStateId";
        public const string APD_PAGE_TIMEOUT = "TimeOutId";

        private bool _allowsIcons;
        private bool _allowsImages;
        private int _maxPointsOnRow;
        private int _maxPointsOnPage;
        private ITimeout _defaultTimeout;
        private int _virtualRows;
        private int _virtualCols;
        private bool _allowsSeparators;
        /// <summary>
        /// These three sets are the ones handed to the constructor, not copies, so changes made
        /// through either reference are seen by both.
        /// </summary>
        private ObservableSet<ITimeout> _timeouts;
        private ObservableSet<PageType> _supportedPageTypes;
        private ObservableSet<IState> _supportedEntryStates;

        /// <summary>
        /// virtualPageSize is split on a lowercase 'x' into rows then columns, so "4x20" gives 4
        /// rows and 20 columns. The string must contain an 'x', since v[1] is read unconditionally.
        /// Each part goes through XmlUtility.GetDefaultValue with "0" as the default before
        /// int.Parse.
        /// </summary>
        internal PagesInfo(string virtualPageSize, bool allowsIcons, bool allowsImages, int maxPointsOnRow, int maxPointsOnPage, bool allowsSeparators, ObservableSet<ITimeout> timeouts, ObservableSet<PageType> supportedPageTypes, ObservableSet<IState> supportedEntryStates, ITimeout timeout)
        {
            string[] v = virtualPageSize.Split('x');
            _virtualRows = int.Parse(XmlUtility.GetDefaultValue(v[0], "0"));
            _virtualCols = int.Parse(XmlUtility.GetDefaultValue(v[1], "0"));
            _allowsIcons = allowsIcons;
            _allowsImages = allowsImages;
            _maxPointsOnRow = maxPointsOnRow;
            _maxPointsOnPage = maxPointsOnPage;
            _supportedPageTypes = supportedPageTypes;
            _supportedEntryStates = supportedEntryStates;
            _timeouts = timeouts;
            _defaultTimeout = timeout;
            _allowsSeparators = allowsSeparators;
        }

        #region IPagesInfo Members

        public int PageVirtualRows
        {
            get
            {
                return _virtualRows;
            }
        }

        public int PageVirtualCols
        {
            get
            {
                return _virtualCols;
            }
        }

        public int MaxPointsOnRow
        {
            get
            {
                return _maxPointsOnRow;
            }
        }

        public int MaxPointsOnPage
        {
            get
            {
                return _maxPointsOnPage;
            }
        }

        public bool AllowsIcons
        {
            get
            {
                return _allowsIcons;
            }
        }

        public bool AllowsImages
        {
            get
            {
                return _allowsImages;
            }
        }

        public ObservableSet<ITimeout> SupportedTimeouts
        {
            get
            {
                return _timeouts;
            }
        }

        public ObservableSet<PageType> SupportedPageTypes
        {
            get
            {
                return _supportedPageTypes;
            }
        }

        public ObservableSet<IState> SupportedEntryStates
        {
            get
            {
                return _supportedEntryStates;
            }
        }

        /// <summary>
        /// Returns the supported page type whose Id equals the requested enum value, as found by
        /// the set's Find.
        /// </summary>
        public IPageType GetPageType(PageTypeEnum type)
        {
            IPageType r = _supportedPageTypes.Find(delegate(PageType x) { return x.Id == type; });
            return r;
        }

        #endregion

        internal bool AllowsSeparators
        {
            get
            {
                return _allowsSeparators;
            }
        }

        internal ITimeout DefaultTimeout
        {
            get
            {
                return _defaultTimeout;
            }
        }

        /// <summary>
        /// Looks a timeout up by its Id, which for Timeout is its integer value.
        /// </summary>
        internal ITimeout GetTimeout(int id)
        {
            ITimeout r = _timeouts.Find(delegate(ITimeout x) { return x.Id == id; });
            return r;
        }

        /// <summary>
        /// Linear scan for the timeout whose value is closest to the argument. For example, with
        /// timeouts 10, 30 and 60 and value 25, the distances are 15, 5 and 35, so 30 is returned.
        /// The strict less-than keeps the first one met on a tie, so 20 would give 10 if 10 comes
        /// first. An empty set returns null.
        /// </summary>
        internal ITimeout GetNearestTimeout(int value)
        {
            // Starting at decimal.MaxValue makes the first timeout always become the initial best.
            decimal dv = decimal.MaxValue;
            decimal bv = decimal.MaxValue;
            ITimeout bt = null;
            foreach (ITimeout t in _timeouts)
            {
                // Each timeout must also be an INameValueCouple<int, string>, since its value is
                // read through that cast.
                dv = Math.Abs(((INameValueCouple<int, string>)t).Value - value);
                if (dv < bv)
                {
                    bv = dv;
                    bt = t;
                }
            }
            return bt;
        }

        /// <summary>
        /// Matches on the couple's Value, which for PageEntryState is the same number as its Id.
        /// Each state must implement INameValueCouple&lt;int, string&gt; for the cast to succeed.
        /// </summary>
        internal IState GetEntryState(int id)
        {
            IState r = _supportedEntryStates.Find(delegate (IState x) { return ((INameValueCouple<int, string>)x).Value == id; });
            return r;
        }
    }
}
