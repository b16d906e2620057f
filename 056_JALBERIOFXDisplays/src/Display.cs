/*
 * Holds what one display model supports, as read from its description. Nearly every member is a
 * plain property, and most have internal setters, so this assembly fills the object in after the
 * constructor and outside code only reads it. A few members work something out: HasButtons,
 * HasLeds and SupportsCapability turn the stored flags and info objects into yes/no answers.
 * GetAvailableTemplates scans a folder of template files and keeps those written for this
 * display's name, and AvailableDisplayableItems flattens the supported point types into one sorted
 * list. UpdateModemFolderSupport trims the folder types, and GetNextIndex reads the number at the
 * end of a generated name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

using JALBERIO.Common;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Templates;
using JALBERIO.Common.Displays.Trends;

using JALBERIO.FX.Displays.Folders;
using JALBERIO.FX.Displays.Points;

namespace JALBERIO.FX.Displays
{
    /// <summary>
    /// A display model at one firmware version, as its description file tells it: the visual area,
    /// the characters, buttons, LEDs, folders, pages, points, accounts, events, trends and
    /// languages it supports. Built by DisplayBuilder.
    /// </summary>
    [Serializable]
    public class Display : IDisplay
    {
        #region Xml descriptor Fields
        /// <summary>
        /// Element and attribute names of the description XML. DISPLAY_NODE is also used to find
        /// the root element of template files, and TEMPLATE_FILE_FILTER is the file pattern
        /// GetAvailableTemplates searches for.
        /// </summary>
        public const string DISPLAY_NODE = "Display";
        public const string A_DISPLAY_NAME = "Name";
        public const string A_DISPLAY_FW_VERSION = "FWVersion";
        public const string A_DISPLAY_DB_VERSION = "DBVersion";
        public const string A_DISPLAY_CATEGORY = "Category";
        public const string A_DISPLAY_FAMILY = "Family";
        public const string A_DISPLAY_MEMORY_SIZE = "MemorySize";
        public const string A_DISPLAY_USABLE_MEMORY_SIZE = "UsableMemorySize";
        public const string A_DISPLAY_MAX_STRING_LENGTH = "MaxStringLength";
        public const string A_DISPLAY_HAS_BUZZER = "HasBuzzer";
        public const string A_DISPLAY_MULTIPLE_BUTTONS = "AllowsMultipleButtons";
        public const string A_DISPLAY_INACTIVE_BUTTONS = "AllowsInactiveButtons";
        public const string A_DISPLAY_PAGE_TO_LED = "AllowsPageToLedAssociation";
        public const string A_DISPLAY_FUNCTION_LINKS = "AllowsFunctionLinks";
        public const string A_DISPLAY_AUTOMATIC_FITTING = "AllowsAutomaticFitting";
        public const string A_DISPLAY_PASSWORDS = "SupportsPasswords";
        public const string A_DISPLAY_ENABLING_CONDITIONS = "SupportsEnablingConditions";
        public const string A_DISPLAY_MENUS = "SupportsMenus";
        public const string A_DISPLAY_EVENTS = "SupportsEvents";
        public const string A_DISPLAY_TRENDS = "SupportsTrends";
        public const string A_DISPLAY_SCHEDULERS = "SupportsSchedulers";
        public const string TEMPLATE_FILE_FILTER = "*.display";
        #endregion

        #region Fields
        /// <summary>
        /// Backing fields for the flat capabilities. DBVersion, MemorySize, SupportsEvents,
        /// SupportsTrends and SupportsSchedulers have public setters; the rest can only be set from
        /// inside this assembly.
        /// </summary>
        private string _name;
        private string _firmwareVersion;
        private string _dbVersion;
        private DisplayCategoryEnum _category;
        private DisplayFamily _family;
        private int _memorySize;
        private int _usableMemorySize;
        private int _maxStringLength;
        private bool _hasBuzzer;
        private bool _allowsMultipleButtons;
        private bool _allowsInactiveButtons;
        private bool _allowsPageToLedAssociation;
        private bool _allowsFunctionLinks;
        private bool _allowsAutomaticFitting;
        private bool _supportsPasswords;
        private bool _supportsEnablingConditions;
        private bool _supportsMenus;
        private bool _supportsEvents;
        private bool _supportsTrends;
        private bool _supportsSchedulers;

        /// <summary>
        /// The info objects are null until they are set. HasButtons, HasLeds and the eFolders
        /// capability check for null, but AvailableDisplayableItems reads _pointsInfo directly, so
        /// it must be set before that property is read.
        /// </summary>
        private IVisualArea _visualArea;
        private ICharactersInfo _charactersInfo;
        private IButtonsInfo _buttonsInfo;
        private ILedsInfo _ledsInfo;
        private IAccountsInfo _accountsInfo;
        private IFoldersInfo _foldersInfo;
        private IPagesInfo _pagesInfo;
        private IEnableConditionsInfo _enableConditionsInfo;
        private IPointsInfo _pointsInfo;
        private IEventsInfo _eventsInfo;
        private ITrendsInfo _trendsInfo;
        private ILanguagesInfo _languagesInfo;
        #endregion

        /// <summary>
        /// Only the name and firmware version are fixed here, and ToString uses both; every other
        /// field keeps its default (null, 0 or false) until it is set.
        /// </summary>
        internal Display(string name, string firmwareVersion)
        {
            _name = name;
            _firmwareVersion = firmwareVersion;
        }

        #region Static

        /// <summary>
        /// The index a generated name ends with ("Folder_3" gives 3, "User12" gives 12); a name
        /// without trailing digits gives 0.
        /// </summary>
        public static int GetNextIndex(string name)
        {
            // Returning early on null or empty keeps the scan below from indexing into a string
            // that isn't there.
            if (String.IsNullOrEmpty(name))
            {
                return 0;
            }
            // Walks back from the end while the character before start is a digit. For "Page_07",
            // start goes from 7 to 5, so Substring(5) is "07" and the index is 7.
            int start = name.Length;
            while (start > 0 && Char.IsDigit(name[start - 1]))
            {
                start--;
            }
            int index = 0;
            if (start < name.Length)
            {
                // A digit run too large for Int32, such as "Item99999999999", makes TryParse fail,
                // and a failed TryParse sets index to 0.
                Int32.TryParse(name.Substring(start), out index);
            }
            return index;
        }

        #endregion

        #region IDisplay Members

        public string Name { get { return _name; } }

        public string FirmwareVersion { get { return _firmwareVersion; } }

        public string DBVersion
        {
            get { return _dbVersion; }
            set { _dbVersion = value; }
        }

        public int MemorySize
        {
            get { return _memorySize; }
            set { _memorySize = value; }
        }

        public int MaxStringLength
        {
            get { return _maxStringLength; }
            internal set { _maxStringLength = value; }
        }

        public int UsableMemorySize
        {
            get { return _usableMemorySize; }
            internal set { _usableMemorySize = value; }
        }

        public bool HasBuzzer
        {
            get { return _hasBuzzer; }
            internal set { _hasBuzzer = value; }
        }

        public IVisualArea VisualArea
        {
            get { return _visualArea; }
            internal set { _visualArea = value; }
        }

        public DisplayCategoryEnum Category
        {
            get { return _category; }
            internal set { _category = value; }
        }

        public DisplayFamily Family
        {
            get { return _family; }
            internal set { _family = value; }
        }

        public bool AllowsMultipleButtons
        {
            get { return _allowsMultipleButtons; }
            internal set { _allowsMultipleButtons = value; }
        }

        public bool AllowsInactiveButtons
        {
            get { return _allowsInactiveButtons; }
            internal set { _allowsInactiveButtons = value; }
        }

        public bool AllowsPageToLedAssociation
        {
            get { return _allowsPageToLedAssociation; }
            internal set { _allowsPageToLedAssociation = value; }
        }

        public bool AllowsFunctionLinks
        {
            get { return _allowsFunctionLinks; }
            internal set { _allowsFunctionLinks = value; }
        }

        /// <summary>
        /// A display has buttons when its description names at least one.
        /// </summary>
        public bool HasButtons
        {
            // Counts only buttons the description actually lists; a null info object and an empty
            // list both give false.
            get { return _buttonsInfo != null && _buttonsInfo.SupportedButtons.Count > 0; }
        }

        public IButtonsInfo ButtonsInfo
        {
            get { return _buttonsInfo; }
            internal set { _buttonsInfo = value; }
        }

        public bool HasLeds
        {
            // Uses the same rule as HasButtons: no LED info, or an empty list of LEDs, gives
            // false.
            get { return _ledsInfo != null && _ledsInfo.SupportedLeds.Count > 0; }
        }

        public ILedsInfo LedsInfo
        {
            get { return _ledsInfo; }
            internal set { _ledsInfo = value; }
        }

        public bool SupportsPasswords
        {
            get { return _supportsPasswords; }
            internal set { _supportsPasswords = value; }
        }

        public IAccountsInfo AccountsInfo
        {
            get { return _accountsInfo; }
            internal set { _accountsInfo = value; }
        }

        public IFoldersInfo FoldersInfo
        {
            get { return _foldersInfo; }
            internal set { _foldersInfo = value; }
        }

        public IPagesInfo PagesInfo
        {
            get { return _pagesInfo; }
            internal set { _pagesInfo = value; }
        }

        public bool SupportsEnablingConditions
        {
            get { return _supportsEnablingConditions; }
            internal set { _supportsEnablingConditions = value; }
        }

        public bool SupportsMenus
        {
            get { return _supportsMenus; }
            internal set { _supportsMenus = value; }
        }

        public IEnableConditionsInfo EnableConditionInfo
        {
            get { return _enableConditionsInfo; }
            internal set { _enableConditionsInfo = value; }
        }

        public IPointsInfo PointsInfo
        {
            get { return _pointsInfo; }
            internal set { _pointsInfo = value; }
        }

        public ICharactersInfo CharactersInfo
        {
            get { return _charactersInfo; }
            internal set { _charactersInfo = value; }
        }

        /// <summary>
        /// Settable: the display application narrows it to what the controller supports.
        /// </summary>
        public bool SupportsEvents
        {
            get { return _supportsEvents; }
            set { _supportsEvents = value; }
        }

        public bool SupportsTrends
        {
            get { return _supportsTrends; }
            set { _supportsTrends = value; }
        }

        public bool SupportsSchedulers
        {
            get { return _supportsSchedulers; }
            set { _supportsSchedulers = value; }
        }

        public IEventsInfo EventsInfo
        {
            get { return _eventsInfo; }
            internal set { _eventsInfo = value; }
        }

        public ITrendsInfo TrendsInfo
        {
            get { return _trendsInfo; }
            internal set { _trendsInfo = value; }
        }

        public ILanguagesInfo LanguagesInfo
        {
            get { return _languagesInfo; }
            internal set { _languagesInfo = value; }
        }

        public IEnumerable<IDisplayApplicationTemplate> GetAvailableTemplates()
        {
            // The folder comes from the shared DBConnections instance, so every display looks in
            // the same templates path.
            return GetAvailableTemplates(DBConnections.GetInstance().DisplayTemplatesPath);
        }

        /// <summary>
        /// The template files (*.display) of the folder written for a display of this name; a
        /// missing folder gives no template.
        /// </summary>
        public IEnumerable<IDisplayApplicationTemplate> GetAvailableTemplates(string path)
        {
            List<IDisplayApplicationTemplate> templates = new List<IDisplayApplicationTemplate>();
            // A null, empty or missing path gives an empty list rather than an exception from
            // Directory.GetFiles.
            if (String.IsNullOrEmpty(path) || !Directory.Exists(path))
            {
                return templates;
            }
            // Each matching file is loaded in full. SelectSingleNode on the document finds the
            // root element only if it is named Display, and the Template element must be a direct
            // child of it.
            foreach (string file in Directory.GetFiles(path, TEMPLATE_FILE_FILTER))
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(file);
                XmlElement displayEl = doc.SelectSingleNode(DISPLAY_NODE) as XmlElement;
                XmlElement templateEl = displayEl != null ? displayEl.SelectSingleNode("Template") as XmlElement : null;
                // A file counts only when it has a Template element and its Display Name attribute
                // equals this display's name exactly; the comparison is ordinal and
                // case-sensitive.
                if (templateEl != null && displayEl.GetAttribute(A_DISPLAY_NAME) == _name)
                {
                    // Each template keeps its file path, so it can be opened later without
                    // searching the folder again.
                    templates.Add(new DisplayApplicationTemplate(templateEl.GetAttribute("Name"), templateEl.GetAttribute("Descriprion"), file));
                }
            }
            return templates;
        }

        /// <summary>
        /// The system items, preferences and date/time types the display offers as points, in
        /// category and menu order.
        /// </summary>
        public IEnumerable<IDisplayItem> AvailableDisplayableItems
        {
            get
            {
                List<IDisplayItem> items = new List<IDisplayItem>();
                // The checks run in order. A system point type adds each of its system items, and
                // a preference type adds each of its preferences. Any other type is added only if
                // it is itself a display item, and types that are none of these add nothing. A
                // type that is both a system point type and a display item therefore adds its
                // items, not itself.
                foreach (IPointType type in _pointsInfo.SupportedPointTypes)
                {
                    if (type is ISystemPointType)
                    {
                        foreach (ISystem system in ((ISystemPointType)type).AvailableSystemItems)
                        {
                            items.Add(system);
                        }
                    }
                    else if (type is IPreferencePointType)
                    {
                        foreach (IPreference preference in ((IPreferencePointType)type).AvailablePreferences)
                        {
                            items.Add(preference);
                        }
                    }
                    else if (type is IDisplayItem)
                    {
                        items.Add((IDisplayItem)type);
                    }
                }
                // List.Sort uses the default comparer, so every item must be comparable; otherwise
                // Sort throws InvalidOperationException.
                items.Sort();
                return items;
            }
        }

        public bool AllowsAutomatingFitting
        {
            get { return _allowsAutomaticFitting; }
            internal set { _allowsAutomaticFitting = value; }
        }

        public bool SupportsCapability(DisplayCapability capability)
        {
            // Pages are always supported. Accounts depend on the password flag. EnableConditions
            // and eEnablingConditions give the same answer, and so do MenuItems and eMenu.
            // eFolders needs folder info with MaxFolders above zero, and any capability not listed
            // gives false.
            switch (capability)
            {
                case DisplayCapability.Buttons:
                    return HasButtons;
                case DisplayCapability.Leds:
                    return HasLeds;
                case DisplayCapability.Pages:
                    return true;
                case DisplayCapability.Trends:
                    return _supportsTrends;
                case DisplayCapability.Events:
                    return _supportsEvents;
                case DisplayCapability.Schedulers:
                    return _supportsSchedulers;
                case DisplayCapability.Accounts:
                    return _supportsPasswords;
                case DisplayCapability.EnableConditions:
                case DisplayCapability.eEnablingConditions:
                    return _supportsEnablingConditions;
                case DisplayCapability.MenuItems:
                case DisplayCapability.eMenu:
                    return _supportsMenus;
                case DisplayCapability.eFolders:
                    return _foldersInfo != null && _foldersInfo.MaxFolders > 0;
            }
            return false;
        }

        #endregion

        /// <summary>
        /// Without a modem on the controller, the modem folder types are no longer offered.
        /// </summary>
        internal void UpdateModemFolderSupport(bool isModemSupported)
        {
            // Removal only goes one way: a later call with true does not bring back folder types
            // that were already removed.
            if (isModemSupported)
            {
                return;
            }
            // The cast to the concrete FoldersInfo reaches its SupportedFolderTypes list, which
            // supports Find and Remove; this step needs _foldersInfo to be a FoldersInfo instance.
            FoldersInfo info = _foldersInfo as FoldersInfo;
            FolderType modem;
            // Find returns the first Modem or ModemSystem type, or null once none is left.
            // Repeating Find and Remove clears both kinds and any duplicates of them.
            while ((modem = info.SupportedFolderTypes.Find(delegate(FolderType ft) { return ft.Id == FolderTypeEnum.Modem || ft.Id == FolderTypeEnum.ModemSystem; })) != null)
            {
                info.SupportedFolderTypes.Remove(modem);
            }
        }

        public override string ToString()
        {
            // Gives the name, a space, the letter v, then the firmware version string, with
            // nothing between v and the version.
            return _name + " v" + _firmwareVersion;
        }
    }
}
