/*
 * Turns a display's XML description in the display base folder into a Display with all of its info
 * objects. Build finds the file from the display name and firmware version, reads the root
 * attributes, and then passes each required child node to a static builder. Node throws
 * DisplayException when a node is missing. GetInt and GetDouble give 0 for an absent attribute and
 * GetBool gives false, but attributes read through Enum.Parse must hold a valid member name.
 * Languages come from a second file in the same folder; their texts look up capabilities read
 * earlier from that file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Xml;

using JALBERIO.Common;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.FX.Displays.Accounts;
using JALBERIO.FX.Displays.Buttons;
using JALBERIO.FX.Displays.Events;
using JALBERIO.FX.Displays.Folders;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.FX.Displays.Leds;
using JALBERIO.FX.Displays.Pages;
using JALBERIO.FX.Displays.Points;
using JALBERIO.FX.Displays.Trends;
using CharacterRange = JALBERIO.FX.Displays.Buttons.CharacterRange;

namespace JALBERIO.FX.Displays
{
    /// <summary>
    /// Reads a display description from the display base folder: &lt;base&gt;\&lt;name&gt;\&lt;name&gt;_&lt;fw&gt;.xml
    /// (root "Display", one node per info with the node and attribute names the info classes
    /// declare) and &lt;base&gt;\&lt;name&gt;\languages.xml (LanguagesInfo.LOCALIZATION_FILE).
    /// </summary>
    internal class DisplayBuilder
    {
        /// <summary>
        /// Attribute name for the maximum point length, declared here rather than on PointsInfo
        /// like the other point attributes; BuildPointsInfo is its only user.
        /// </summary>
        private const string A_POINTSINFO_MAX_POINT_LENGTH = "MaxPointLength";

        /// <summary>
        /// Display base folder, set once by the constructor; every Build call looks for files under
        /// it.
        /// </summary>
        private string _basePath;

        internal DisplayBuilder(string basePath)
        {
            _basePath = basePath;
        }

        /// <summary>
        /// Null when the folder holds no description for this name and firmware.
        /// </summary>
        internal IDisplay Build(string name, string fwVersion)
        {
            // Example: base folder "db", name "ABC" and firmware "1.2" give db\ABC\ABC_1.2.xml,
            // with languages.xml in db\ABC.
            string folder = Path.Combine(_basePath, name);
            string file = Path.Combine(folder, name + "_" + fwVersion + ".xml");
            // Only a missing description file gives null; a malformed file, a missing node or a
            // bad attribute throws instead.
            if (!File.Exists(file))
            {
                return null;
            }
            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            // If the root element is not named Display.DISPLAY_NODE, the cast yields null and the
            // first attribute read below throws.
            XmlElement root = (XmlElement)doc.SelectSingleNode(Display.DISPLAY_NODE);

            Display display = new Display(name, fwVersion);
            display.DBVersion = root.GetAttribute(Display.A_DISPLAY_DB_VERSION);
            // Enum.Parse is case-sensitive and throws on an empty or unknown name, so the category
            // and family attributes are required, unlike the numeric and boolean ones.
            display.Category = (DisplayCategoryEnum)Enum.Parse(typeof(DisplayCategoryEnum), root.GetAttribute(Display.A_DISPLAY_CATEGORY));
            display.Family = (DisplayFamily)Enum.Parse(typeof(DisplayFamily), root.GetAttribute(Display.A_DISPLAY_FAMILY));
            // An absent size or length attribute reads as 0 through GetInt.
            display.MemorySize = GetInt(root, Display.A_DISPLAY_MEMORY_SIZE);
            display.UsableMemorySize = GetInt(root, Display.A_DISPLAY_USABLE_MEMORY_SIZE);
            display.MaxStringLength = GetInt(root, Display.A_DISPLAY_MAX_STRING_LENGTH);
            // Each capability flag is true only for "1" or "true" in any case; an absent attribute
            // leaves the capability off.
            display.HasBuzzer = GetBool(root, Display.A_DISPLAY_HAS_BUZZER);
            display.AllowsMultipleButtons = GetBool(root, Display.A_DISPLAY_MULTIPLE_BUTTONS);
            display.AllowsInactiveButtons = GetBool(root, Display.A_DISPLAY_INACTIVE_BUTTONS);
            display.AllowsPageToLedAssociation = GetBool(root, Display.A_DISPLAY_PAGE_TO_LED);
            display.AllowsFunctionLinks = GetBool(root, Display.A_DISPLAY_FUNCTION_LINKS);
            display.AllowsAutomatingFitting = GetBool(root, Display.A_DISPLAY_AUTOMATIC_FITTING);
            display.SupportsPasswords = GetBool(root, Display.A_DISPLAY_PASSWORDS);
            display.SupportsEnablingConditions = GetBool(root, Display.A_DISPLAY_ENABLING_CONDITIONS);
            display.SupportsMenus = GetBool(root, Display.A_DISPLAY_MENUS);
            display.SupportsEvents = GetBool(root, Display.A_DISPLAY_EVENTS);
            display.SupportsTrends = GetBool(root, Display.A_DISPLAY_TRENDS);
            display.SupportsSchedulers = GetBool(root, Display.A_DISPLAY_SCHEDULERS);

            // The visual area reads two child nodes of the root directly, so it also throws
            // through Node when either is missing.
            display.VisualArea = BuildVisualArea(root);
            // Each info node is required. Node raises DisplayException naming the node, so a
            // description without, for example, an LED section cannot be loaded.
            display.CharactersInfo = BuildCharactersInfo(Node(root, CharactersInfo.CHARACTERSINFO_NODE));
            display.ButtonsInfo = BuildButtonsInfo(Node(root, ButtonsInfo.BUTTONSINFO_NODE));
            display.LedsInfo = BuildLedsInfo(Node(root, LedsInfo.LEDSINFO_NODE));
            display.AccountsInfo = BuildAccountsInfo(Node(root, AccountsInfo.ACCOUNTSINFO_NODE));
            display.FoldersInfo = BuildFoldersInfo(Node(root, FoldersInfo.FOLDERSINFO_NODE));
            display.PagesInfo = BuildPagesInfo(Node(root, PagesInfo.PAGESINFO_NODE));
            // Enable conditions and trends are built inline from two attributes each; a missing
            // attribute gives a limit of 0.
            XmlElement ecEl = Node(root, EnableConditionsInfo.ENABLECONDITIONSINFO_NODE);
            display.EnableConditionInfo = new EnableConditionsInfo(GetInt(ecEl, EnableConditionsInfo.A_ENABLECONDITIONSINFO_MAX_EC),
                                                                   GetInt(ecEl, EnableConditionsInfo.A_ENABLECONDITIONSINFO_MAX_EC_STATES));
            display.PointsInfo = BuildPointsInfo(Node(root, PointsInfo.POINTSINFO_NODE));
            display.EventsInfo = BuildEventsInfo(Node(root, EventsInfo.EVENTSINFO_NODE));
            XmlElement trEl = Node(root, TrendsInfo.TRENDSINFO_NODE);
            display.TrendsInfo = new TrendsInfo(GetInt(trEl, TrendsInfo.A_TRENDSINFO_MAXTRENDS), GetInt(trEl, TrendsInfo.A_TRENDSINFO_MAXLENGTH));
            // The maximum language count comes from the main description, but the texts come from
            // the localization file beside it. XmlDocument.Load throws if that file is missing.
            display.LanguagesInfo = BuildLanguagesInfo(Path.Combine(folder, LanguagesInfo.LOCALIZATION_FILE), GetInt(Node(root, LanguagesInfo.LANGUAGEINFO_NODE), LanguagesInfo.MAX_LANGUAGES));
            return display;
        }

        #region Infos

        private static VisualArea BuildVisualArea(XmlElement root)
        {
            XmlElement hwEl = Node(root, VisualArea.HWVISUALAREA_NODE);
            XmlElement vEl = Node(root, VisualArea.VISUALAREA_NODE);
            // GetSize returns rows then columns, so the hardware size and the virtual size each
            // pass rows first to VisualArea.
            int[] size = GetSize(hwEl.GetAttribute(VisualArea.A_HWVISUALAREA_SIZE));
            int[] vSize = GetSize(vEl.GetAttribute(VisualArea.A_VISUALAREA_VIRTUALSIZE));
            // ColorTranslator.FromHtml accepts "#RRGGBB" values or named colors and throws on text
            // it cannot read.
            return new VisualArea(size[0], size[1], vSize[0], vSize[1],
                                  ColorTranslator.FromHtml(hwEl.GetAttribute(VisualArea.A_HWVISUALAREA_BGCOLOR)),
                                  ColorTranslator.FromHtml(hwEl.GetAttribute(VisualArea.A_HWVISUALAREA_FGCOLOR)));
        }

        private static CharactersInfo BuildCharactersInfo(XmlElement el)
        {
            ObservableSet<ICharacterRange> ranges = new ObservableSet<ICharacterRange>();
            foreach (XmlElement rEl in el.SelectNodes(CharactersInfo.CHARACTERRANGE_NODE))
            {
                // "A-Z" splits into "A" and "Z". A single character "A" with no dash gives one
                // part, and range[0] and range[Length-1] are both "A", so the range holds one
                // character.
                string[] range = rEl.GetAttribute(CharactersInfo.A_CHARACTERRANGE_RANGE).Split('-');
                ranges.Add(new CharacterRange(range[0], range[range.Length - 1]));
            }
            Dictionary<string, string> encodings = new Dictionary<string, string>();
            foreach (XmlElement eEl in el.SelectNodes(CharactersInfo.ENCODING_NODE))
            {
                // Encodings are keyed by their Unicode attribute; a repeated key keeps the last
                // entry's firmware code.
                encodings[eEl.GetAttribute(CharactersInfo.A_ENCODING_UNICODE)] = eEl.GetAttribute(CharactersInfo.A_ENCODING_FirmwareCode);
            }
            return new CharactersInfo(el.GetAttribute(CharactersInfo.A_CHARACTERSINFO_ENCODING), ranges, encodings);
        }

        /// <summary>
        /// Tasks and hardware buttons; each firmware button (Buttons/Button) gives its hardware
        /// button its autorepeat and password settings and, in DefaultAssociation, its default task
        /// (key: the HWButtonID text, "3+7" for a combination).
        /// </summary>
        private static ButtonsInfo BuildButtonsInfo(XmlElement el)
        {
            ObservableSet<ITask> tasks = new ObservableSet<ITask>();
            foreach (XmlElement tEl in el.SelectNodes(ButtonsInfo.TASKS_NODE))
            {
                Task task = new Task(GetInt(tEl, ButtonsInfo.A_TASK_ID), GetInt(tEl, ButtonsInfo.A_TASK_FirmwareCode), GetBool(tEl, ButtonsInfo.A_TASK_IS_FIXED));
                task.Name = tEl.GetAttribute(ButtonsInfo.A_TASK_NAME);
                // The numeric firmware type is cast to TaskTypeEnum with no check that the value
                // is a defined member.
                task.FirmwareTypeCode = (TaskTypeEnum)GetInt(tEl, ButtonsInfo.A_TASK_FWTYPECODE);
                tasks.Add(task);
            }
            ObservableSet<IButton> buttons = new ObservableSet<IButton>();
            foreach (XmlElement bEl in el.SelectNodes(ButtonsInfo.HWBUTTONS_NODE))
            {
                buttons.Add(new Button(GetInt(bEl, ButtonsInfo.A_HWBUTTON_ID), GetInt(bEl, ButtonsInfo.A_HWBUTTON_SCAN_CODE), bEl.GetAttribute(ButtonsInfo.A_HWBUTTON_NAME),
                                       GetInt(bEl, ButtonsInfo.A_HWBUTTON_GROUP), GetInt(bEl, ButtonsInfo.A_HWBUTTON_ICON_ID)));
            }
            // The info has to exist before the firmware buttons are read, because its GetButtons
            // resolves their hardware id text into Button objects.
            ButtonsInfo info = new ButtonsInfo(GetInt(el, ButtonsInfo.A_BUTTONSINFO_MAX_TASK_ONPRESS), GetInt(el, ButtonsInfo.A_BUTTONSINFO_MAX_TASK_ONRELEASE),
                                               GetInt(el, ButtonsInfo.A_BUTTONSINFO_MAX_ITEMS_ON_MULTIPLE_BUTTON), GetInt(el, ButtonsInfo.A_BUTTONSINFO_LOWER_VALIDATION_TIME),
                                               GetInt(el, ButtonsInfo.A_BUTTONSINFO_UPPER_VALIDATION_TIME), GetInt(el, ButtonsInfo.A_BUTTONSINFO_VALIDATION_TIME_DELTA),
                                               tasks, buttons);
            Hashtable associations = new Hashtable();
            foreach (XmlElement fEl in el.SelectNodes(ButtonsInfo.FWBUTTONS_NODE))
            {
                // The id text can name one button ("3") or a combination ("3+7"). GetButtons
                // expands it, and every button in it gets this entry's autorepeat and password
                // flags.
                string hwIds = fEl.GetAttribute(ButtonsInfo.A_FWBUTTON_HWBUTTON_ID);
                foreach (IButton b in info.GetButtons(hwIds))
                {
                    // The cast relies on the set holding only Button objects created in the loop
                    // above. A button named by several firmware entries keeps the flags of the
                    // last one.
                    Button button = (Button)b;
                    button.AllowsAutorepeat = GetBool(fEl, ButtonsInfo.A_FWBUTTON_ALLOW_AUTOREPEAT);
                    button.DefaultAutoRepeat = GetBool(fEl, ButtonsInfo.A_FWBUTTON_DEFAULT_AUTOREPEAT_VALUE);
                    button.AllowsPasswordProtection = GetBool(fEl, ButtonsInfo.A_FWBUTTON_ALLOW_PWD_PROTECTION);
                }
                // The key is the raw id text and the value a boxed int. The parser's BuildButtons
                // unboxes it with (int), so it must stay an int. A repeated id text overwrites the
                // earlier default task.
                associations[hwIds] = GetInt(fEl, ButtonsInfo.A_FWBUTTON_DEFAULT_TASK_ID);
            }
            info.DefaultAssociation = associations;
            return info;
        }

        private static LedsInfo BuildLedsInfo(XmlElement el)
        {
            ObservableSet<IBlinkingMode> modes = new ObservableSet<IBlinkingMode>();
            foreach (XmlElement mEl in el.SelectNodes(LedsInfo.BLINKINGMODE_NODE))
            {
                modes.Add(new BlinkingMode(GetInt(mEl, LedsInfo.A_BLINKINGMODE_ID), mEl.GetAttribute(LedsInfo.A_BLINKINGMODE_DESCRIPTION), GetInt(mEl, LedsInfo.A_BLINKINGMODE_FirmwareCode)));
            }
            ObservableSet<ILed> leds = new ObservableSet<ILed>();
            foreach (XmlElement lEl in el.SelectNodes(LedsInfo.HWLEDS_NODE))
            {
                leds.Add(new Led(GetInt(lEl, LedsInfo.A_HWLED_ID), GetInt(lEl, LedsInfo.A_HWLED_FirmwareCode), lEl.GetAttribute(LedsInfo.A_HWLED_NAME), GetInt(lEl, LedsInfo.A_HWLED_ICON_ID)));
            }
            // The LED limit is read from the LedsInfo node itself, while LEDs and blinking modes
            // come from its child nodes.
            return new LedsInfo(GetInt(el, LedsInfo.A_LEDSINFO_MAX_CONDITIONS), leds, modes);
        }

        private static AccountsInfo BuildAccountsInfo(XmlElement el)
        {
            ObservableSet<ILevel> levels = BuildLevels(el, AccountsInfo.LEVEL_NODE, AccountsInfo.A_LEVEL_ID, AccountsInfo.A_LEVEL_NAME);
            // The password type must be a valid AccountPasswordTypeEnum name, or Enum.Parse
            // throws.
            AccountPasswordTypeEnum pwdType = (AccountPasswordTypeEnum)Enum.Parse(typeof(AccountPasswordTypeEnum), el.GetAttribute(AccountsInfo.A_ACCOUNTSINFO_PASSWORD_TYPE));
            return new AccountsInfo(GetInt(el, AccountsInfo.A_ACCOUNTSINFO_MAX_ACCOUNTS), GetInt(el, AccountsInfo.A_ACCOUNTSINFO_MAX_USERNAME_LENGTH),
                                    GetInt(el, AccountsInfo.A_ACCOUNTSINFO_PASSWORD_LENGTH), pwdType, levels);
        }

        private static EventsInfo BuildEventsInfo(XmlElement el)
        {
            ObservableSet<ILevel> priorities = BuildLevels(el, EventsInfo.PRIORITY_NODE, EventsInfo.A_PRIORITY_ID, EventsInfo.A_PRIORITY_NAME);
            return new EventsInfo(GetInt(el, EventsInfo.A_EVENTSINFO_MAX_EVENTS), GetInt(el, EventsInfo.A_EVENTSINFO_MAX_TEXT_LENGTH),
                                  GetInt(el, EventsInfo.A_EVENTSINFO_MAX_EVENT_TEXT_LENGTH), GetInt(el, EventsInfo.A_EVENTSINFO_MAX_EVENT_STATE_TEXT_LENGTH),
                                  GetBool(el, EventsInfo.A_EVENTSINFO_ALLOWS_VISUALIZATION_MODES), GetBool(el, EventsInfo.A_EVENTSINFO_ALLOWS_PWD_PROTECTION), priorities);
        }

        /// <summary>
        /// Shared by account levels and event priorities, which have the same id-and-name shape and
        /// differ only in node and attribute names.
        /// </summary>
        private static ObservableSet<ILevel> BuildLevels(XmlElement el, string node, string idAttr, string nameAttr)
        {
            ObservableSet<ILevel> levels = new ObservableSet<ILevel>();
            foreach (XmlElement lEl in el.SelectNodes(node))
            {
                levels.Add(new Level(GetInt(lEl, idAttr), lEl.GetAttribute(nameAttr)));
            }
            return levels;
        }

        /// <summary>
        /// Folder types: Type is the FolderTypeEnum member, ID its number when Type is absent.
        /// </summary>
        private static FoldersInfo BuildFoldersInfo(XmlElement el)
        {
            ObservableSet<FolderType> types = new ObservableSet<FolderType>();
            foreach (XmlElement tEl in el.SelectNodes(FoldersInfo.FOLDERTYPE_NODE))
            {
                string typeName = tEl.GetAttribute(FoldersInfo.A_FOLDERTYPE_TYPE);
                // Example: Type "Menu" gives the enum value of that member and keeps "Menu" as the
                // name. With no Type, the ID attribute gives the number and the name stays empty.
                // An unknown Type name throws.
                int id = typeName.Length > 0 ? (int)Enum.Parse(typeof(JALBERIO.Common.Displays.Folders.FolderTypeEnum), typeName) : GetInt(tEl, FoldersInfo.A_FOLDERTYPE_ID);
                types.Add(new FolderType(id, typeName, GetInt(tEl, FoldersInfo.A_FOLDERTYPE_MAX_PAGES), GetBool(tEl, FoldersInfo.A_FOLDERTYPE_ALLOW_INACTIVE_BUTTONS),
                                         GetBool(tEl, FoldersInfo.A_FOLDERTYPE_ALLOW_PWD_PROTECTION), GetBool(tEl, FoldersInfo.A_FOLDERTYPE_ALLOW_EC),
                                         GetInt(tEl, FoldersInfo.A_FOLDERTYPE_DEFAULT_ICONID), GetBool(tEl, FoldersInfo.A_FOLDERTYPE_IS_VIRTUAL),
                                         GetBool(tEl, FoldersInfo.A_FOLDERTYPE_IS_LED_LINKABLE), GetBool(tEl, FoldersInfo.A_FOLDERTYPE_IS_BUTTON_LINKABLE)));
            }
            return new FoldersInfo(GetInt(el, FoldersInfo.A_FOLDERSINFO_MAX_FOLDERS), GetInt(el, FoldersInfo.A_FOLDERSINFO_MAX_MENU_ITEMS),
                                   GetInt(el, FoldersInfo.A_FOLDERSINFO_MAX_MENU_LENGTH), types);
        }

        /// <summary>
        /// Page types: Type is the PageTypeEnum member; a page type is removable unless it is a
        /// system page (Type other than Menu or Standard).
        /// </summary>
        private static PagesInfo BuildPagesInfo(XmlElement el)
        {
            ObservableSet<ITimeout> timeouts = new ObservableSet<ITimeout>();
            ITimeout defaultTimeout = null;
            foreach (XmlElement tEl in el.SelectNodes(PagesInfo.TIMEOUT_NODE))
            {
                Timeout timeout = new Timeout(tEl.GetAttribute(PagesInfo.A_TIMEOUT_DESCRIPTION), GetInt(tEl, PagesInfo.A_TIMEOUT_VALUE), GetBool(tEl, PagesInfo.A_TIMEOUT_ISDEFAULT));
                timeouts.Add(timeout);
                // The first timeout becomes the default until a timeout flagged IsDefault follows,
                // and each later flagged one replaces it. With four timeouts, the second and
                // fourth flagged, the fourth wins. With none flagged the first is used; with no
                // timeouts the default stays null.
                if (timeout.IsDefault || defaultTimeout == null)
                {
                    defaultTimeout = timeout;
                }
            }
            ObservableSet<IState> entryStates = new ObservableSet<IState>();
            foreach (XmlElement sEl in el.SelectNodes(PagesInfo.PAGEENTRYSTATE_NODE))
            {
                entryStates.Add(new PageEntryState(GetInt(sEl, PagesInfo.A_PAGEENTRYSTATE_ID), sEl.GetAttribute(PagesInfo.A_PAGEENTRYSTATE_NAME)));
            }
            ObservableSet<PageType> pageTypes = new ObservableSet<PageType>();
            foreach (XmlElement pEl in el.SelectNodes(PagesInfo.PAGETYPE_NODE))
            {
                string typeName = pEl.GetAttribute(PagesInfo.A_PAGETYPE_TYPE);
                // The page type name is required and must match a PageTypeEnum member, or
                // Enum.Parse throws.
                PageTypeEnum id = (PageTypeEnum)Enum.Parse(typeof(PageTypeEnum), typeName);
                int entryStateId = GetInt(pEl, PagesInfo.A_PAGETYPE_DEFAULT_ENTRYSTATE);
                // The default entry state is matched by its value among the entry states read just
                // above, so those have to be built before the page types.
                IState entryState = entryStates.Find(delegate(IState s) { return s.Value == entryStateId; });
                pageTypes.Add(new PageType(id, GetInt(pEl, PagesInfo.A_PAGETYPE_FirmwareCode), typeName, GetInt(pEl, PagesInfo.A_PAGETYPE_DEFAULT_ICONID), entryState,
                                           id == PageTypeEnum.MENU_PAGE || id == PageTypeEnum.Normal,
                                           GetBool(pEl, PagesInfo.A_PAGETYPE_CAN_LINK_TO_BUTTON), pEl.GetAttribute(PagesInfo.A_PAGETYPE_BUTTON_ASSOCIATION_NAME),
                                           GetBool(pEl, PagesInfo.A_PAGETYPE_CAN_LINK_TO_LED), pEl.GetAttribute(PagesInfo.A_PAGETYPE_LED_ASSOCIATION_NAME)));
            }
            return new PagesInfo(el.GetAttribute(PagesInfo.A_PAGESINFO_VIRTUAL_PAGESIZE), GetBool(el, PagesInfo.A_PAGESINFO_ALLOW_ICONS), GetBool(el, PagesInfo.A_PAGESINFO_ALLOW_IMAGES),
                                 GetInt(el, PagesInfo.A_PAGESINFO_MAX_POINTS_ONROW), GetInt(el, PagesInfo.A_PAGESINFO_MAX_POINTS_ONPAGE), GetBool(el, PagesInfo.A_PAGESINFO_ALLOW_SEPARATORS),
                                 timeouts, pageTypes, entryStates, defaultTimeout);
        }

        /// <summary>
        /// Point types by PointTypeBuilder: ID is the PointTypeEnum number; the extra data each
        /// kind needs sits under its PointType node (conversion functions, preferences, systems,
        /// states, groups, month and day names, formats and separators).
        /// </summary>
        private static PointsInfo BuildPointsInfo(XmlElement el)
        {
            PointTypeBuilder builder = new PointTypeBuilder();
            ObservableSet<IPointType> types = new ObservableSet<IPointType>();
            foreach (XmlElement tEl in el.SelectNodes(PointsInfo.POINTTYPE_NODE))
            {
                // ID is cast to PointTypeEnum to choose which extra data to read. A point type not
                // named in the switch keeps par null.
                int id = GetInt(tEl, PointsInfo.A_POINTTYPE_ID);
                string name = tEl.GetAttribute(PointsInfo.A_POINTTYPE_TYPE);
                int fwCode = GetInt(tEl, PointsInfo.A_POINTTYPE_FirmwareCode);
                object[] par = null;
                switch ((PointTypeEnum)id)
                {
                    case PointTypeEnum.N1:
                    case PointTypeEnum.N2:
                    case PointTypeEnum.N4:
                    case PointTypeEnum.Float:
                        Dictionary<int, int> functions = new Dictionary<int, int>();
                        foreach (XmlElement fEl in tEl.SelectNodes(PointsInfo.CONVERSION_FUNCTION_NODE))
                        {
                            // Conversion function id maps to its firmware code; a repeated id
                            // keeps the last code.
                            functions[GetInt(fEl, PointsInfo.A_CONVERSION_FUNCTION_ID)] = GetInt(fEl, PointsInfo.A_CONVERSION_FUNCTION_FW_CODE);
                        }
                        par = new object[] { functions };
                        break;
                    case PointTypeEnum.Preference:
                        ObservableSet<IPreference> preferences = new ObservableSet<IPreference>();
                        foreach (XmlElement pEl in tEl.SelectNodes(PointsInfo.PREFERENCE_NODE))
                        {
                            ObservableSet<IEnumStatus> statuses = new ObservableSet<IEnumStatus>();
                            foreach (XmlElement sEl in pEl.SelectNodes(PointsInfo.STATE_NODE))
                            {
                                // Each preference carries its own list of states, each with a
                                // name, a code and a text id, read from the STATE_NODE elements
                                // under that preference.
                                statuses.Add(new PreferenceEnumStatus(sEl.GetAttribute(PointsInfo.A_STATE_NAME), GetInt(sEl, PointsInfo.A_STATE_CODE), false, GetInt(sEl, PointsInfo.A_PREFERENCE_STATUS_TEXT_ID)));
                            }
                            preferences.Add(new Preference(GetInt(pEl, PointsInfo.A_PREFERENCE_ID), GetInt(pEl, PointsInfo.A_PREFERENCE_CODE), pEl.GetAttribute(PointsInfo.A_PREFERENCE_NAME),
                                                           GetInt(pEl, PointsInfo.A_PREFERENCE_TEXT_ID), (DisplayItemCategory)GetInt(pEl, PointsInfo.A_PREFERENCE_CATEGORY_ID),
                                                           GetInt(pEl, PointsInfo.A_PREFERENCE_ORDER_IN_MENU), statuses));
                        }
                        par = new object[] { preferences };
                        break;
                    case PointTypeEnum.System:
                        ObservableSet<ISystem> systems = new ObservableSet<ISystem>();
                        foreach (XmlElement sEl in tEl.SelectNodes(PointsInfo.SYSTEM_NODE))
                        {
                            // Minimum and maximum are doubles read in the invariant culture, so
                            // "1.5" parses the same on any machine.
                            systems.Add(new SystemItem(GetInt(sEl, PointsInfo.A_SYSTEM_ID), GetInt(sEl, PointsInfo.A_SYSTEM_CODE), sEl.GetAttribute(PointsInfo.A_SYSTEM_NAME),
                                                       GetInt(sEl, PointsInfo.A_SYSTEM_TEXT_ID), GetDouble(sEl, PointsInfo.A_SYSTEM_MIN), GetDouble(sEl, PointsInfo.A_SYSTEM_MAX),
                                                       (DisplayItemCategory)GetInt(sEl, PointsInfo.A_SYSTEM_CATEGORY_ID), GetInt(sEl, PointsInfo.A_SYSTEM_ORDER_IN_MENU)));
                        }
                        par = new object[] { systems };
                        break;
                    case PointTypeEnum.OnOffScheduler:
                        par = new object[] { BuildStates(tEl, PointsInfo.STATE_NODE) };
                        break;
                    case PointTypeEnum.WeekScheduler:
                        // A week scheduler takes two lists in the same shape, first its states and
                        // then its groups, both built by BuildStates.
                        par = new object[] { BuildStates(tEl, PointsInfo.STATE_NODE), BuildStates(tEl, PointsInfo.GROUP_NODE) };
                        break;
                    case PointTypeEnum.ExceptionDay:
                        // The exception-day type adds month and day names from comma lists on its
                        // own node, each numbered from 1 by BuildNames.
                        par = new object[] { BuildStates(tEl, PointsInfo.STATE_NODE), BuildNames(tEl.GetAttribute(PointsInfo.A_MONTHS_NAME)), BuildNames(tEl.GetAttribute(PointsInfo.A_DAYS_NAME)) };
                        break;
                    case PointTypeEnum.Time:
                    case PointTypeEnum.Date:
                        Dictionary<int, string> formats = new Dictionary<int, string>();
                        foreach (XmlElement fEl in tEl.SelectNodes(PointsInfo.FORMAT_NODE))
                        {
                            // Format code maps to mask and separator code maps to text; a repeated
                            // code keeps the last value.
                            formats[GetInt(fEl, PointsInfo.A_FORMAT_CODE)] = fEl.GetAttribute(PointsInfo.A_FORMAT_MASK);
                        }
                        Dictionary<int, string> separators = new Dictionary<int, string>();
                        foreach (XmlElement sEl in tEl.SelectNodes(PointsInfo.SEPARATOR_NODE))
                        {
                            separators[GetInt(sEl, PointsInfo.A_SEPARATOR_CODE)] = sEl.GetAttribute(PointsInfo.A_SEPARATOR_VALUE);
                        }
                        par = new object[] { formats, separators };
                        break;
                }
                // par carries the lists read for this kind, in the order the switch builds them,
                // and stays null for any other kind.
                types.Add(builder.CreatePointType(id, name, fwCode, par));
            }
            ObservableSet<eMeasureSystem> systemsUoM = new ObservableSet<eMeasureSystem>();
            foreach (XmlElement uEl in el.SelectNodes(PointsInfo.UoM_SYSTEM_NODE))
            {
                // Measure systems keep document order. The parser's AddUoMSystems copies them in
                // that order and makes the first one the primary.
                systemsUoM.Add((eMeasureSystem)GetInt(uEl, PointsInfo.A_UoM_SYSTEM_ID));
            }
            // The maximum point length uses the attribute name declared at the top of this class;
            // the other limits use names from PointsInfo.
            return new PointsInfo(GetInt(el, PointsInfo.A_POINTSINFO_MAX_N1_POINTS), GetInt(el, PointsInfo.A_POINTSINFO_MAX_N2_POINTS), GetInt(el, PointsInfo.A_POINTSINFO_MAX_N4_POINTS),
                                  GetInt(el, PointsInfo.A_POINTSINFO_MAX_FLOATING_POINTS), GetInt(el, PointsInfo.A_POINTSINFO_MAX_ENUM_POINTS), GetInt(el, PointsInfo.A_POINTSINFO_MAX_DATA_SIZE),
                                  GetInt(el, PointsInfo.A_POINTSINFO_MAX_DECIMAL_DIGITS), GetInt(el, A_POINTSINFO_MAX_POINT_LENGTH), GetInt(el, PointsInfo.A_POINTSINFO_STARTING_COLUMN),
                                  GetInt(el, PointsInfo.A_POINTSINFO_STARTING_ROW), GetInt(el, PointsInfo.A_POINTSINFO_MAX_SCHEDULERS_LENGTH), GetInt(el, PointsInfo.A_POINTSINFO_MAX_POINT_VALUE_LENGTH),
                                  GetBool(el, PointsInfo.A_POINTSINFO_CAN_EDIT_UOM_LABEL), types, systemsUoM);
        }

        private static ObservableSet<IEnumStatus> BuildStates(XmlElement el, string node)
        {
            ObservableSet<IEnumStatus> states = new ObservableSet<IEnumStatus>();
            foreach (XmlElement sEl in el.SelectNodes(node))
            {
                // Each state becomes a LogicStatus with its name and code; BuildStates serves the
                // scheduler and exception-day point types.
                states.Add(new LogicStatus(sEl.GetAttribute(PointsInfo.A_STATE_NAME), GetInt(sEl, PointsInfo.A_STATE_CODE)));
            }
            return states;
        }

        /// <summary>
        /// Comma-separated names, numbered from 1 ("Jan,Feb,...").
        /// </summary>
        private static ObservableSet<IEnumStatus> BuildNames(string names)
        {
            ObservableSet<IEnumStatus> states = new ObservableSet<IEnumStatus>();
            string[] parts = names.Split(',');
            for (int i = 0; i < parts.Length; i++)
            {
                // Example: "Jan, Feb" gives "Jan" with value 1 and "Feb" with value 2; spaces
                // around each name are trimmed.
                states.Add(new LogicStatus(parts[i].Trim(), i + 1));
            }
            return states;
        }

        /// <summary>
        /// languages.xml: Localization/Capabilities/Capability and Localization/Languages/Language
        /// with its system and application texts (TextId = the capability).
        /// </summary>
        private static LanguagesInfo BuildLanguagesInfo(string file, int maxLanguages)
        {
            LanguagesInfo info = new LanguagesInfo();
            // MaxLanguages comes from the main description, because the localization file does not
            // hold it.
            info.MaxLanguages = maxLanguages;
            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            // Capabilities are read before any language because GetCapability looks up every
            // text's capability in SupportedCapabilities.
            foreach (XmlElement cEl in doc.SelectNodes(LanguagesInfo.CAPABILITY_NODE))
            {
                info.SupportedCapabilities.Add(new Capability(GetInt(cEl, LanguagesInfo.CAPABILITY_ID), cEl.GetAttribute(LanguagesInfo.CAPABILITY_DESCRIPTION)));
            }
            foreach (XmlElement lEl in doc.SelectNodes(LanguagesInfo.LANGUAGE_NODE))
            {
                bool isMaster = GetBool(lEl, LanguagesInfo.LANGUAGE_ISMASTER);
                Language language = new Language(lEl.GetAttribute(LanguagesInfo.LANGUAGE_ID), lEl.GetAttribute(LanguagesInfo.LANGUAGE_DESCRIPTION), isMaster);
                foreach (XmlElement tEl in lEl.SelectNodes(LanguagesInfo.SYSTEM_TEXT))
                {
                    // A system text takes its id from FWID, its text from an attribute and its
                    // capability from the ID attribute.
                    language.AvailableSystemTexts.Add(new DefaultApplicationText(GetInt(tEl, LanguagesInfo.SYSTEM_TEXT_FWID), tEl.GetAttribute(LanguagesInfo.SYSTEM_TEXT_TEXT),
                                                                                 GetInt(tEl, LanguagesInfo.SYSTEM_TEXT_MAXLENGTH), true, GetCapability(info, GetInt(tEl, LanguagesInfo.SYSTEM_TEXT_ID))));
                }
                foreach (XmlElement tEl in lEl.SelectNodes(LanguagesInfo.APPLICATION_TEXT))
                {
                    // An application text takes its id from ID, its text from the element's inner
                    // text and its capability from TextId, so the two kinds of text are laid out
                    // differently.
                    language.AvailableApplicationTexts.Add(new DefaultApplicationText(GetInt(tEl, LanguagesInfo.APPLICATION_TEXT_ID), tEl.InnerText,
                                                                                      GetInt(tEl, LanguagesInfo.APPLICATION_TEXT_MAXLENGTH), false, GetCapability(info, GetInt(tEl, LanguagesInfo.APPLICATION_TEXT_TEXTID))));
                }
                // Master languages are moved to the front and recorded as the default master. If
                // several are marked master, the last one read is at index 0 and becomes
                // DefaultMasterLanguageId.
                if (isMaster)
                {
                    info.DefaultMasterLanguageId = language.Id;
                    info.SupportedLanguages.Insert(0, language);
                }
                else
                {
                    info.SupportedLanguages.Add(language);
                }
            }
            return info;
        }

        private static ICapability GetCapability(LanguagesInfo info, int id)
        {
            // A linear search; the first capability with a matching id is returned.
            foreach (ICapability capability in info.SupportedCapabilities)
            {
                if (capability.Id == id)
                {
                    return capability;
                }
            }
            // A text that refers to a capability not listed in the file stops the whole display
            // from loading.
            throw new DisplayException("Unknown text capability " + id);
        }

        #endregion

        #region Helpers

        private static XmlElement Node(XmlElement root, string name)
        {
            // The name is an XPath relative to root, so a plain name matches only a direct child
            // element, and the first one when there are several.
            XmlElement el = root.SelectSingleNode(name) as XmlElement;
            if (el == null)
            {
                throw new DisplayException("The display description has no " + name + " node.");
            }
            return el;
        }

        /// <summary>
        /// "4x20" gives 4 rows and 20 columns.
        /// </summary>
        private static int[] GetSize(string size)
        {
            // Example: "4x20" splits into "4" and "20". Text without an 'x' leaves v with one
            // element, and reading v[1] throws; an empty part makes int.Parse throw.
            string[] v = size.Split('x');
            return new int[] { int.Parse(v[0]), int.Parse(v[1]) };
        }

        private static int GetInt(XmlElement el, string attr)
        {
            string value = el.GetAttribute(attr);
            // GetAttribute returns an empty string for an absent attribute, so absent and empty
            // both give 0; any other non-numeric text makes int.Parse throw.
            return value.Length == 0 ? 0 : int.Parse(value, CultureInfo.InvariantCulture);
        }

        private static double GetDouble(XmlElement el, string attr)
        {
            string value = el.GetAttribute(attr);
            // Uses the invariant culture like GetInt, so a point is always the decimal separator.
            return value.Length == 0 ? 0 : double.Parse(value, CultureInfo.InvariantCulture);
        }

        private static bool GetBool(XmlElement el, string attr)
        {
            string value = el.GetAttribute(attr);
            // "1", "true" and "TRUE" give true; "0", "yes" and an absent attribute give false.
            return value == "1" || value.Equals("true", StringComparison.OrdinalIgnoreCase);
        }

        #endregion
    }
}
