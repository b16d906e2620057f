/*
 * Turns a Display node of the current application format into a DisplayApplication and back. Parse
 * builds the application on the display that the node's name and firmware version resolve to. It
 * reads languages first, since folders, pages, points, schedulers, trends and events take their
 * names from master-language user texts by id through GetMasterText. Serialize writes those names
 * as text ids and writes the languages last, keeping only user texts still in use. The parse steps
 * share state through _displayEl, and several depend on earlier ones, such as enabling conditions
 * looking up folders by ID.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Common.Displays.Trends;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Xml;

using JALBERIO.FX.Displays.Accounts;
using JALBERIO.FX.Displays.Buttons;
using JALBERIO.FX.Displays.Events;
using JALBERIO.FX.Displays.Folders;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.FX.Displays.Leds;
using JALBERIO.FX.Displays.Pages;
using JALBERIO.FX.Displays.Points;
using JALBERIO.FX.Displays.Schedulers;
using JALBERIO.FX.Displays.Trends;
using JALBERIO.FX.Profiles.Displays;

namespace JALBERIO.FX.Displays
{
    /// <summary>
    /// Reads and writes the current APD format of a display application: a "Display" node with a
    /// SectionFormat attribute, holding the languages, measure systems, accounts, folders with
    /// their pages and points, enabling conditions, buttons, LEDs, schedulers, trends and events.
    /// Buttons are written only where they differ from the display's defaults.
    /// </summary>
    [Serializable()]
    internal class ApdDisplayApplicationParser : DisplayApplicationParser
    {
        #region Fields

        /// <summary>
        /// SerializeHeader writes this as the SectionFormat attribute; this class's Parse doesn't
        /// read it back.
        /// </summary>
        public const string SECTION_FORMAT_VERSION = "1";
        /// <summary>
        /// The display mode again, under the name the format 5 application files read it.
        /// </summary>
        public const string APD_DISPLAY_MODE = "Type";
        public const string APD_UOM_SYSTEMS = "UoMSystems";
        public const string APD_UOM_SYSTEM = "UoMSystem";
        public const string APD_UOM_PRIMARY = "Primary";
        public const string APD_UOM_ID = "Id";
        /// <summary>
        /// Element and attribute names of the events section, used by ParseEvents and
        /// SerializeEvents.
        /// </summary>
        public const string APD_EVENTS = "Events";
        public const string APD_EVENT = "Event";
        public const string APD_EVENT_KEY = "EventKey";
        public const string APD_EVENT_TEXT_ID = "TextId";
        public const string APD_EVENT_ACK_PASSWORD = "AckPassword";
        public const string APD_EVENT_VISIBLE = "IsVisible";
        public const string APD_EVENT_MODE = "DisplayMode";
        public const string APD_EVENT_PWDLEVEL = "PwdLevelId";
        public const string APD_EVENT_PRIORITY = "PriorityId";
        public const string APD_EVENT_STATE = "State";
        public const string APD_EVENT_STATE_VALUE = "Value";
        /// <summary>
        /// Same text as APD_EVENT_TEXT_ID, but read from and written to the State child element.
        /// </summary>
        public const string APD_EVENT_STATE_TEXT_ID = "TextId";

        /// <summary>
        /// Set by Parse right after the languages are read, so it is null before that step.
        /// </summary>
        protected internal IApplicationLanguage _masterLanguage;

        #endregion

        internal ApdDisplayApplicationParser(DisplayControlApplication cntrApp)
            : base(cntrApp)
        {
        }

        #region Parsing

        internal override DisplayApplication Parse(XmlNode displayNode, eDisplayParts parts)
        {
            // Every parse step that takes no element reads this field, so it must be set first. A
            // second Parse on the same instance replaces it.
            _displayEl = (XmlElement)displayNode;
            string displayName = _displayEl.GetAttribute(APD_DISPLAY_NAME);
            string fwVersion = _displayEl.GetAttribute(APD_DISPLAY_FW_VERSION);
            string masterIsoCode = _displayEl.GetAttribute(APD_DISPLAY_MASTER_LANGUAGE);

            // A null from Build and a result that isn't a Display both end in the
            // DisplayException.
            Display display = _dispBuilder.Build(displayName, fwVersion) as Display;
            if (display == null)
            {
                throw new DisplayException("The display file is not present:\n" + displayName);
            }
            DisplayApplication dispAppl = new DisplayApplication(display, masterIsoCode);
            // The folder set's events stay frozen from here to the end of Parse, across every
            // folder and page added below.
            dispAppl.Folders.FreezeEvents();
            dispAppl.SetControlApplication(_cntrApp);
            // Enum.Parse accepts a name or a numeric string, and SerializeHeader writes the
            // number. An absent attribute gives an empty string, which makes Enum.Parse throw.
            dispAppl.ApplicationType = (JALBERIO.Common.Devices.eFXDisplayMode)Enum.Parse(typeof(JALBERIO.Common.Devices.eFXDisplayMode), _displayEl.GetAttribute(APD_DISPLAY_TYPE));

            ParseLanguages(dispAppl);
            _masterLanguage = dispAppl.Languages.GetMasterLanguage();
            // The display defaults are added first so that UpdateSystemTexts can overwrite them
            // with the versions held in the file.
            AddDefaultSystemTexts(dispAppl);
            UpdateSystemTexts(dispAppl);
            ParseUoMSystems(dispAppl);
            ParseAccounts(dispAppl);
            // Folders must exist before ParseEnableConditions, which finds each condition's folder
            // by its ID.
            ParseFolders(dispAppl);
            ParseEnableConditions(dispAppl);
            ParseButtons(dispAppl);
            SortApplicationButtons(dispAppl);
            ParseLeds(dispAppl);
            AddApplicationTexts(dispAppl);
            AddUoMSystems(dispAppl);
            // The optional sections below only adjust schedulers, trends and events they find
            // already in the application. Entries of the file with no match are skipped.
            Update(dispAppl, _cntrApp, parts);
            // parts is a flag combination; Schedulers|Events, for example, reads schedulers and
            // events and skips trends.
            if ((parts & eDisplayParts.Schedulers) == eDisplayParts.Schedulers)
            {
                ParseSchedulers(dispAppl);
            }
            if ((parts & eDisplayParts.Trends) == eDisplayParts.Trends)
            {
                ParseTrends(dispAppl);
            }
            if ((parts & eDisplayParts.Events) == eDisplayParts.Events)
            {
                ParseEvents(dispAppl);
            }
            // Runs after all points and optional sections are in place, just before the folder
            // events are released.
            UpdateUoMPreference(dispAppl);
            dispAppl.Folders.UnFreezeEvents();
            return dispAppl;
        }

        #region Languages

        /// <summary>
        /// Uses _displayEl, so it is valid only once Parse has set that field.
        /// </summary>
        internal void ParseLanguages(DisplayApplication dispAppl)
        {
            ParseLanguages(_displayEl, dispAppl);
        }

        /// <summary>
        /// Languages the application lacks are added; their user texts keep their ids (texts of
        /// the display, with CapId and SwId, stay tied to their default text). Occurrences are
        /// counted again as the items that use the texts are read.
        /// </summary>
        internal void ParseLanguages(XmlElement displayEl, DisplayApplication dispAppl)
        {
            ApplicationLanguageSet languages = dispAppl.Languages as ApplicationLanguageSet;
            LanguagesInfo info = dispAppl.Display.LanguagesInfo as LanguagesInfo;
            XmlNode languagesNode = displayEl.SelectSingleNode(ApplicationLanguageSet.APD_LANGUAGES);
            // With no languages node the method returns before SetNextUserTextID, so the next
            // user-text id keeps its earlier value.
            if (languagesNode == null)
            {
                return;
            }
            // One maximum is taken over the user texts of every language. Ids 3, 7 and 12, for
            // example, make 13 the next free id.
            int maxId = 0;
            foreach (XmlElement langEl in languagesNode.SelectNodes(ApplicationLanguageSet.APD_LANGUAGE))
            {
                string id = langEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_ID);
                // From here on the code uses the id AddLanguage returns, not necessarily the one
                // in the file.
                if (!languages.ContainsLanguage(id))
                {
                    id = languages.AddLanguage(id, langEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_DESCR), languages.GetMasterLanguage(), false);
                }
                ApplicationLanguage lang = (ApplicationLanguage)languages[id];
                XmlNode textsNode = langEl.SelectSingleNode(ApplicationLanguageSet.APD_LANGUAGE_USERTEXTS);
                if (textsNode == null)
                {
                    continue;
                }
                foreach (XmlElement textEl in textsNode.SelectNodes(ApplicationLanguageSet.APD_LANGUAGE_USERTEXT))
                {
                    int textId = int.Parse(textEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_USERTEXT_ID));
                    string text = textEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_TEXT);
                    maxId = Math.Max(maxId, textId);
                    // A text already present with this id keeps its object and only takes the new
                    // text.
                    UserText existing = lang.GetUserText(textId);
                    if (existing != null)
                    {
                        existing.Text = text;
                        continue;
                    }
                    IUserText userText = null;
                    // A text carrying a capability is tied to a display default text and must then
                    // also carry SwId, or int.Parse throws. If the display has no such default, it
                    // falls back to a plain user text below.
                    if (textEl.HasAttribute(ApplicationLanguageSet.APD_LANGUAGE_TEXT_CAPABILITY))
                    {
                        DefaultApplicationText defText = info.GetDefaultApplicationText(id, int.Parse(textEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_TEXT_CAPABILITY)),
                                                                                        int.Parse(textEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_TEXT_SwId)));
                        if (defText != null)
                        {
                            userText = new ApplicationSystemText(defText, false);
                            userText.Text = text;
                        }
                    }
                    if (userText == null)
                    {
                        userText = new UserText(text, dispAppl.Display.MaxStringLength, 0);
                    }
                    lang.AddUserText(textId, userText);
                }
            }
            // New user texts are numbered after the highest id read in any language.
            dispAppl.SetNextUserTextID(maxId + 1);
        }

        internal void UpdateSystemTexts(DisplayApplication dispAppl)
        {
            UpdateSystemTexts(_displayEl, dispAppl);
        }

        /// <summary>
        /// The system texts the file holds replace the display's defaults in each language.
        /// </summary>
        internal void UpdateSystemTexts(XmlElement displayEl, DisplayApplication dispAppl)
        {
            // Same source as ParseLanguages, so languages added there are found here by the same
            // ids.
            XmlNode languagesNode = displayEl.SelectSingleNode(ApplicationLanguageSet.APD_LANGUAGES);
            if (languagesNode == null)
            {
                return;
            }
            foreach (XmlElement langEl in languagesNode.SelectNodes(ApplicationLanguageSet.APD_LANGUAGE))
            {
                string id = langEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_ID);
                ApplicationLanguage lang = dispAppl.Languages[id] as ApplicationLanguage;
                // A language id the application doesn't know is skipped.
                if (lang == null)
                {
                    continue;
                }
                foreach (XmlElement textEl in langEl.SelectNodes(ApplicationLanguageSet.APD_LANGUAGE_SYSTEMTEXTS + "/" + ApplicationLanguageSet.APD_LANGUAGE_SYSTEMTEXT))
                {
                    // System texts without a capability attribute are ignored.
                    if (textEl.HasAttribute(ApplicationLanguageSet.APD_LANGUAGE_TEXT_CAPABILITY))
                    {
                        UpdateSystemText(lang, int.Parse(textEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_TEXT_CAPABILITY)),
                                         int.Parse(textEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_TEXT_FWId)),
                                         textEl.GetAttribute(ApplicationLanguageSet.APD_LANGUAGE_TEXT));
                    }
                }
            }
        }

        /// <summary>
        /// Every language counts the uses of a user text as the master does.
        /// </summary>
        internal void UpdateTextsOccurences(DisplayApplication dispAppl)
        {
            // Only ids present in the master are visited, and a text missing from either language
            // is skipped. If master text 5 is used 3 times, for example, text 5 in every other
            // language gets 3 too.
            ApplicationLanguage master = dispAppl.Languages.GetMasterLanguage() as ApplicationLanguage;
            foreach (ApplicationLanguage lang in dispAppl.Languages)
            {
                if (lang == master)
                {
                    continue;
                }
                foreach (int id in master.UserTextsKeys)
                {
                    UserText masterText = master.GetUserText(id);
                    UserText text = lang.GetUserText(id);
                    if (masterText != null && text != null)
                    {
                        text.Occurencies = masterText.Occurencies;
                    }
                }
            }
        }

        /// <summary>
        /// Ids of 0 or below give null without a lookup. Callers default absent attributes to "0",
        /// so a missing id falls through to their own fallback, such as the plain name.
        /// </summary>
        private string GetMasterText(DisplayApplication dispAppl, int textId)
        {
            IUserText text = textId > 0 ? ((ApplicationLanguage)dispAppl.Languages.GetMasterLanguage()).GetUserText(textId) : null;
            return text != null ? text.Text : null;
        }

        #endregion

        #region UoM and accounts

        internal void ParseUoMSystems(DisplayApplication dispAppl)
        {
            XmlElement systemsEl = _displayEl.SelectSingleNode(APD_UOM_SYSTEMS) as XmlElement;
            if (systemsEl == null)
            {
                return;
            }
            // Each listed system id is cast to eMeasureSystem and added in file order.
            foreach (XmlElement sysEl in systemsEl.SelectNodes(APD_UOM_SYSTEM))
            {
                dispAppl.SelectedUoMSystems.Add((eMeasureSystem)int.Parse(sysEl.GetAttribute(APD_UOM_ID)));
            }
            // Primary is optional here; without it the application keeps the primary system it
            // already had.
            if (systemsEl.HasAttribute(APD_UOM_PRIMARY))
            {
                dispAppl.Primary = (eMeasureSystem)int.Parse(systemsEl.GetAttribute(APD_UOM_PRIMARY));
            }
        }

        internal void ParseAccounts(DisplayApplication dispAppl)
        {
            XmlNode accountsNode = _displayEl.SelectSingleNode(AccountsInfo.APD_ACCOUNTS);
            if (accountsNode == null)
            {
                return;
            }
            foreach (XmlElement accEl in accountsNode.SelectNodes(AccountsInfo.APD_ACCOUNT))
            {
                // The level comes from the display's AccountsInfo, so an id the display lacks
                // leaves the account with a null level.
                ILevel level = dispAppl.Display.AccountsInfo.GetLevel(int.Parse(accEl.GetAttribute(AccountsInfo.APD_ACCOUNT_LEVEL)));
                Account account = new Account(accEl.GetAttribute(AccountsInfo.APD_ACCOUNT_NAME), accEl.GetAttribute(AccountsInfo.APD_ACCOUNT_USERNAME),
                                              accEl.GetAttribute(AccountsInfo.APD_ACCOUNT_PASSWORD), level, dispAppl);
                // The same handler AccountsBuilder attaches, so level changes of read accounts
                // reach the application as those of new ones do.
                account.PasswordLevelChanged += new EventHandler<JALBERIO.Utilities.Collections.NotifyCollectionEventArgs>(dispAppl.acc_PasswordLevelChanged);
                dispAppl.Accounts.Add(account);
            }
        }

        #endregion

        #region Folders, pages and points

        /// <summary>
        /// Folders of a virtual (system) type are built again by the folder builder; the others
        /// are read with their pages and points.
        /// </summary>
        internal void ParseFolders(DisplayApplication dispAppl)
        {
            XmlNode foldersNode = _displayEl.SelectSingleNode(FoldersInfo.APD_FOLDERS);
            if (foldersNode == null)
            {
                return;
            }
            FolderBuilder builder = (FolderBuilder)dispAppl.BuildersPool.GetBuilder<IFolderBuilder>();
            // The highest numeric folder id seen, used below to set the next free folder id.
            int maxFolderId = 0;
            foreach (XmlElement folderEl in foldersNode.SelectNodes(FoldersInfo.APD_FOLDER))
            {
                FolderTypeEnum typeId = (FolderTypeEnum)int.Parse(folderEl.GetAttribute(FoldersInfo.APD_FOLDER_TYPE));
                IFolderType type = dispAppl.Display.FoldersInfo.GetFolderType(typeId);
                // A folder type the display doesn't know drops the folder without error.
                if (type == null)
                {
                    continue;
                }
                string id = folderEl.GetAttribute(FoldersInfo.APD_FOLDER_ID);
                int number;
                // The id is parsed after its first character. Ids with numeric parts 3 and 9, for
                // example, make 10 the next folder id. An id whose remainder isn't a number is
                // still kept but doesn't count.
                if (int.TryParse(id.Substring(1), out number) && number > maxFolderId)
                {
                    maxFolderId = number;
                }
                ILevel level = dispAppl.Display.AccountsInfo.GetLevel(int.Parse(folderEl.GetAttribute(FoldersInfo.APD_FOLDER_PASSWORD_LEVEL)));
                bool visible = bool.Parse(folderEl.GetAttribute(FoldersInfo.APD_FOLDER_MENU_VISIBLE));
                string name = folderEl.GetAttribute(FoldersInfo.APD_FOLDER_NAME);
                // The menu name is a master user text by id. It falls back to the folder's Name
                // when the attribute is absent or the text isn't found.
                string menuName = GetMasterText(dispAppl, int.Parse(XmlUtility.GetDefaultValue(folderEl.GetAttribute(FoldersInfo.APD_FOLDER_MENU_NAME), "0"))) ?? name;

                Folder folder;
                // Virtual folders come from the builder, so the file's name and menu name are not
                // used for them. Only visibility, ID, password level and order are applied.
                if (type.IsVirtual)
                {
                    folder = (Folder)builder.CreateSystemFolder(typeId);
                    if (folder == null)
                    {
                        // Such a folder is skipped, but its id has already counted towards the
                        // next folder id.
                        continue;
                    }
                    folder.IsVisibleInMenu = visible;
                }
                else
                {
                    folder = new Folder(name, menuName, type, visible, level, dispAppl);
                }
                folder.ID = id;
                folder.PasswordLevel = level;
                folder.OrderInMenu = int.Parse(XmlUtility.GetDefaultValue(folderEl.GetAttribute(FoldersInfo.APD_FOLDER_ORDER), "0"));
                // Guards against adding the same folder object to the set twice.
                if (!dispAppl.Folders.Contains(folder))
                {
                    dispAppl.Folders.Add(folder);
                }
                // A "+"-joined list of button ids, as AddFolderInactiveButtons writes it, such as
                // "2+5".
                string inactive = folderEl.GetAttribute(FoldersInfo.APD_FOLDER_INACTIVEBUTTONS);
                if (inactive.Length > 0)
                {
                    folder.SetInactiveBtns(((ButtonsInfo)dispAppl.Display.ButtonsInfo).GetButtons(inactive));
                }
                // Virtual folders have no pages in the file, matching SerializeFolders.
                if (!type.IsVirtual)
                {
                    ParsePages(dispAppl, builder, folder, folderEl);
                }
            }
            dispAppl.SetNextFolderID(maxFolderId + 1);
            // Folders are sorted once, after all of them have been added.
            SortFolders(dispAppl.Folders);
        }

        private void ParsePages(DisplayApplication dispAppl, FolderBuilder builder, Folder folder, XmlElement folderEl)
        {
            PagesInfo pagesInfo = (PagesInfo)dispAppl.Display.PagesInfo;
            int maxPageId = 0;
            // The page set of this folder stays frozen while its pages and their points are read.
            folder.Pages.FreezeEvents();
            foreach (XmlElement pageEl in folderEl.SelectNodes(PagesInfo.APD_PAGES + "/" + PagesInfo.APD_PAGE))
            {
                IPageType pageType = pagesInfo.GetPageType((PageTypeEnum)int.Parse(pageEl.GetAttribute(PagesInfo.APD_PAGE_TYPE)));
                if (pageType == null)
                {
                    continue;
                }
                // The writer stores -1 for no entry state; that value, or any value the display
                // doesn't know, falls back to the page type's default state.
                IState entryState = pagesInfo.GetEntryState(int.Parse(XmlUtility.GetDefaultValue(pageEl.GetAttribute(PagesInfo.APD_PAGE_ENTRY_STATE), "-1"))) ?? pageType.DefaultEntryState;
                // A stored timeout the display lacks is mapped to its nearest supported one; an
                // absent attribute counts as 0.
                ITimeout timeout = pagesInfo.GetNearestTimeout(int.Parse(XmlUtility.GetDefaultValue(pageEl.GetAttribute(PagesInfo.APD_PAGE_TIMEOUT), "0")));
                // The name is a master user text when one is referenced, else the page's plain
                // Name attribute.
                string name = GetMasterText(dispAppl, int.Parse(XmlUtility.GetDefaultValue(pageEl.GetAttribute(PagesInfo.APD_PAGE_NAME_ID), "0")))
                              ?? pageEl.GetAttribute(PagesInfo.APD_PAGE_NAME);
                Page page = builder.CreatePage(name, pageType, entryState, timeout);
                page.ID = pageEl.GetAttribute(PagesInfo.APD_PAGE_ID);
                int number;
                // Page ids use the same numbering as folder ids, but the next page id is kept per
                // folder.
                if (int.TryParse(page.ID.Substring(1), out number) && number > maxPageId)
                {
                    maxPageId = number;
                }
                // The page is tied to its folder and added before its points are read.
                page.SetFolder(folder);
                folder.Pages.Add(page);
                ParsePoints(dispAppl, page, pageEl);
            }
            folder.SetNextPageID(maxPageId + 1);
            folder.Pages.UnFreezeEvents();
        }

        private void ParsePoints(DisplayApplication dispApp, Page page, XmlElement pageEl)
        {
            PointsInfo pointsInfo = (PointsInfo)dispApp.Display.PointsInfo;
            foreach (XmlElement pointEl in pageEl.SelectNodes(PointsInfo.APD_POINTS + "/" + PointsInfo.APD_POINT))
            {
                IPointType pointType = pointsInfo.GetPointType((PointTypeEnum)int.Parse(pointEl.GetAttribute(PointsInfo.APD_POINT_TYPE)));
                XmlElement dpEl = pointEl.SelectSingleNode(PointsInfo.APD_DATAPOINT) as XmlElement;
                // Points of an unknown type or without a data-point element are skipped.
                if (pointType == null || dpEl == null)
                {
                    continue;
                }
                // The point's own location comes from its name label element.
                Location location = GetLocation(pointEl, PointsInfo.APD_POINT_NAME);
                InfoPoint point;
                // Numeric and enum points resolve a control-application item, while the other
                // kinds are built from display data.
                if (PointsInfo.IsNumericPoint(pointType.Id))
                {
                    point = ParseNumericPoint(dispApp, pointType, location, pointEl, dpEl);
                }
                else if (pointType.Id == PointTypeEnum.Enum)
                {
                    point = ParseEnumPoint(dispApp, pointType, location, dpEl);
                }
                else
                {
                    point = ParseOtherPoint(dispApp, pointType, location, dpEl);
                }
                if (point == null)
                {
                    continue;
                }
                // The label renames the data point for every type except Text, whose label already
                // became its text when the point was created.
                string label = GetMasterText(dispApp, int.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_LABEL), "0")));
                if (label != null && pointType.Id != PointTypeEnum.Text)
                {
                    ((DataPoint)point.DataPoint).SetName(label);
                }
                point.MoveTo(location);
                XmlElement valueEl = pointEl.SelectSingleNode(PointsInfo.APD_POINT_VALUE) as XmlElement;
                // Value and UoM label positions are applied only when their elements are present;
                // otherwise they keep what the builder gave them.
                if (valueEl != null)
                {
                    ((LocalizedLabel)point.PointValueLabel).CurrentLocation = GetLocation(pointEl, PointsInfo.APD_POINT_VALUE);
                }
                if (point is NumericPoint && pointEl.SelectSingleNode(PointsInfo.APD_POINT_UOM) != null)
                {
                    ((LocalizedLabel)((NumericPoint)point).UoMLabel).CurrentLocation = GetLocation(pointEl, PointsInfo.APD_POINT_UOM);
                }
                page.Points.Add(point);
            }
        }

        /// <summary>
        /// Location of the child element named node. The child must exist.
        /// </summary>
        private static Location GetLocation(XmlElement pointEl, string node)
        {
            XmlElement el = pointEl.SelectSingleNode(node) as XmlElement;
            return new Location(el.GetAttribute(PointsInfo.APD_POINT_NAME_LOCATION));
        }

        /// <summary>
        /// A numeric point on its control-application item, with the representations, validity
        /// and invalid-value settings the file holds; an item the control application no longer
        /// has gives no point.
        /// </summary>
        protected internal virtual InfoPoint ParseNumericPoint(DisplayApplication dispApp, IPointType pointType,
            Location pointLocation, XmlElement pointEl, XmlElement dpEl)
        {
            // The control application may no longer hold the item, in which case the point is
            // dropped.
            IApplicationItem refItem = _cntrApp.GetItemFromKey(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_APPITEMID));
            if (refItem == null)
            {
                return null;
            }
            IPointsBuilder pb = dispApp.BuildersPool.GetBuilder<IPointsBuilder>();
            InfoPoint ip = (InfoPoint)pb.CreatePoint(pointLocation, refItem);
            if (ip == null)
            {
                return null;
            }
            NumericDataPoint ndp = (NumericDataPoint)ip.DataPoint;
            // Absent attributes mean not read-only, level id 0 and no sending of invalid values.
            ndp.ReadOnly = bool.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_READONLY), "false"));
            ndp.PasswordLevel = dispApp.Display.AccountsInfo.GetLevel(int.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_PWDLEVEL), "0")));
            ndp.SendInvalid = bool.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_SEND_INVALID), "false"));
            string invalid = GetMasterText(dispApp, int.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_INVALIDLABEL), "0")));
            if (invalid != null)
            {
                ndp.InvalidLabel = invalid;
            }
            if (dpEl.HasAttribute(PointsInfo.APD_DATAPOINT_DATASIZE))
            {
                // Without DataSize the point keeps the size its builder gave it.
                ndp.DataSize = int.Parse(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_DATASIZE));
            }
            foreach (XmlElement repEl in dpEl.SelectNodes(PointsInfo.APD_DATAPOINT_REPRESENTATIONS + "/" + PointsInfo.APD_DATAPOINT_REPRESENTATION))
            {
                // The system is parsed with Enum.Parse, so a name or a number is accepted, unlike
                // the plain int ids elsewhere.
                eMeasureSystem system = (eMeasureSystem)Enum.Parse(typeof(eMeasureSystem), repEl.GetAttribute(PointsInfo.APD_DATAPOINT_UOM_SYSTEM));
                // Representations are matched by measure system. A system the point doesn't have
                // is ignored, and every representation of that system is updated.
                foreach (INumericRepresentation nr in ndp.Representations)
                {
                    if (nr.UoMSystem == system)
                    {
                        nr.DecimalDigits = int.Parse(repEl.GetAttribute(PointsInfo.APD_DATAPOINT_DECIMAL_DIGITS));
                        nr.IsSelected = bool.Parse(repEl.GetAttribute(PointsInfo.APD_DATAPOINT_REPRESENTATION_SELECTED));
                        string uom = GetMasterText(dispApp, int.Parse(XmlUtility.GetDefaultValue(repEl.GetAttribute(PointsInfo.APD_DATAPOINT_UOM_LABEL), "0")));
                        if (uom != null)
                        {
                            nr.UoMLabel = uom;
                        }
                    }
                }
            }
            // The range is set only when both bounds are present, and the invariant culture means
            // a value such as 0.5 must be written with a dot.
            if (dpEl.HasAttribute(PointsInfo.APD_DATAPOINT_MIN) && dpEl.HasAttribute(PointsInfo.APD_DATAPOINT_MAX))
            {
                ndp.SetValidityRange(double.Parse(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_MIN), CultureInfo.InvariantCulture),
                                     double.Parse(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_MAX), CultureInfo.InvariantCulture));
            }
            return ip;
        }

        /// <summary>
        /// An enum point on its control-application item: the states the file lists are the
        /// selected ones, with their texts.
        /// </summary>
        protected internal virtual InfoPoint ParseEnumPoint(DisplayApplication dispApp, IPointType pointType,
            Location pointLocation, XmlElement dpEl)
        {
            IApplicationItem refItem = _cntrApp.GetItemFromKey(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_APPITEMID));
            if (refItem == null)
            {
                return null;
            }
            IPointsBuilder pb = dispApp.BuildersPool.GetBuilder<IPointsBuilder>();
            InfoPoint ip = (InfoPoint)pb.CreatePoint(pointLocation, refItem);
            if (ip == null)
            {
                return null;
            }
            EnumDataPoint edp = (EnumDataPoint)ip.DataPoint;
            edp.ReadOnly = bool.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_READONLY), "false"));
            edp.PasswordLevel = dispApp.Display.AccountsInfo.GetLevel(int.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_PWDLEVEL), "0")));
            // Marks which of the item's states the file lists, and renames them.
            ParseStates(dispApp, edp.EnumStatuses, dpEl);
            return ip;
        }

        /// <summary>
        /// Selection is rebuilt from the file for every status. With statuses 0, 1 and 2 and only 1
        /// listed, for example, 1 is selected and 0 and 2 are deselected.
        /// </summary>
        private void ParseStates(DisplayApplication dispApp, ObservableSet<IEnumStatus> statuses, XmlElement dpEl)
        {
            XmlNodeList stateEls = dpEl.SelectNodes(PointsInfo.APD_DATAPOINT_STATUSES + "/" + PointsInfo.APD_DATAPOINT_STATUS);
            foreach (IEnumStatus status in statuses)
            {
                XmlElement stateEl = null;
                foreach (XmlElement el in stateEls)
                {
                    // The status element's id is compared with each status's Value; the first
                    // matching element wins.
                    if (int.Parse(el.GetAttribute(PointsInfo.APD_DATAPOINT_STATUS_ID)) == status.Value)
                    {
                        stateEl = el;
                        break;
                    }
                }
                status.IsSelected = stateEl != null;
                if (stateEl != null)
                {
                    // A state whose text id resolves to nothing keeps its current name.
                    string name = GetMasterText(dispApp, int.Parse(XmlUtility.GetDefaultValue(stateEl.GetAttribute(PointsInfo.APD_DATAPOINT_STATUS_NAME), "0")));
                    if (name != null)
                    {
                        ((LogicStatus)status).Name = name;
                    }
                }
            }
        }

        /// <summary>
        /// Text, system and preference points; other kinds are not kept by this format.
        /// </summary>
        private InfoPoint ParseOtherPoint(DisplayApplication dispApp, IPointType pointType, Location pointLocation, XmlElement dpEl)
        {
            IPointsBuilder pb = dispApp.BuildersPool.GetBuilder<IPointsBuilder>();
            InfoPoint ip = null;
            // The level is read once but is used only by system and preference points.
            ILevel level = dispApp.Display.AccountsInfo.GetLevel(int.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_PWDLEVEL), "0")));
            switch (pointType.Id)
            {
                case PointTypeEnum.Text:
                    // A text point with no resolvable label starts with an empty text.
                    string label = GetMasterText(dispApp, int.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_LABEL), "0"))) ?? "";
                    ip = (InfoPoint)pb.CreatePoint(pointLocation, label);
                    TextDataPoint tdp = (TextDataPoint)ip.DataPoint;
                    tdp.PlaceHolderKey = dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_OBJECT_KEY);
                    break;
                case PointTypeEnum.System:
                    ISystem system = ((SystemPointType)pointType).GetSystem(int.Parse(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_SYSTEMID)));
                    if (system == null)
                    {
                        return null;
                    }
                    ip = (InfoPoint)pb.CreatePoint(pointLocation, system);
                    SystemDataPoint sdp = (SystemDataPoint)ip.DataPoint;
                    sdp.PasswordLevel = level;
                    // Unlike numeric points, Min and Max are read without a presence check, so
                    // both must be in the file.
                    sdp.Min = double.Parse(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_MIN), CultureInfo.InvariantCulture);
                    sdp.Max = double.Parse(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_MAX), CultureInfo.InvariantCulture);
                    break;
                case PointTypeEnum.Preference:
                    // A preference id the point type doesn't know drops the point.
                    IPreference preference = ((PreferencePointType)pointType).GetPreference(int.Parse(dpEl.GetAttribute(PointsInfo.APD_DATAPOINT_PREFERENCEID)));
                    if (preference == null)
                    {
                        return null;
                    }
                    ip = (InfoPoint)pb.CreatePoint(pointLocation, preference);
                    PreferenceDataPoint pdp = (PreferenceDataPoint)ip.DataPoint;
                    pdp.PasswordLevel = level;
                    // Preference points reuse ParseStates on their renamed statuses.
                    ParseStates(dispApp, pdp.RenamedStatuses, dpEl);
                    break;
            }
            // Any other point type leaves ip null, which makes ParsePoints skip it.
            return ip;
        }

        #endregion

        #region Enabling conditions, buttons, leds

        private void ParseEnableConditions(DisplayApplication dispAppl)
        {
            XmlNode condsNode = _displayEl.SelectSingleNode(EnableConditionsInfo.APD_ENABLING_CONDITIONS);
            if (condsNode == null)
            {
                return;
            }
            IEnableConditionBuilder builder = dispAppl.BuildersPool.GetBuilder<IEnableConditionBuilder>();
            foreach (XmlElement condEl in condsNode.SelectNodes(EnableConditionsInfo.APD_ENABLING_CONDITION))
            {
                IApplicationItem item = _cntrApp.GetItemFromKey(condEl.GetAttribute(EnableConditionsInfo.APD_ENABLING_CONDITION_APPITEMID));
                // Conditions need an item still present in the control application and of enum
                // type; others are dropped.
                if (item == null || !(item.Type is IEnumType))
                {
                    continue;
                }
                EnableCondition condition = (EnableCondition)builder.CreateEnableCondition(item);
                condition.Name = condEl.GetAttribute(EnableConditionsInfo.APD_ENABLING_CONDITION_NAME);
                // Found by folder ID, so ParseFolders must already have run.
                condition.RelatedFolder = dispAppl.GetApplicationFolder(condEl.GetAttribute(EnableConditionsInfo.APD_ENABLING_CONDITION_FOLDERID));
                // Comma-separated state values with empty entries removed, so "1,,3" gives 1 and
                // 3. Values that match no state are dropped.
                foreach (string value in condEl.GetAttribute(EnableConditionsInfo.APD_ENABLING_CONDITION_STATUSES).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    IState state = ((IEnumType)item.Type).States.GetStateByValue(int.Parse(value));
                    if (state != null)
                    {
                        condition.States.Add(state);
                    }
                }
                dispAppl.EnableConditions.Add(condition);
            }
        }

        /// <summary>
        /// A button of the file replaces the tasks and settings of the default button on the same
        /// keys, or is added when the display has none there.
        /// </summary>
        protected internal override void InnerParseButtons(DisplayApplication dispAppl)
        {
            XmlNode buttonsNode = _displayEl.SelectSingleNode(ButtonsInfo.APD_BUTTONS);
            if (buttonsNode == null)
            {
                return;
            }
            ButtonsInfo info = (ButtonsInfo)dispAppl.Display.ButtonsInfo;
            ApplicationButtonBuilder builder = new ApplicationButtonBuilder(dispAppl.Display);
            foreach (XmlElement btnEl in buttonsNode.SelectNodes(ButtonsInfo.APD_BUTTON))
            {
                // A "+"-joined list of button ids, such as "1+4" for a key combination, matched
                // against the existing buttons in their own order.
                string keys = btnEl.GetAttribute(ButtonsInfo.APD_BUTTON_ID);
                IApplicationButton button = FindButton(dispAppl.ApplicationButtons, keys);
                bool isNew = button == null;
                if (isNew)
                {
                    // No button on those keys yet, so a new one is built on the display buttons
                    // the ids name.
                    button = builder.CreateApplicationButton(info.GetButtons(keys));
                }
                else
                {
                    // A default button cannot leave the application: it takes the file's tasks.
                    ClearTasks(button.TaskOnPress);
                    ClearTasks(button.TaskOnRelease);
                }
                // Autorepeat and the password level have no defaults; both attributes must be
                // present.
                button.Autorepeat = bool.Parse(btnEl.GetAttribute(ButtonsInfo.APD_BUTTON_AUTOREPEAT));
                button.PasswordLevel = dispAppl.Display.AccountsInfo.GetLevel(int.Parse(btnEl.GetAttribute(ButtonsInfo.APD_BUTTON_PASSWORD_LEVEL)));
                foreach (XmlElement taskEl in btnEl.SelectNodes(ButtonsInfo.APD_BUTTON_TASKS + "/" + ButtonsInfo.APD_BUTTON_TASK))
                {
                    // Task ids the display doesn't offer are skipped.
                    ITask task = info.GetTask(int.Parse(taskEl.GetAttribute(ButtonsInfo.APD_BUTTON_TASK_ID)));
                    if (task == null)
                    {
                        continue;
                    }
                    IApplicationTask appTask = builder.CreateApplicationTask(task);
                    appTask.ValidationTime = int.Parse(taskEl.GetAttribute(ButtonsInfo.APD_BUTTON_TASK_VALIDATION_TIME));
                    appTask.IsMandatory = bool.Parse(taskEl.GetAttribute(ButtonsInfo.APD_BUTTON_TASK_MANDATORY));
                    string target = taskEl.GetAttribute(ButtonsInfo.APD_BUTTON_TASK_TARGET);
                    // The writer stores an empty target for tasks without one, so no lookup is
                    // made for it.
                    if (target.Length > 0)
                    {
                        appTask.Target = dispAppl.GetTarget(target);
                    }
                    // One Tasks list holds both kinds, and the OnPress flag decides which list
                    // each task joins.
                    if (bool.Parse(taskEl.GetAttribute(ButtonsInfo.APD_BUTTON_TASK_ONPRESS)))
                    {
                        button.TaskOnPress.Add(appTask);
                    }
                    else
                    {
                        button.TaskOnRelease.Add(appTask);
                    }
                }
                // New buttons are added only after all their tasks are in place.
                if (isNew)
                {
                    dispAppl.ApplicationButtons.Add(button);
                }
            }
        }

        /// <summary>
        /// The clear happens with events frozen, and they are resumed right after.
        /// </summary>
        private static void ClearTasks(ObservableSet<IApplicationTask> tasks)
        {
            tasks.FreezeEvents();
            tasks.Clear();
            tasks.UnFreezeEvents();
        }

        /// <summary>
        /// The key follows the order of button.Buttons, so "1+4" and "4+1" are different keys.
        /// </summary>
        private static string GetButtonsKey(IApplicationButton button)
        {
            List<string> ids = new List<string>();
            foreach (IButton b in button.Buttons)
            {
                ids.Add(b.Id.ToString());
            }
            return String.Join("+", ids.ToArray());
        }

        /// <summary>
        /// Returns the first button whose key matches, or null.
        /// </summary>
        private static IApplicationButton FindButton(IEnumerable<IApplicationButton> buttons, string keys)
        {
            foreach (IApplicationButton button in buttons)
            {
                if (GetButtonsKey(button) == keys)
                {
                    return button;
                }
            }
            return null;
        }

        protected internal override void InnerParseLeds(DisplayApplication dispAppl)
        {
            XmlNode ledsNode = _displayEl.SelectSingleNode(LedsInfo.APD_LEDS);
            if (ledsNode == null)
            {
                return;
            }
            LedsInfo info = (LedsInfo)dispAppl.Display.LedsInfo;
            foreach (XmlElement ledEl in ledsNode.SelectNodes(LedsInfo.APD_LED))
            {
                int ledId = int.Parse(ledEl.GetAttribute(LedsInfo.APD_LED_ID));
                // Only LEDs the application already has take conditions; LEDs of the file it lacks
                // are skipped.
                IApplicationLed led = dispAppl.ApplicationLeds.Find(delegate(IApplicationLed l) { return l.Led.Id == ledId; });
                if (led == null)
                {
                    continue;
                }
                foreach (XmlElement condEl in ledEl.SelectNodes(LedsInfo.APD_LED_CONDITIONS + "/" + LedsInfo.APD_LED_CONDITION))
                {
                    // A condition whose source can't be found is dropped.
                    IApplicationSource source = dispAppl.GetSource(condEl.GetAttribute(LedsInfo.APD_LED_CONDITION_SOURCE_ID));
                    if (source == null)
                    {
                        continue;
                    }
                    ObservableSet<ILedConditionMode> modes = new ObservableSet<ILedConditionMode>();
                    foreach (XmlElement modeEl in condEl.SelectNodes(LedsInfo.APD_LED_CONDITION_MODES + "/" + LedsInfo.APD_LED_CONDITION_MODE))
                    {
                        int stateId = int.Parse(modeEl.GetAttribute(LedsInfo.APD_LED_CONDITION_MODE_STATE_ID));
                        int blinkingId = int.Parse(modeEl.GetAttribute(LedsInfo.APD_LED_CONDITION_MODE_BLINKING_ID));
                        IState state = source.AvailableStatuses.Find(delegate(IState s) { return s.Value == stateId; });
                        IBlinkingMode blinking = info.SupportedBlinkingModes.Find(delegate(IBlinkingMode m) { return (int)m.Id == blinkingId; });
                        // A mode is kept only when both its state and its blinking mode are found.
                        if (state != null && blinking != null)
                        {
                            modes.Add(new LedConditionMode(state, blinking));
                        }
                    }
                    // The condition is added even if none of its modes survived.
                    led.LedConditions.Add(new LedCondition(source, modes));
                }
            }
        }

        #endregion

        #region Schedulers, trends, events

        private void ParseSchedulers(DisplayApplication dispAppl)
        {
            XmlNode schedNode = _displayEl.SelectSingleNode(PointsInfo.APD_SCHEDULERS);
            if (schedNode == null)
            {
                return;
            }
            foreach (XmlElement schEl in schedNode.SelectNodes(PointsInfo.APD_SCHEDULER))
            {
                // A scheduler is found by its related point key together with the type's numeric
                // id.
                ApplicationScheduler scheduler = (ApplicationScheduler)dispAppl.SchedulersContainer.GetScheduler(schEl.GetAttribute(PointsInfo.APD_SCHEDULER_RELATEDPOINT),
                                                                                                            int.Parse(schEl.GetAttribute(PointsInfo.APD_SCHEDULER_SNVT)));
                if (scheduler == null)
                {
                    continue;
                }
                // The text id has no default here, so the attribute must be present.
                string name = GetMasterText(dispAppl, int.Parse(schEl.GetAttribute(PointsInfo.APD_SCHEDULER_TEXT_ID)));
                if (name != null)
                {
                    scheduler.DisplayName = name;
                }
                scheduler.EditPasswordLevel = dispAppl.Display.AccountsInfo.GetLevel(int.Parse(schEl.GetAttribute(PointsInfo.APD_SCHEDULER_EDITPWD)));
                scheduler.ViewPasswordLevel = dispAppl.Display.AccountsInfo.GetLevel(int.Parse(schEl.GetAttribute(PointsInfo.APD_SCHEDULER_VIEWPWD)));
                scheduler.IsActive = bool.Parse(schEl.GetAttribute(PointsInfo.APD_SCHEDULER_ACTIVE));
            }
        }

        private void ParseTrends(DisplayApplication dispAppl)
        {
            XmlNode trendsNode = _displayEl.SelectSingleNode(TrendsInfo.APD_TRENDS);
            if (trendsNode == null)
            {
                return;
            }
            foreach (XmlElement trendEl in trendsNode.SelectNodes(TrendsInfo.APD_TREND))
            {
                string key = trendEl.GetAttribute(TrendsInfo.APD_TREND_RELATEDTREND);
                // Trends are matched by the key of their related trend; the name is set only when
                // both the trend and its text are found.
                IApplicationTrend trend = dispAppl.ApplicationTrends.Find(delegate(IApplicationTrend t) { return t.RelatedTrend.Key == key; });
                string name = GetMasterText(dispAppl, int.Parse(trendEl.GetAttribute(TrendsInfo.APD_TREND_TEXT_ID)));
                if (trend != null && name != null)
                {
                    trend.DisplayName = name;
                }
            }
        }

        private void ParseEvents(DisplayApplication dispAppl)
        {
            XmlNode eventsNode = _displayEl.SelectSingleNode(APD_EVENTS);
            if (eventsNode == null)
            {
                return;
            }
            foreach (XmlElement evEl in eventsNode.SelectNodes(APD_EVENT))
            {
                string key = evEl.GetAttribute(APD_EVENT_KEY);
                // Events without a related event never match, and SerializeEvents doesn't write
                // them either.
                ApplicationLogicEvent ev = dispAppl.ApplicationLogicEvents.Find(delegate(IApplicationLogicEvent e) { return e.RelatedEvent != null && e.RelatedEvent.EventKey == key; }) as ApplicationLogicEvent;
                if (ev == null)
                {
                    continue;
                }
                string text = GetMasterText(dispAppl, int.Parse(evEl.GetAttribute(APD_EVENT_TEXT_ID)));
                if (text != null)
                {
                    ev.Text = text;
                }
                ev.AllowsAcknowledgePassword = bool.Parse(evEl.GetAttribute(APD_EVENT_ACK_PASSWORD));
                ev.IsVisible = bool.Parse(evEl.GetAttribute(APD_EVENT_VISIBLE));
                // The stored number is cast straight to EventsDisplayMode.
                ev.VisualizationModality = (EventsDisplayMode)int.Parse(evEl.GetAttribute(APD_EVENT_MODE));
                ev.PasswordLevel = dispAppl.Display.AccountsInfo.GetLevel(int.Parse(evEl.GetAttribute(APD_EVENT_PWDLEVEL)));
                ev.Priority = dispAppl.Display.EventsInfo.GetPriority(int.Parse(evEl.GetAttribute(APD_EVENT_PRIORITY)));
                foreach (XmlElement stEl in evEl.SelectNodes(APD_EVENT_STATE))
                {
                    int value = int.Parse(stEl.GetAttribute(APD_EVENT_STATE_VALUE));
                    // States are matched by status Id, and each text is set only when both the
                    // status and its text are found.
                    IUserText status = ev.Statuses.Find(delegate(IUserText s) { return ((ApplicationEventStatus)s).Id == value; });
                    string stateText = GetMasterText(dispAppl, int.Parse(stEl.GetAttribute(APD_EVENT_STATE_TEXT_ID)));
                    if (status != null && stateText != null)
                    {
                        status.Text = stateText;
                    }
                }
            }
        }

        #endregion

        #endregion

        #region Serialization

        /// <summary>
        /// The whole application as the XML of its "Display" node.
        /// </summary>
        internal string Serialize(DisplayApplication dispAppl)
        {
            // The reader finds each section by name, so the order of the calls below only sets the
            // layout of the file.
            XmlDocument doc = new XmlDocument();
            XmlNode displayNode = SerializeHeader(doc, dispAppl);
            SerializeUoM(doc, displayNode, dispAppl);
            SerializeAccounts(doc, displayNode, dispAppl.Accounts);
            // BuildButtons gives the display's default buttons, which SerializeButtons compares
            // against so that only changed buttons are written.
            SerializeButtons(doc, displayNode, dispAppl, BuildButtons(dispAppl.Display));
            SerializeLeds(doc, displayNode, dispAppl);
            // SerializeFolders sorts page points in place, so saving also reorders the live
            // application's points.
            SerializeFolders(dispAppl, doc, displayNode, dispAppl.Folders);
            SerializeEnableConditions(doc, displayNode, dispAppl);
            SerializeSchedulers(doc, displayNode, dispAppl);
            SerializeTrends(doc, displayNode, dispAppl);
            SerializeEvents(doc, displayNode, dispAppl);
            SerializeLanguages(doc, displayNode, dispAppl.Languages);
            // The document holds only the Display element, so OuterXml is that element's markup.
            return doc.OuterXml;
        }

        protected internal XmlNode SerializeHeader(XmlDocument doc, DisplayApplication dispAppl)
        {
            // Added directly to the document, Display becomes its root element.
            XmlElement displayEl = XmlUtility.AddNode(doc, doc, APD_DISPLAY_NODE);
            XmlUtility.AddAttribute(doc, displayEl, APD_DISPLAY_SECTION_FORMAT, SECTION_FORMAT_VERSION);
            XmlUtility.AddAttribute(doc, displayEl, APD_DISPLAY_NAME, dispAppl.Display.Name);
            XmlUtility.AddAttribute(doc, displayEl, APD_DISPLAY_FW_VERSION, ((Display)dispAppl.Display).FirmwareVersion);
            XmlUtility.AddAttribute(doc, displayEl, APD_DISPLAY_TYPE, (int)dispAppl.ApplicationType);
            // The same value under a second name, alongside APD_DISPLAY_TYPE, which Parse reads.
            XmlUtility.AddAttribute(doc, displayEl, APD_DISPLAY_MODE, (int)dispAppl.ApplicationType);
            XmlUtility.AddAttribute(doc, displayEl, APD_DISPLAY_MASTER_LANGUAGE, dispAppl.MasterLanguage);
            return displayEl;
        }

        protected internal void SerializeUoM(XmlDocument doc, XmlNode displayNode, DisplayApplication dispAppl)
        {
            XmlElement systemsEl = XmlUtility.AddNode(doc, displayNode, APD_UOM_SYSTEMS);
            // Primary is always written, although ParseUoMSystems treats it as optional.
            XmlUtility.AddAttribute(doc, systemsEl, APD_UOM_PRIMARY, (int)dispAppl.Primary);
            foreach (eMeasureSystem system in dispAppl.SelectedUoMSystems)
            {
                XmlElement sysEl = XmlUtility.AddNode(doc, systemsEl, APD_UOM_SYSTEM);
                XmlUtility.AddAttribute(doc, sysEl, APD_UOM_ID, (int)system);
            }
        }

        protected internal void SerializeAccounts(XmlDocument doc, XmlNode displayNode, ObservableSet<IAccount> accounts)
        {
            // The Accounts element is written even when there are no accounts.
            XmlElement accountsEl = XmlUtility.AddNode(doc, displayNode, AccountsInfo.APD_ACCOUNTS);
            foreach (IAccount account in accounts)
            {
                XmlElement accEl = XmlUtility.AddNode(doc, accountsEl, AccountsInfo.APD_ACCOUNT);
                XmlUtility.AddAttribute(doc, accEl, AccountsInfo.APD_ACCOUNT_NAME, account.Name);
                XmlUtility.AddAttribute(doc, accEl, AccountsInfo.APD_ACCOUNT_USERNAME, account.UserName);
                XmlUtility.AddAttribute(doc, accEl, AccountsInfo.APD_ACCOUNT_PASSWORD, account.Password);
                XmlUtility.AddAttribute(doc, accEl, AccountsInfo.APD_ACCOUNT_LEVEL, account.Level.Id);
            }
        }

        /// <summary>
        /// Only the buttons IsButtonToSave keeps, compared with the display's default button on
        /// the same keys (initButtons).
        /// </summary>
        protected internal void SerializeButtons(XmlDocument doc, XmlNode displayNode, DisplayApplication dispAppl, ObservableSet<IApplicationButton> initButtons)
        {
            XmlElement buttonsEl = XmlUtility.AddNode(doc, displayNode, ButtonsInfo.APD_BUTTONS);
            foreach (ApplicationButton button in dispAppl.ApplicationButtons)
            {
                string keys = GetButtonsKey(button);
                // With no default on the same keys, init is null and IsButtonToSave keeps the
                // button.
                ApplicationButton init = FindButton(initButtons, keys) as ApplicationButton;
                if (!IsButtonToSave(button, init))
                {
                    continue;
                }
                XmlElement btnEl = XmlUtility.AddNode(doc, buttonsEl, ButtonsInfo.APD_BUTTON);
                XmlUtility.AddAttribute(doc, btnEl, ButtonsInfo.APD_BUTTON_ID, keys);
                XmlUtility.AddAttribute(doc, btnEl, ButtonsInfo.APD_BUTTON_AUTOREPEAT, button.Autorepeat);
                XmlUtility.AddAttribute(doc, btnEl, ButtonsInfo.APD_BUTTON_PASSWORD_LEVEL, button.PasswordLevel.Id);
                // Both task lists go under one Tasks element, told apart by each task's OnPress
                // flag.
                XmlElement tasksEl = XmlUtility.AddNode(doc, btnEl, ButtonsInfo.APD_BUTTON_TASKS);
                SerializeTasks(doc, tasksEl, button.TaskOnPress, true);
                SerializeTasks(doc, tasksEl, button.TaskOnRelease, false);
            }
        }

        private void SerializeTasks(XmlDocument doc, XmlElement tasksEl, ObservableSet<IApplicationTask> tasks, bool onPress)
        {
            foreach (IApplicationTask task in tasks)
            {
                XmlElement taskEl = XmlUtility.AddNode(doc, tasksEl, ButtonsInfo.APD_BUTTON_TASK);
                XmlUtility.AddAttribute(doc, taskEl, ButtonsInfo.APD_BUTTON_TASK_ONPRESS, onPress);
                XmlUtility.AddAttribute(doc, taskEl, ButtonsInfo.APD_BUTTON_TASK_ID, task.Task.Id);
                XmlUtility.AddAttribute(doc, taskEl, ButtonsInfo.APD_BUTTON_TASK_VALIDATION_TIME, task.ValidationTime);
                XmlUtility.AddAttribute(doc, taskEl, ButtonsInfo.APD_BUTTON_TASK_MANDATORY, task.IsMandatory);
                // A task without a target gets an empty string, which InnerParseButtons skips.
                XmlUtility.AddAttribute(doc, taskEl, ButtonsInfo.APD_BUTTON_TASK_TARGET, task.Target != null ? task.Target.TargetID : "");
            }
        }

        /// <summary>
        /// A button differs from the display default when it has no default, or when its
        /// autorepeat, password level or tasks differ.
        /// </summary>
        protected internal virtual bool IsButtonToSave(ApplicationButton appBtn, ApplicationButton initAppButton)
        {
            if (initAppButton == null || appBtn.Autorepeat != initAppButton.Autorepeat || appBtn.PasswordLevel.Id != initAppButton.PasswordLevel.Id ||
                appBtn.TaskOnPress.Count != initAppButton.TaskOnPress.Count || appBtn.TaskOnRelease.Count != initAppButton.TaskOnRelease.Count)
            {
                return true;
            }
            // Tasks are compared pairwise by position, so the same tasks in a different order
            // count as a change.
            for (int i = 0; i < appBtn.TaskOnPress.Count; i++)
            {
                if (IsTaskToSave((ApplicationTask)appBtn.TaskOnPress[i], (ApplicationTask)initAppButton.TaskOnPress[i]))
                {
                    return true;
                }
            }
            for (int i = 0; i < appBtn.TaskOnRelease.Count; i++)
            {
                if (IsTaskToSave((ApplicationTask)appBtn.TaskOnRelease[i], (ApplicationTask)initAppButton.TaskOnRelease[i]))
                {
                    return true;
                }
            }
            return false;
        }

        protected internal virtual bool IsTaskToSave(ApplicationTask task, ApplicationTask initTask)
        {
            // Targets are compared by reference, not by TargetID.
            return initTask == null || task.Task.Id != initTask.Task.Id || task.Target != initTask.Target ||
                   task.ValidationTime != initTask.ValidationTime || task.IsMandatory != initTask.IsMandatory;
        }

        protected internal void SerializeLeds(XmlDocument doc, XmlNode displayNode, DisplayApplication dispApp)
        {
            XmlElement ledsEl = XmlUtility.AddNode(doc, displayNode, LedsInfo.APD_LEDS);
            foreach (ApplicationLed led in dispApp.ApplicationLeds)
            {
                if (IsLedToSave(led))
                {
                    SerializeSingleLed(doc, ledsEl, led, dispApp);
                }
            }
        }

        protected internal virtual bool IsLedToSave(IApplicationLed appLed)
        {
            // LEDs without conditions aren't written, and on reading such LEDs stay as the
            // application built them.
            return appLed.LedConditions.Count > 0;
        }

        protected internal virtual void SerializeSingleLed(XmlDocument doc, XmlElement ledsEl, ApplicationLed led, DisplayApplication dispApp)
        {
            XmlElement ledEl = XmlUtility.AddNode(doc, ledsEl, LedsInfo.APD_LED);
            XmlUtility.AddAttribute(doc, ledEl, LedsInfo.APD_LED_ID, led.Led.Id);
            XmlElement conditionsEl = XmlUtility.AddNode(doc, ledEl, LedsInfo.APD_LED_CONDITIONS);
            foreach (LedCondition condition in led.LedConditions)
            {
                SerializeLedCondition(doc, conditionsEl, condition, dispApp);
            }
        }

        protected internal void SerializeLedCondition(XmlDocument doc, XmlElement conditionsEl, LedCondition condition, DisplayApplication dispApp)
        {
            XmlElement condEl = XmlUtility.AddNode(doc, conditionsEl, LedsInfo.APD_LED_CONDITION);
            XmlUtility.AddAttribute(doc, condEl, LedsInfo.APD_LED_CONDITION_SOURCE_ID, condition.Source.SourceID);
            XmlElement modesEl = XmlUtility.AddNode(doc, condEl, LedsInfo.APD_LED_CONDITION_MODES);
            foreach (ILedConditionMode mode in condition.BlinkingModes)
            {
                XmlElement modeEl = XmlUtility.AddNode(doc, modesEl, LedsInfo.APD_LED_CONDITION_MODE);
                XmlUtility.AddAttribute(doc, modeEl, LedsInfo.APD_LED_CONDITION_MODE_BLINKING_ID, (int)mode.BlinkingMode.Id);
                XmlUtility.AddAttribute(doc, modeEl, LedsInfo.APD_LED_CONDITION_MODE_STATE_ID, mode.State.Value);
            }
        }

        protected internal virtual void SerializeFolders(DisplayApplication dispAppl, XmlDocument doc, XmlNode displayNode, ObservableSet<IFolder> folders)
        {
            XmlNode foldersNode = XmlUtility.AddNode(doc, displayNode, FoldersInfo.APD_FOLDERS);
            foreach (Folder f in folders)
            {
                // Points are sorted before the folder is written.
                this.SortPageIPs(f);
                XmlNode folderNode = CreateFolderNode(doc, foldersNode, f);
                // Virtual folders are written without pages, as ParseFolders expects.
                if (!f.IsVirtual)
                {
                    SerializePages(doc, folderNode, f.Pages);
                }
                AddFolderInactiveButtons(doc, folderNode, f);
            }
        }

        /// <summary>
        /// The points of each page in row and column order.
        /// </summary>
        protected internal void SortPageIPs(Folder folder)
        {
            foreach (IPage page in folder.Pages)
            {
                List<IPoint> sorted = new List<IPoint>(page.Points);
                sorted.Sort(delegate(IPoint a, IPoint b)
                {
                    // Sorted by Y, then X. Points at (50,10), (0,20) and (10,10), for example, end
                    // up as (10,10), (50,10), (0,20).
                    int result = a.PointLabel.CurrentLocation.Y.CompareTo(b.PointLabel.CurrentLocation.Y);
                    return result != 0 ? result : a.PointLabel.CurrentLocation.X.CompareTo(b.PointLabel.CurrentLocation.X);
                });
                // The page's own collection is refilled, with events frozen during the swap.
                page.Points.FreezeEvents();
                page.Points.Clear();
                page.Points.AddRange(sorted);
                page.Points.UnFreezeEvents();
            }
        }

        protected internal XmlNode CreateFolderNode(XmlDocument doc, XmlNode foldersNode, Folder folder)
        {
            XmlElement folderEl = XmlUtility.AddNode(doc, foldersNode, FoldersInfo.APD_FOLDER);
            XmlUtility.AddAttribute(doc, folderEl, FoldersInfo.APD_FOLDER_ID, folder.ID);
            XmlUtility.AddAttribute(doc, folderEl, FoldersInfo.APD_FOLDER_NAME, folder.Name);
            XmlUtility.AddAttribute(doc, folderEl, FoldersInfo.APD_FOLDER_TYPE, (int)folder.Type.Id);
            // The menu name is stored as a user-text id, which ParseFolders resolves through the
            // master language.
            XmlUtility.AddAttribute(doc, folderEl, FoldersInfo.APD_FOLDER_MENU_NAME, folder.MenuNameUTId);
            XmlUtility.AddAttribute(doc, folderEl, FoldersInfo.APD_FOLDER_MENU_VISIBLE, folder.IsVisibleInMenu);
            XmlUtility.AddAttribute(doc, folderEl, FoldersInfo.APD_FOLDER_PASSWORD_LEVEL, folder.PasswordLevel.Id);
            XmlUtility.AddAttribute(doc, folderEl, FoldersInfo.APD_FOLDER_ORDER, folder.OrderInMenu);
            return folderEl;
        }

        protected internal void AddFolderInactiveButtons(XmlDocument doc, XmlNode folderNode, Folder folder)
        {
            List<string> ids = new List<string>();
            foreach (IButton button in folder.InactiveButtons)
            {
                ids.Add(button.Id.ToString());
            }
            // The attribute is left out when no buttons are inactive; the reader then sees an
            // empty string and skips it.
            if (ids.Count > 0)
            {
                XmlUtility.AddAttribute(doc, folderNode, FoldersInfo.APD_FOLDER_INACTIVEBUTTONS, String.Join("+", ids.ToArray()));
            }
        }

        protected internal void SerializePages(XmlDocument doc, XmlNode folderNode, ObservableSet<IPage> pages)
        {
            XmlNode pagesNode = XmlUtility.AddNode(doc, folderNode, PagesInfo.APD_PAGES);
            foreach (Page page in pages)
            {
                XmlElement pageEl = XmlUtility.AddNode(doc, pagesNode, PagesInfo.APD_PAGE);
                XmlUtility.AddAttribute(doc, pageEl, PagesInfo.APD_PAGE_ID, page.ID);
                XmlUtility.AddAttribute(doc, pageEl, PagesInfo.APD_PAGE_NAME, page.Name);
                XmlUtility.AddAttribute(doc, pageEl, PagesInfo.APD_PAGE_NAME_ID, page.NameUTId);
                XmlUtility.AddAttribute(doc, pageEl, PagesInfo.APD_PAGE_TYPE, (int)page.Type.Id);
                // -1 for no entry state and 0 for no timeout, the same defaults ParsePages assumes
                // when the attributes are absent.
                XmlUtility.AddAttribute(doc, pageEl, PagesInfo.APD_PAGE_ENTRY_STATE, page.EntryState != null ? page.EntryState.Value : -1);
                XmlUtility.AddAttribute(doc, pageEl, PagesInfo.APD_PAGE_TIMEOUT, page.Timeout != null ? page.Timeout.Value : 0);
                SerializePoints(doc, pageEl, page.Points);
            }
        }

        protected internal virtual void SerializePoints(XmlDocument doc, XmlNode pageNode, ObservableSet<IPoint> points)
        {
            // Pages without points get no Points element.
            if (points.Count == 0)
            {
                return;
            }
            XmlNode pointsNode = XmlUtility.AddNode(doc, pageNode, PointsInfo.APD_POINTS);
            foreach (IPoint point in points)
            {
                SerializeSinglePoint(doc, pointsNode, point);
            }
        }

        protected internal void SerializeSinglePoint(XmlDocument doc, XmlNode pointsNode, IPoint point)
        {
            XmlElement pointEl = XmlUtility.AddNode(doc, pointsNode, PointsInfo.APD_POINT);
            // The name and value label locations are always written, and the UoM location only for
            // numeric points.
            XmlUtility.AddAttribute(doc, pointEl, PointsInfo.APD_POINT_TYPE, (int)point.Type.Id);
            XmlElement nameEl = XmlUtility.AddNode(doc, pointEl, PointsInfo.APD_POINT_NAME);
            XmlUtility.AddAttribute(doc, nameEl, PointsInfo.APD_POINT_NAME_LOCATION, point.PointLabel.CurrentLocation.ToString());
            XmlElement valueEl = XmlUtility.AddNode(doc, pointEl, PointsInfo.APD_POINT_VALUE);
            XmlUtility.AddAttribute(doc, valueEl, PointsInfo.APD_POINT_VALUE_LOCATION, point.PointValueLabel.CurrentLocation.ToString());
            INumericPoint numeric = point as INumericPoint;
            if (numeric != null)
            {
                XmlElement uomEl = XmlUtility.AddNode(doc, pointEl, PointsInfo.APD_POINT_UOM);
                XmlUtility.AddAttribute(doc, uomEl, PointsInfo.APD_POINT_UOM_LOCATION, numeric.UoMLabel.CurrentLocation.ToString());
            }
            ((DataPoint)point.DataPoint).Serialize(doc, pointEl);
        }

        private void SerializeEnableConditions(XmlDocument doc, XmlNode displayNode, DisplayApplication dispAppl)
        {
            XmlElement condsEl = XmlUtility.AddNode(doc, displayNode, EnableConditionsInfo.APD_ENABLING_CONDITIONS);
            foreach (IEnableCondition condition in dispAppl.EnableConditions)
            {
                // Conditions lacking an item or a folder aren't written, so they are lost across a
                // save and load.
                if (condition.RelatedApplicationItem == null || condition.RelatedFolder == null)
                {
                    continue;
                }
                XmlElement condEl = XmlUtility.AddNode(doc, condsEl, EnableConditionsInfo.APD_ENABLING_CONDITION);
                XmlUtility.AddAttribute(doc, condEl, EnableConditionsInfo.APD_ENABLING_CONDITION_NAME, condition.Name);
                XmlUtility.AddAttribute(doc, condEl, EnableConditionsInfo.APD_ENABLING_CONDITION_FOLDERID, ((Folder)condition.RelatedFolder).ID);
                XmlUtility.AddAttribute(doc, condEl, EnableConditionsInfo.APD_ENABLING_CONDITION_APPITEMID, condition.RelatedApplicationItem.ItemKey);
                XmlUtility.AddAttribute(doc, condEl, EnableConditionsInfo.APD_ENABLING_CONDITION_APPITEM_SNVT, condition.RelatedApplicationItem.ReferencedItem.Type.NumericID);
                List<string> values = new List<string>();
                foreach (IState state in condition.States)
                {
                    values.Add(state.Value.ToString());
                }
                // Comma-joined state values, the form ParseEnableConditions splits.
                XmlUtility.AddAttribute(doc, condEl, EnableConditionsInfo.APD_ENABLING_CONDITION_STATUSES, String.Join(",", values.ToArray()));
            }
        }

        private void SerializeSchedulers(XmlDocument doc, XmlNode displayNode, DisplayApplication dispAppl)
        {
            XmlElement schedsEl = XmlUtility.AddNode(doc, displayNode, PointsInfo.APD_SCHEDULERS);
            foreach (ApplicationScheduler scheduler in dispAppl.ApplicationSchedulers)
            {
                XmlElement schEl = XmlUtility.AddNode(doc, schedsEl, PointsInfo.APD_SCHEDULER);
                XmlUtility.AddAttribute(doc, schEl, PointsInfo.APD_SCHEDULER_ACTIVE, scheduler.IsActive);
                XmlUtility.AddAttribute(doc, schEl, PointsInfo.APD_SCHEDULER_TEXT_ID, scheduler.NameUTId);
                XmlUtility.AddAttribute(doc, schEl, PointsInfo.APD_SCHEDULER_RELATEDPOINT, scheduler.ItemKey);
                // The numeric type id is written with the key because GetScheduler needs both to
                // find the scheduler on reading.
                XmlUtility.AddAttribute(doc, schEl, PointsInfo.APD_SCHEDULER_SNVT, scheduler.ReferencedItem.Type.NumericID);
                XmlUtility.AddAttribute(doc, schEl, PointsInfo.APD_SCHEDULER_EDITPWD, scheduler.EditPasswordLevel.Id);
                XmlUtility.AddAttribute(doc, schEl, PointsInfo.APD_SCHEDULER_VIEWPWD, scheduler.ViewPasswordLevel.Id);
            }
        }

        /// <summary>
        /// Trend names are user texts, so the file refers to them by text id.
        /// </summary>
        private void SerializeTrends(XmlDocument doc, XmlNode displayNode, DisplayApplication dispAppl)
        {
            XmlElement trendsEl = XmlUtility.AddNode(doc, displayNode, TrendsInfo.APD_TRENDS);
            foreach (IApplicationTrend trend in dispAppl.ApplicationTrends)
            {
                XmlElement trendEl = XmlUtility.AddNode(doc, trendsEl, TrendsInfo.APD_TREND);
                XmlUtility.AddAttribute(doc, trendEl, TrendsInfo.APD_TREND_TEXT_ID, ((ApplicationTrend)trend).TextUTId);
                XmlUtility.AddAttribute(doc, trendEl, TrendsInfo.APD_TREND_RELATEDTREND, trend.RelatedTrend.Key);
            }
        }

        private void SerializeEvents(XmlDocument doc, XmlNode displayNode, DisplayApplication dispAppl)
        {
            XmlElement eventsEl = XmlUtility.AddNode(doc, displayNode, APD_EVENTS);
            foreach (ApplicationLogicEvent ev in dispAppl.ApplicationLogicEvents)
            {
                // Events without a related event have no key to be found by, so they are skipped.
                if (ev.RelatedEvent == null)
                {
                    continue;
                }
                XmlElement evEl = XmlUtility.AddNode(doc, eventsEl, APD_EVENT);
                XmlUtility.AddAttribute(doc, evEl, APD_EVENT_KEY, ev.RelatedEvent.EventKey);
                XmlUtility.AddAttribute(doc, evEl, APD_EVENT_TEXT_ID, ev.TextUTId);
                XmlUtility.AddAttribute(doc, evEl, APD_EVENT_ACK_PASSWORD, ev.AllowsAcknowledgePassword);
                XmlUtility.AddAttribute(doc, evEl, APD_EVENT_VISIBLE, ev.IsVisible);
                XmlUtility.AddAttribute(doc, evEl, APD_EVENT_MODE, (int)ev.VisualizationModality);
                XmlUtility.AddAttribute(doc, evEl, APD_EVENT_PWDLEVEL, ev.PasswordLevel.Id);
                // 0 is written when the event has no priority.
                XmlUtility.AddAttribute(doc, evEl, APD_EVENT_PRIORITY, ev.Priority != null ? ev.Priority.Id : 0);
                foreach (ApplicationEventStatus status in ev.Statuses)
                {
                    XmlElement stEl = XmlUtility.AddNode(doc, evEl, APD_EVENT_STATE);
                    XmlUtility.AddAttribute(doc, stEl, APD_EVENT_STATE_VALUE, status.Id);
                    XmlUtility.AddAttribute(doc, stEl, APD_EVENT_STATE_TEXT_ID, status.TextUTId);
                }
            }
        }

        /// <summary>
        /// User texts in use (and the display's application texts), then the system texts of
        /// each language.
        /// </summary>
        protected internal void SerializeLanguages(XmlDocument doc, XmlNode displayNode, IApplicationLanguages languages)
        {
            XmlElement languagesEl = XmlUtility.AddNode(doc, displayNode, ApplicationLanguageSet.APD_LANGUAGES);
            ApplicationLanguage master = languages.GetMasterLanguage() as ApplicationLanguage;
            foreach (ApplicationLanguage lang in languages)
            {
                XmlElement langEl = XmlUtility.AddNode(doc, languagesEl, ApplicationLanguageSet.APD_LANGUAGE);
                XmlUtility.AddAttribute(doc, langEl, ApplicationLanguageSet.APD_LANGUAGE_ID, lang.LanguageID);
                XmlUtility.AddAttribute(doc, langEl, ApplicationLanguageSet.APD_LANGUAGE_DESCR, lang.Description);
                XmlElement userEl = XmlUtility.AddNode(doc, langEl, ApplicationLanguageSet.APD_LANGUAGE_USERTEXTS);
                foreach (KeyValuePair<int, IUserText> pair in lang.UserTexts)
                {
                    UserText masterText = master.GetUserText(pair.Key);
                    IApplicationSystemText appText = pair.Value as IApplicationSystemText;
                    // A user text is kept if it is tied to a system text or if its master
                    // counterpart is used at least once. A master text 5 used 0 times, for
                    // example, is dropped from every language, translations included.
                    if (appText == null && (masterText == null || masterText.Occurencies <= 0))
                    {
                        continue;
                    }
                    XmlElement textEl = XmlUtility.AddNode(doc, userEl, ApplicationLanguageSet.APD_LANGUAGE_USERTEXT);
                    XmlUtility.AddAttribute(doc, textEl, ApplicationLanguageSet.APD_LANGUAGE_USERTEXT_ID, pair.Key);
                    XmlUtility.AddAttribute(doc, textEl, ApplicationLanguageSet.APD_LANGUAGE_TEXT, pair.Value.Text);
                    if (appText != null)
                    {
                        // System-tied user texts carry capability and SwId, which ParseLanguages
                        // uses to tie them back to the display default.
                        XmlUtility.AddAttribute(doc, textEl, ApplicationLanguageSet.APD_LANGUAGE_TEXT_CAPABILITY, appText.Capability.Id);
                        XmlUtility.AddAttribute(doc, textEl, ApplicationLanguageSet.APD_LANGUAGE_TEXT_SwId, appText.Id);
                    }
                }
                // Every system text of the language is written, whether or not it differs from the
                // display default.
                XmlElement sysEl = XmlUtility.AddNode(doc, langEl, ApplicationLanguageSet.APD_LANGUAGE_SYSTEMTEXTS);
                foreach (IApplicationSystemText sysText in lang.SystemTexts)
                {
                    XmlElement textEl = XmlUtility.AddNode(doc, sysEl, ApplicationLanguageSet.APD_LANGUAGE_SYSTEMTEXT);
                    XmlUtility.AddAttribute(doc, textEl, ApplicationLanguageSet.APD_LANGUAGE_TEXT_FWId, sysText.Id);
                    XmlUtility.AddAttribute(doc, textEl, ApplicationLanguageSet.APD_LANGUAGE_TEXT_CAPABILITY, sysText.Capability.Id);
                    XmlUtility.AddAttribute(doc, textEl, ApplicationLanguageSet.APD_LANGUAGE_TEXT, sysText.Text);
                }
            }
        }

        #endregion
    }
}
