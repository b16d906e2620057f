/*
 * Builds the folders and pages of a display application. These are plain user folders with one
 * normal page, system folders (home, alarm, configuration menu, product info, date/time and the
 * trend folders), and communication folders for modem, SMS, fax, web and mail services, whose
 * pages carry points bound to service parameters and address book contacts. Every page is created
 * through the internal CreatePage, which picks the concrete page class from the display family,
 * and is then linked to its folder with SetFolder. Folder and page names are read from the master
 * language's application text table by a pair of numeric indices, and points come from the
 * IPointsBuilder held in the application's builders pool. The builder keeps only the display and
 * the display application captured at construction and rereads their configuration on every call.
 */
using System;
using System.ComponentModel;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Trends;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Services;
using JALBERIO.FX.Displays.Folders;
using JALBERIO.FX.Displays.Pages;
using JALBERIO.FX.Displays.Points;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.FX.Profiles.Displays;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Trends;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Displays.Folders
{
    /// <summary>
    /// Implements IFolderBuilder over a single display application; because the class is
    /// serializable, serializing an instance also serializes the display and application held in
    /// its two protected fields.
    /// </summary>
    [Serializable]
    public class FolderBuilder : IFolderBuilder
    {
        #region members
        /// <summary>
        /// Service codes used as the last key segment for communication pages: they are passed as
        /// srvKey to _createVirtualPage and appended by _buildContactAddressKey, so a key for an
        /// SMS contact ends in SMS_CODE.
        /// </summary>
        private const string MODEM_CODE = "F0";
        private const string WEB_CODE = "F5";
        private const string SMS_CODE = "F4";
        private const string FAX_CODE = "F2";
        private const string MAIL_CODE = "F3";

        /// <summary>
        /// Keys into an authentication couple parameter's Fields collection, used with the string
        /// indexer to reach its login and password sub-parameters in the web and mail folders.
        /// </summary>
        private const string AUTH_COUPLE_ID_LOGIN = "00";
        private const string AUTH_COUPLE_ID_PASSWORD = "01";

        /// <summary>
        /// Field ids inside each ISP access entry of a mail service; _createMailFolder passes them
        /// through int.Parse and uses the integer indexer of Fields, unlike the couple ids above.
        /// _createTrendConfigurePage also matches MAIL_PARAM_ID_ISP_SMTP_SERVER against trend
        /// parameter keys.
        /// </summary>
        private const string MAIL_PARAM_ID_ISP_TELEPHONE = "00";
        private const string MAIL_PARAM_ID_ISP_AUTH_COUPLE = "01";
        private const string MAIL_PARAM_ID_ISP_SMTP_SERVER = "02";
        
        /// <summary>
        /// _display is the concrete display of the application and _dispApp the same application as
        /// its concrete type; both are set once in the constructor and read by every method.
        /// </summary>
        protected Display _display;
        protected DisplayApplication _dispApp;
        #endregion

        #region ctors
        /// <summary>
        /// Both casts throw InvalidCastException when the argument, or its Display, is not the
        /// concrete DisplayApplication or Display type.
        /// </summary>
        internal FolderBuilder(IDisplayApplication displayApp)
        {
            _display = (Display)((DisplayApplication)displayApp).Display;
            _dispApp = (DisplayApplication)displayApp;
        }
        #endregion

        #region internals
        /// <summary>
        /// Central page factory that every other page creation in this class goes through: LCD
        /// gives an LCDPage, Normal a plain Page and SevenSegment a SevenSegmentPage. Direct and
        /// any unknown family throw DisplayException, so a successful call never returns null. The
        /// page is not attached to a folder here.
        /// </summary>
        internal Page CreatePage(string name, IPageType pType, JALBERIO.Common.Types.IState iState, ITimeout iTimeout)
        {
            Page page = null;

            switch (_dispApp.Display.Family)
            {
                case DisplayFamily.Direct:
                    throw new DisplayException("Display Family not implemented.");
	            case DisplayFamily.LCD:
                    page = new LCDPage(name, pType, iState, iTimeout, _dispApp);
                    break;
                case DisplayFamily.Normal:
                    page = new Page(name, pType, iState, iTimeout, _dispApp);
                    break;
                case DisplayFamily.SevenSegment:
                    page = new SevenSegmentPage(name, pType, iState, iTimeout, _dispApp);
                    break;
	            default:
                    throw new DisplayException("Unknown Display Family.");
	        }

            return page;
        }
        #endregion

        /// <summary>
        /// Builds a user folder of the Normal folder type at account level 0. Its name is
        /// application text (3,3) followed by "_" and NextFoldersIndex; for example, a text of
        /// "Folder" with an index of 4 gives "Folder_4", used both as name and menu name. It holds
        /// one normal page from CreatePage(). The folder is not inserted into _dispApp.Folders
        /// here.
        /// </summary>
        public IFolder CreateFolder()
        {
            Folder folder = null;

            string name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 3, 3);
            name += "_" + _dispApp.NextFoldersIndex.ToString();
            // The folder joins the menu only while the counted menu items are still below the
            // display's MaxMenuItems. With 8 items and a limit of 8 it is created with addToMenu
            // false.
            bool addToMenu = _dispApp.CountMenuItems() < _dispApp.Display.FoldersInfo.MaxMenuItems;

            folder = new Folder(name, name,
                                               (FolderType)_display.FoldersInfo.GetFolderType(FolderTypeEnum.Normal),
                                                addToMenu,
                                                _display.AccountsInfo.GetLevel(0), _dispApp);

            _dispApp.Folders.FindAll(fo => folder.IsVirtual);
            
            // Places the folder one past the current folder count; with 5 folders in the
            // application, OrderInMenu becomes 6.
            folder.OrderInMenu = _dispApp.Folders.Count+1;

            
            // Add page
            IPage page = CreatePage();

            // The page goes into the folder's list and then gets SetFolder, so that the link is
            // held on both sides; the other builders in this class follow the same pairing.
            folder.Pages.Add(page);
            ((Page)page).SetFolder(folder);
            
            return folder;
        }
        
        /// <summary>
        /// Creates a detached page of the Normal page type titled with application text (3,4),
        /// using that type's DefaultEntryState and the display's DefaultTimeout. The caller must
        /// add it to a folder and call SetFolder, as CreateFolder does.
        /// </summary>
        public IPage CreatePage()
        {
            PagesInfo pi = (PagesInfo)_display.PagesInfo;
            PageType pageType = (PageType)pi.GetPageType(PageTypeEnum.Normal);

            string tit = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 3, 4);

            IPage page = CreatePage(tit, pageType, pageType.DefaultEntryState, pi.DefaultTimeout);

            return page;
        }
        
        #region system use only
        /// <summary>
        /// Returns the application's existing folder of the requested type when there is one, so
        /// repeated calls for the same type do not build a second folder. Otherwise it builds a new
        /// folder at account level 0 with type-specific name, order and pages. Types without a case
        /// here (such as Modem or the Comm types) give null. The new folder is not inserted into
        /// _dispApp.Folders.
        /// </summary>
        internal IFolder CreateSystemFolder(FolderTypeEnum fType)
        {
	        Folder folder = null;
	        folder = (Folder)_dispApp.Folders.Find(fld => fld.Type.Id == fType);

	        if (folder == null)
	        {
		        ILevel level = _display.AccountsInfo.GetLevel(0);

		        _dispApp.Folders.FindAll(f => f.IsVirtual);

		        IFolderType folderType = _display.FoldersInfo.GetFolderType(fType);

		        // Menu placement needs both a free menu slot and a folder type that
		        // AllowsSendToMenu; either one failing leaves the folder out of the menu.
		        bool addToMenu = _dispApp.CountMenuItems() < _dispApp.Display.FoldersInfo.MaxMenuItems && folderType.AllowsSendToMenu;

		        string name;
		        IPage page;

		        switch (fType)
		        {
			        case FolderTypeEnum.Home:
				        // The home folder holds the home page only and is named after its folder type.
				        name = folderType.DefaultName;
				        folder = new Folder(name, name, folderType, addToMenu, level, _dispApp);
				        page = _createSystemPage(folder, PageTypeEnum.Home, name);
				        folder.Pages.Add(page);
				        break;
			        case FolderTypeEnum.Alarm:
                        name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 3, 1);               
				        folder = new Folder(name, name, folderType, addToMenu, level, _dispApp);
				        // Fixes the alarm folder at menu position 1, whereas most other system
				        // folders are placed after the current folder count.
				        folder.OrderInMenu = 1;

				        page = CreateSystemPage(folder, PageTypeEnum.Alarm);
				        folder.Pages.Add(page);
				        break;
			        // The modem system folder gets a name and menu order but no pages in this
			        // method.
			        case FolderTypeEnum.ModemSystem:
                        name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 6, 13);
				        folder = new Folder(name, name, folderType, addToMenu, level, _dispApp);
				        folder.OrderInMenu = _dispApp.Folders.Count + 1;
				        break;
			        case FolderTypeEnum.ConfigMenu:
                        name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 0, 3);
				        folder = new Folder(name, name, folderType, addToMenu, level, _dispApp);
				        folder.OrderInMenu = _dispApp.Folders.Count + 1;

				        page = CreateSystemPage(folder, PageTypeEnum.ConfigMainMenu);
				        folder.Pages.Add(page);
				        // The languages page is added only when the display defines a
				        // LanguagesSystem page type; without it the configuration folder holds
				        // just the main menu page.
				        if (_display.PagesInfo.GetPageType(PageTypeEnum.LanguagesSystem) != null)
				        {
					        page = CreateSystemPage(folder, PageTypeEnum.LanguagesSystem);
					        folder.Pages.Add(page);
				        }
				        break;
			        case FolderTypeEnum.ProductInfoMenu:
                        name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 23);
				        folder = new Folder(name, name, folderType, addToMenu, level, _dispApp);
				        folder.OrderInMenu = _dispApp.Folders.Count + 1;

				        page = CreateSystemPage(folder, PageTypeEnum.BrandInfo);
				        folder.Pages.Add(page);
				        break;
                    case FolderTypeEnum.DateTimeSystem:
                        name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 24);
                        folder = new Folder(name, name, folderType, addToMenu, level, _dispApp);
                        folder.OrderInMenu = _dispApp.Folders.Count + 1;

                        page = CreateSystemPage(folder, PageTypeEnum.DateTimeSystem);
                        folder.Pages.Add(page);
                        break;
                    case FolderTypeEnum.TrendConfig:
                        name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 4, 10);
                        folder = new Folder(name, name, folderType, addToMenu, level, _dispApp);
                        folder.OrderInMenu = _dispApp.Folders.Count + 1;

                        page = CreateSystemPage(folder, PageTypeEnum.TrendConfigFirstPage);
                        folder.Pages.Add(page);
                        break;
                    // The trend values folder is built with the TrendConfigFirstPage page type and
                    // filled with one point per application trend by _createTrendValuesPage. This
                    // case and TrendConfigList keep whatever OrderInMenu the Folder constructor
                    // gives.
                    case FolderTypeEnum.TrendValues:
                        name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 4, 2);
                        folder = new Folder(name, name, folderType, addToMenu, level, _dispApp);

                        page = _createTrendValuesPage(folder, PageTypeEnum.TrendConfigFirstPage);
                        folder.Pages.Add(page);
                        break;
                    case FolderTypeEnum.TrendConfigList:
                        name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 4, 3);
                        folder = new Folder(name, name, folderType, addToMenu, level, _dispApp);

                        page = _createTrendConfigurePage(folder, PageTypeEnum.TrendConfigList);
                        folder.Pages.Add(page);
                        break;
		        }
	        }

	        return folder;
        }

        /// <summary>
        /// Builds a communication folder for the service object r; a null r falls back to the
        /// system-folder overload, including its reuse of an existing folder. The "as" casts turn
        /// an object of the wrong interface into null before it reaches the helper. The result is
        /// null when the display has no folder type for fType or when fType is not one of the five
        /// communication types.
        /// </summary>
        internal IFolder CreateSystemFolder(FolderTypeEnum fType, object r)
        {
            // si es null es una carpeta de sistema
            if (r == null)
                return CreateSystemFolder(fType);


            Folder folder = null;
            IFolderType folderType = _display.FoldersInfo.GetFolderType(fType);

            if (folderType != null)
            {
                switch (fType)
                {
                    case FolderTypeEnum.Modem:
                        folder = _createModemFolder(folderType, r as IModemResource);
                        break;
                    case FolderTypeEnum.SMSComm:
                        folder = _createSMSFolder(folderType, r as ISMSService);
                        break;
                    case FolderTypeEnum.FaxComm:
                        folder = _createFAXFolder(folderType, r as IFaxService);
                        break;
                    case FolderTypeEnum.WebComm:
                        folder = _createWebFolder(folderType, r as IWebService);
                        break;
                    case FolderTypeEnum.MailComm:
                        folder = _createMailFolder(folderType, r as IMailService);
                        break;
                }
            }

            return folder;
        }
        
        /// <summary>
        /// Removes the application's folder of the given type, if any, while folder events are
        /// frozen. The folder's menu-name text is removed from the application language set by its
        /// index, and the folder leaves the collection. The point labels of every point on its
        /// pages are then cleared. With no matching folder, only the freeze and unfreeze take
        /// place.
        /// </summary>
        internal void RemoveSystemFolder(FolderTypeEnum fType)
        {
            _dispApp.Folders.FreezeEvents();
            
            Folder folder = (Folder)_dispApp.Folders.Find(f => f.Type.Id == fType);
            if (folder != null)
            {
                ((ApplicationLanguageSet)_dispApp.Languages).RemoveTextByIndex(folder.MenuNameUTId, "");                

                _dispApp.Folders.Remove(folder);

                foreach (Page page in folder.Pages)
                {
                    foreach (IPoint point in page.Points)
                    {
                        page.ClearPointLabels(point);
                    }
                }

            }

            _dispApp.Folders.UnFreezeEvents();

            
        }
        
        /// <summary>
        /// Maps a system page type to its title text and creates the page through
        /// _createSystemPage, attached to the folder but not added to its page list. Page types
        /// outside the listed cases return null, so callers that add the result must only pass
        /// these types.
        /// </summary>
        internal IPage CreateSystemPage(Folder folder, PageTypeEnum pType)
        {
            IPage page = null;

            PagesInfo pi = (PagesInfo)_display.PagesInfo;

            IBuildersPool builderPool = _dispApp.BuildersPool;
            // One points builder from the application's pool serves the alarm and brand info
            // points below.
            IPointsBuilder pntBuilder = builderPool.GetBuilder<IPointsBuilder>();

            switch (pType)
            {
                case PageTypeEnum.Alarm:
                    string tmpStr = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 3, 5);
                    page = _createSystemPage(folder, pType, tmpStr);

                    tmpStr = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 3, 2);
                    // Centers the alarm text on the first row: with 20 columns and an 8-character
                    // text, x = (20 - 8) / 2 = 6. A text longer than the visual area gives a
                    // negative column.
                    int tmpX = (_display.VisualArea.Cols - tmpStr.Length)/2;
                    IPoint point = pntBuilder.CreatePoint(new Location(tmpX, 0), tmpStr);

                    page.Points.Add(point);

                    break;
                case PageTypeEnum.LanguagesSystem:
                    tmpStr = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 0, 2);
                    page = _createSystemPage(folder, pType, tmpStr);

                    break;
                case PageTypeEnum.ConfigMainMenu:
                    tmpStr = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 0, 1);
                    page = _createSystemPage(folder, pType, tmpStr);

                    break;
                case PageTypeEnum.BrandInfo:
                    tmpStr = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 26);
                    page = _createSystemPage(folder, pType, tmpStr);
                    
                    // agregar la info (nombre de la marca)
                    Location loc = new Location(4, 0);
                    // The brand text (1,1) becomes a point at column 4, row 0, and its label is
                    // then moved explicitly to the same place.
                    var aux = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 1);
                    IPoint info = pntBuilder.CreatePoint(loc, aux);
                    info.PointLabel.Move(loc.X, loc.Y);
                    page.Points.Add(info);

                    break;
                case PageTypeEnum.DateTimeSystem:
                    tmpStr = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 24);
                    page = _createSystemPage(folder, pType, tmpStr);
                    break;
                case PageTypeEnum.TrendConfigFirstPage:
                    tmpStr = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 4, 10);
                    page = _createSystemPage(folder, pType, tmpStr);
                    break;
                case PageTypeEnum.TrendConfigList:
                    tmpStr = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 4, 3);
                    page = _createSystemPage(folder, pType, tmpStr);
                    break;
            }

            return page;
        }
        #endregion

        #region privates
        /// <summary>
        /// Creates a page of the given system page type through CreatePage with that type's
        /// DefaultEntryState and the display's DefaultTimeout, then links it to the folder without
        /// adding it to folder.Pages. A page type that the display does not define leaves pt null,
        /// and reading DefaultEntryState then fails.
        /// </summary>
        private IPage _createSystemPage(Folder folder, PageTypeEnum pType, string pageName)
        {
            PagesInfo pi = (PagesInfo)_display.PagesInfo;
            PageType pt = (PageType)pi.GetPageType(pType);
            Page page = CreatePage(pageName, pi.GetPageType(pType), pt.DefaultEntryState, pi.DefaultTimeout);
            page.SetFolder(folder);

            return page;
        }
        
        /// <summary>
        /// Uses the parameter's name as the page name, or an empty name when no parameter is given.
        /// </summary>
        private IPage _createVirtualPage(Folder folder, PageTypeEnum pType, IParameter oIParam, string srvKey, bool addPage)
        {
            string name = (oIParam == null) ? "" : oIParam.Name;
            return _createVirtualPage(folder, pType, name, oIParam, srvKey, addPage);
        }
        
        /// <summary>
        /// Creates a page linked to the folder and, when the parameter exists and is
        /// DisplayChangeable, puts one point at the origin whose text comes from a
        /// ParameterStringSource keyed by srvKey. addPage decides whether the page is also added to
        /// folder.Pages. The service folders pass the parameter's own DisplayChangeable flag as
        /// addPage, so a fixed parameter leaves an empty page that is attached but not listed.
        /// </summary>
        private Page _createVirtualPage(Folder folder, PageTypeEnum pType, string pageMenuName, IParameter oIParam, string srvKey, bool addPage)
        {
            PagesInfo pi = (PagesInfo)_display.PagesInfo;
            PageType pt = (PageType)pi.GetPageType(pType);

            Page page = CreatePage(pageMenuName, pi.GetPageType(pType), pt.DefaultEntryState, pi.DefaultTimeout);
            page.SetFolder(folder);
            
            IPointsBuilder pntBuilder = _dispApp.BuildersPool.GetBuilder<IPointsBuilder>();
            if ((oIParam != null) && oIParam.DisplayChangeable)
            {
                IStringSource ipStr = new ParameterStringSource(oIParam, oIParam.Name, srvKey);
                IPoint pnt = pntBuilder.CreatePoint(new Location(0,0), ipStr);
    
                page.Points.Add(pnt);
            }

            if (page != null)
            {
                if (addPage)
                {
                    folder.Pages.Add(page);
                }
            }

            return page;
        }
        
        /// <summary>
        /// Adds a separator point only when the display's page info allows separators. The point is
        /// a row of dashes as wide as PageVirtualCols, for example 16 dashes on a 16-column page,
        /// placed at the origin.
        /// </summary>
        private void _addSeparator(Page page)
        {
            if (((PagesInfo)_display.PagesInfo).AllowsSeparators)
            {
                IPointsBuilder pntBuilder = _dispApp.BuildersPool.GetBuilder<IPointsBuilder>();

                IPoint pnt = pntBuilder.CreatePoint(new Location(0, 0), new string('-', _display.PagesInfo.PageVirtualCols));
                page.Points.Add(pnt);
            }
        }

        /// <summary>
        /// Adds one point at the origin whose text source is chosen by the object's type: a
        /// parameter, a contact, or a contact property. The property's key comes from
        /// _buildContactAddressKey using this page's type. The checks are separate ifs, so an
        /// object matching several interfaces ends with the last matching source. An object
        /// matching none reaches CreatePoint with a null source.
        /// </summary>
        private void _addIPString(Page page, object o, string text, string parentKey)
        {
            IPointsBuilder pntBuilder = _dispApp.BuildersPool.GetBuilder<IPointsBuilder>();
            IStringSource str = null;
            
            if (o is IParameter)
            {
                str = new ParameterStringSource(o as IParameter, text, parentKey);
            }
            
            if (o is IContact)
            {
                IContact ic = o as IContact;
                str = new ContactStringSource(ic, text, parentKey);
            }
            
            if (o is IContactProperty)
            {
                string conKey = _buildContactAddressKey(page.Type.Id, parentKey);
                str = new ContactPropertyStringSource(o as IContactProperty, text, conKey);
            }
            
            IPoint pnt = pntBuilder.CreatePoint(new Location(0, 0), str);
            page.Points.Add(pnt);
        }

        /// <summary>
        /// Tidies separators on a page so that none are stacked or at the edges. First, a separator
        /// directly followed by another is removed without advancing the index, so [S,S,S,P]
        /// becomes [S,S,P] and then [S,P]. Then a trailing separator and a leading one are removed,
        /// so [S,P,S] ends as [P]. A page holding only [S] loses it at the trailing check and then
        /// skips the leading check because it is empty.
        /// </summary>
        private void _alignVirtualPageSeparators(Page page)
        {
            var ps = page.Points;
            if ((ps == null) || (ps.Count == 0))
                return;
            
            //remove separators duplicated

            int ixPnt = 0;
            while (ixPnt < ps.Count)
            {
                IPoint ipnt = ps[ixPnt];
                if (ixPnt < ps.Count - 1)
                {
                    var ipntNext = ps[ixPnt + 1];
                
                    if ((ipnt.Type.Id == PointTypeEnum.Separator) && (ipntNext.Type.Id == PointTypeEnum.Separator))
                    {
                        page.Points.Remove(ipnt);
                        continue;
                    }
                }

                ixPnt++;
            }

            // si lo 1eo o lo ultimo es un separador, removerlo
            if (page.Points.Count >= 1)
            {
                var ipnt = page.Points[page.Points.Count - 1];
                if (ipnt != null)
                    if (ipnt.Type.Id == PointTypeEnum.Separator)
                    {
                        page.Points.Remove(ipnt);
                    }
            }

            if (page.Points.Count >= 1)
            {
                var ipnt = page.Points[0];
                if (ipnt != null)
                    if (ipnt.Type.Id == PointTypeEnum.Separator)
                    {
                        page.Points.Remove(ipnt);
                    }

            }
        }
        
        /// <summary>
        /// Puts every address book contact that has a property of serviceType onto one shared page,
        /// created on the first such contact with title (1,10) and added to the folder. Each
        /// contact adds a "User:" point for the contact and a "Num:" point for the property. When a
        /// contact lacks the property, its point, matched by the referenced item's key, is removed
        /// from the page. The page is dropped if it becomes empty, or its separators are realigned
        /// otherwise. Without an address book nothing changes.
        /// </summary>
        private void _createPhoneNumbersPages(Folder folder, DisplayControlApplication ctrlAppl, 
            PageTypeEnum pageType, eServiceType serviceType)
        {
            if (ctrlAppl.AddressBook == null)
                return;
            
            bool addSeparator = false;
            Page page = null;
            foreach (IGroup grst in ctrlAppl.AddressBook.Groups)
            {
                foreach (IContact ic in grst.Contacts)
                {
                    string parentKey = ic.Key;

                    IContactProperty ip = null;
                    // Only the first property of the wanted service type is used; further
                    // properties of that type on the same contact are ignored.
                    foreach (IContactProperty icp in ic.Properties)
                    {
                        if (icp.ServiceType == serviceType)
                        {
                            ip = icp;
                            break;
                        }
                    }

                    if (ip == null)
                    {
                        // buscar el contacto  y removerlo de la página
                        if (page != null)
                        {
                            foreach (IPoint pnt in page.Points)
                            {
                                StringDataPoint sdp = (pnt.DataPoint as StringDataPoint);
                                if ((sdp != null) && (sdp.ReferencedItem.Key == ic.Key))
                                {
                                    // Removes only the first matching point and leaves the loop at
                                    // once, which also avoids enumerating the collection after it
                                    // has changed.
                                    page.Points.Remove(pnt);
                                    break;
                                }
                            }


                            if (page.Points.Count == 0)
                            {
                                folder.Pages.Remove(page);
                            }
                            else
                            {
                                _alignVirtualPageSeparators(page);
                            }
                        }
                        continue;
                    }

                    if (page == null)
                    {
                        var tmp = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 10);
                        page = _createVirtualPage(folder, pageType, tmp, null, parentKey, true);
                        addSeparator = true;
                    }
                    else
                    {
                        // For an existing page, separators are realigned before deciding. A page
                        // that still has points after realignment ends with addSeparator false,
                        // and the check below then inserts a separator before the next contact
                        // pair.
                        _alignVirtualPageSeparators(page);
                        if (page.Points.Count > 0)
                        {
                            addSeparator = false;
                        }
                        else
                        {
                            addSeparator = true;
                        }
                    }

                    if (!addSeparator)
                    {
                        _addSeparator(page);
                        addSeparator = false;
                    }

                    _addIPString(page, ic, "User:", parentKey);
                    _addIPString(page, ip, "Num:", parentKey);
                }
            }
        }

        /// <summary>
        /// Returns the GlobalKey part before its last backslash: "A\B\C" gives "A\B", and a key
        /// without a backslash gives an empty string. The result is used as the parent key of the
        /// parameter's string source.
        /// </summary>
        private string _buildParamterKey(IParameter param)
        {
            int ix = param.GlobalKey.LastIndexOf(@"\");
            string parentRef = "";
            if (ix >= 0)
            {
                parentRef = param.GlobalKey.Substring(0, ix);
            }

            return parentRef;
        }
       
        /// <summary>
        /// Builds "A\" + parentKey + "\" + the service code of the page type. For example, the SMS
        /// page with parentKey "K7" gives "A\K7\F4". Page types other than the four listed end with
        /// the trailing backslash and no code.
        /// </summary>
        private string _buildContactAddressKey(PageTypeEnum pt, string parentKey)
        {
            string conKey = "A" + @"\" + parentKey + @"\";
            switch (pt)
            {
                case PageTypeEnum.MailComm:
                    conKey += MAIL_CODE;
                    break;
                case PageTypeEnum.SMSComm:
                    conKey += SMS_CODE;
                    break;
                case PageTypeEnum.WebComm:
                    conKey += WEB_CODE;
                    break;
                case PageTypeEnum.FAXComm:
                    conKey += FAX_CODE;
                    break;
            }

            return conKey;
        }
            
        /// <summary>
        /// Collects, on a single mail page titled with text (1,20), one "E-mail:" point for the
        /// first email property of each contact across all groups. The page is created and added to
        /// the folder only when the first contact with an email property is found, so an address
        /// book without any yields no page.
        /// </summary>
        private void _createEmailPage(Folder folder, DisplayControlApplication ctrlAppl)
        {
            if (ctrlAppl.AddressBook == null)
                return;

            Page page = null;

            foreach (IGroup grst in ctrlAppl.AddressBook.Groups)
            {
                foreach (IContact ic in grst.Contacts)
                {
                    string parentKey = ic.Key;
                    
                    IContactProperty ip = null;
                    foreach (IContactProperty icp in ic.Properties)
                    {
                        if (icp.ServiceType == eServiceType.Email)
                        {
                            ip = icp;
                            break;
                        }
                    }

                    if (ip != null)
                    {
                        if (page == null)
                        {
                            string tmp = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 20);
                            page = (Page)_createSystemPage(folder, PageTypeEnum.MailComm, tmp);
                            folder.Pages.Add(page);
                        }

                        _addIPString(page, ip, "E-mail:", parentKey);
                    }
                }
            }
        }
        
        /// <summary>
        /// The modem folder's menu inclusion depends only on the folder type's AllowsSendToMenu,
        /// with no check of the menu item count. It gets a page for the init string and one for the
        /// card PIN, each listed in the folder only when that parameter is DisplayChangeable.
        /// </summary>
        private Folder _createModemFolder(IFolderType ft, IModemResource modem)
        {
            string name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 2);
            Folder folder = new Folder(name, name, ft, ft.AllowsSendToMenu, 
                                                    _display.AccountsInfo.GetLevel(0), _dispApp);

            _createVirtualPage(folder, PageTypeEnum.Modem,
                               modem.InitString, MODEM_CODE, modem.InitString.DisplayChangeable);

            _createVirtualPage(folder, PageTypeEnum.Modem,
                               modem.CardPin, MODEM_CODE, modem.CardPin.DisplayChangeable);
            return folder;
        }

        /// <summary>
        /// The web folder gets an authentication page named after the couples parameter, holding
        /// the changeable login and password points of each couple, followed by a page for the IP
        /// address. An exception while filling the couples is written to the console and does not
        /// stop the folder from being returned with its IP address page.
        /// </summary>
        private Folder _createWebFolder(IFolderType ft, IWebService web)
        {
            string name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 5);
            Folder folder = new Folder(name, name, ft, ft.AllowsSendToMenu, 
                                                        _display.AccountsInfo.GetLevel(0), _dispApp);

            name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 5);
            Page page = (Page)_createSystemPage(folder, PageTypeEnum.WebComm, name);
            page.Name = web.AutenticationCouples.Name;
            folder.Pages.Add(page);

            try{
                // Starting at true means the first couple gets no leading separator; after each
                // couple the flag is false, so every later couple is preceded by a separator where
                // the display allows them.
                bool addSeparator = true;
                foreach (IParameter acp in web.AutenticationCouples.NestedParameters)
                {
                    IParameter ai_l = (IParameter)acp.Fields[AUTH_COUPLE_ID_LOGIN];
                    // The parent key for both the login and the password points is derived from
                    // the login parameter's GlobalKey.
                    string parentRef = _buildParamterKey(ai_l);

                    //agregar separador
                    if (!addSeparator)
                    {
                        _addSeparator(page);
                    }
                    
                    if (ai_l.DisplayChangeable)
                    {
                        _addIPString(page, ai_l, null, parentRef);
                    }


                    IParameter ai_p = (IParameter)acp.Fields[AUTH_COUPLE_ID_PASSWORD];
                    
                    if (ai_p.DisplayChangeable)
                    {
                        _addIPString(page, ai_p, null, parentRef);
                    }

                    addSeparator = false;
                }
            }catch (Exception e){ Console.WriteLine(e.StackTrace);}
            
            _createVirtualPage(folder, PageTypeEnum.WebComm,
                                web.IPAddress, WEB_CODE, web.IPAddress.DisplayChangeable);

            return folder;
        }

        private Folder _createFAXFolder(IFolderType ft, IFaxService fax)
        {
            string name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 25);
            Folder folder = new Folder(name, name, ft, ft.AllowsSendToMenu, 
                                                    _display.AccountsInfo.GetLevel(0), _dispApp);
            _createVirtualPage(folder, PageTypeEnum.FAXComm, 
                                fax.Location, FAX_CODE, fax.Location.DisplayChangeable);
            
            DisplayControlApplication dispCtrl = _dispApp.ControlApplication as DisplayControlApplication;
            _createPhoneNumbersPages(folder, dispCtrl, PageTypeEnum.FAXComm, eServiceType.Fax);

            

            return folder;
        }

        private Folder _createSMSFolder(IFolderType ft, ISMSService sms)
        {
            string name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 3);
            Folder folder = new Folder(name, name, ft, ft.AllowsSendToMenu, 
                                                    _display.AccountsInfo.GetLevel(0), _dispApp);
            _createVirtualPage(folder, PageTypeEnum.SMSComm, 
                                sms.Location, SMS_CODE, sms.Location.DisplayChangeable);

            DisplayControlApplication dispCtrl = _dispApp.ControlApplication as DisplayControlApplication;
            _createPhoneNumbersPages(folder, dispCtrl, PageTypeEnum.SMSComm, eServiceType.Sms);

            _createVirtualPage(folder, PageTypeEnum.SMSComm, 
                                sms.ServiceCenter, SMS_CODE, sms.ServiceCenter.DisplayChangeable);

            return folder;
        }
        
        /// <summary>
        /// The mail folder is built in this order: a location page, an optional delivery failure
        /// address page, an ISP page with the SMTP server, telephone and authentication couple of
        /// every access entry, and finally the address book e-mail page. The page order in the
        /// folder follows this sequence, except that the virtual pages are listed only when their
        /// parameter is DisplayChangeable.
        /// </summary>
        private Folder _createMailFolder(IFolderType ft, IMailService mail)
        {
            string name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 4);
            Folder folder = new Folder(name, name, ft, ft.AllowsSendToMenu, 
                                                    _display.AccountsInfo.GetLevel(0), _dispApp);
            _createVirtualPage(folder, PageTypeEnum.MailComm, 
                                mail.Location, MAIL_CODE, mail.Location.DisplayChangeable);

            IParameter aip = mail.DeliveryFailureAddress;
            if (aip != null)
            {
                // create the page
                _createVirtualPage(folder, PageTypeEnum.MailComm, 
                                    aip, MAIL_CODE, mail.DeliveryFailureAddress.DisplayChangeable);
            }


            name = ((LanguagesInfo)_dispApp.Display.LanguagesInfo).GetApplicationTextString(_dispApp.MasterLanguage, 1, 20);
            Page isp = (Page)_createSystemPage(folder, PageTypeEnum.MailComm, name);
            // The ISP page's title text (1,20) is replaced by the name of the ISP access
            // parameter.
            isp.Name = mail.ISPAccesParameter.Name;
            folder.Pages.Add(isp);

                    
                // A freshly created page has no points, so the first entry gets no separator.
                // addSeparator turns false only once an entry adds a point, so each later entry is
                // preceded by a separator as soon as an earlier entry contributed anything.
                bool addSeparator = (isp.Points.Count == 0);


                IParameter ph;
                IParameter aci;
                int ix = 1;
                foreach (IParameter isi in mail.ISPAccesParameter.NestedParameters)
                {
                    ph = (IParameter)isi.Fields[int.Parse(MAIL_PARAM_ID_ISP_SMTP_SERVER)];
                    // This parent key, taken from the SMTP server parameter, is also used for the
                    // telephone point. The couple's login and password get their own key from the
                    // login parameter.
                    string parentRef = _buildParamterKey(ph);

                    if (!addSeparator)
                    {
                        _addSeparator(isp);
                    }

                    if ((ph != null) && ph.DisplayChangeable)
                    {
                        _addIPString(isp, ph, null, parentRef);    
                        addSeparator = false;
                    }

                    ph = (IParameter)isi.Fields[int.Parse(MAIL_PARAM_ID_ISP_TELEPHONE)];

                    if ((ph != null) && ph.DisplayChangeable)
                    {
                        _addIPString(isp, ph, null, parentRef);
                        addSeparator = false;
                    }
                    
                    
                        aci = (IParameter)isi.Fields[int.Parse(MAIL_PARAM_ID_ISP_AUTH_COUPLE)];

                        // The couple's own DisplayChangeable flag gates its login and password
                        // together; those two are then added whenever present, without checking
                        // their individual flags.
                        if ((aci != null) && aci.DisplayChangeable)
                        {
                            IParameter ai_l = (IParameter)aci.Fields[AUTH_COUPLE_ID_LOGIN];
                            parentRef = _buildParamterKey(ai_l);
                            if (ai_l != null)
                            {
                                _addIPString(isp, ai_l, null, parentRef);
                            }

                            IParameter ai_p = (IParameter)aci.Fields[AUTH_COUPLE_ID_PASSWORD];

                            if (ai_p != null)
                            {
                                _addIPString(isp, ai_p, null, parentRef);
                            }
                            
                            addSeparator = false;
                            
                        }
                        
                    ix++;
                }
            
            DisplayControlApplication dispCtrl = _dispApp.ControlApplication as DisplayControlApplication;
            _createEmailPage(folder, dispCtrl);

            return folder;
        }

        
        #region Trends
        /// <summary>
        /// Builds the trend values page from a system page and adds one point per application
        /// trend, resolving the trended item through the control application by the related trend's
        /// key. Only created points count toward MaxTrends; for example, with a limit of 4, a trend
        /// whose point builder returns null does not use up a slot.
        /// </summary>
        private Page _createTrendValuesPage(Folder trenvdValuesFolder, PageTypeEnum pageType)
        {
            int count = 0;
            Page resultPage = (Page)CreateSystemPage(trenvdValuesFolder, pageType);
            
            IPointsBuilder pntBuilder = _dispApp.BuildersPool.GetBuilder<IPointsBuilder>();

            foreach (IApplicationTrend appTrend in _dispApp.ApplicationTrends)
            {
                if (count >= _display.TrendsInfo.MaxTrends)
                    break;

                IApplicationItem applItem = ((DisplayControlApplication)_dispApp.ControlApplication).GetItemFromKey(appTrend.RelatedTrend.Key);

                IPoint point = _createTrendValuesPoint(applItem, appTrend.DisplayName, pntBuilder);

                if (point != null)
                {
                    resultPage.Points.Add(point);
                    count = count + 1;
                }

            }

            return resultPage;
        }

        /// <summary>
        /// Builds the trend configuration page in two parts. First come the changeable parameters
        /// of the control application's first Trend_system_event event. Then come one cycle or
        /// memory parameter per application trend, taken from the first device's trends
        /// configuration. A separator is added once between the parts when the first part placed
        /// any point, and MaxTrends limits only the second part.
        /// </summary>
        private Page _createTrendConfigurePage(Folder trenvdValuesFolder, PageTypeEnum pageType)
        {
            int count = 0;
            bool addSeparator = false;
            
            Page resultPage = (Page)CreateSystemPage(trenvdValuesFolder, pageType);

            IPointsBuilder pntBuilder = _dispApp.BuildersPool.GetBuilder<IPointsBuilder>();

            ILogicEvent eventTrendMode = (_dispApp.ControlApplication.Events.Find(ev => ev.Type == eEventType.Trend_system_event));

            if (eventTrendMode != null)
            {
                bool tagEnabled = false;
                bool enableShortTermTrend = false;
                // The flags are updated when their state is reached and persist for later states.
                // State 0 sets tagEnabled when its parameter with base key "11" has the value 2,
                // and state 1 copies its IsEnabled into enableShortTermTrend. Parameters of states
                // handled before state 1 therefore see the flag still false and skip base key
                // "20".
                foreach (ITrendEventState state in eventTrendMode.States)
                {
                    switch (state.Value)
                    {
                        case 0:
                            foreach (IParameter param in state.EventParameters)
                            {
                                if ((_baseKey(param.Key) == "11") && (param.GetValue<int>() == 2))
                                    tagEnabled = true;
                            }
                            break;
                        case 1:
                            enableShortTermTrend = state.IsEnabled;
                            break;
                    }
                    
                    foreach (IParameter param in state.EventParameters)
                    {
                        if (param.DisplayChangeable)
                        {
                            string baseKey = _baseKey(param.Key);
                            if (tagEnabled && (baseKey == "10"))
                                continue;

                            if (!enableShortTermTrend && (baseKey == "20"))
                                continue;

                            // Unlike the trend parameters below, this parameter is not cloned, so
                            // the new key is written onto the event's own parameter object.
                            // Because _baseKey reads only the last segment, a later call on it
                            // still returns the same base key.
                            IApplicationItem tmp = param;

                            // Base key "20" goes under the "TE2" prefix and every other base key
                            // under "TE1"; for example, "10" becomes "TE1\10".
                            if (baseKey == "20")
                            {
                                tmp.Key = "TE2" + @"\" + baseKey;
                            }
                            else
                            {
                                tmp.Key = "TE1" + @"\" + baseKey;
                            }

                            IPoint point = _createTrendConfigPoint(tmp, pntBuilder, 3);
                            
                            if (point != null)
                            {
                                resultPage.Points.Add(point);
                                addSeparator = true;
                            }
                        }
                    }
                }
            }

            // Uses the device of the first device application, so at least one device application
            // must exist when this page is built.
            var devAppl = _dispApp.ControlApplication.DeviceApplications[0];
            IDevice dev = devAppl.Device;
            
            IParameters trendsParams = dev.TrendsConfiguration.Parameters;
            int ixTrend = 1;
            // ixTrend follows each trend's position in ApplicationTrends, counting trends that add
            // no point as well. The third trend with parameter key "01" is therefore keyed
            // "TR3\01". The shared configuration parameter is cloned for every trend so that each
            // point has its own key.
            foreach (IApplicationTrend appTrend in _dispApp.ApplicationTrends)
            {
                if (count >= _display.TrendsInfo.MaxTrends)
                    break;

                if (appTrend.RelatedTrend.Mode == eTrendMode.BuildInAtCycle)
                {
                    IParameter tmo = trendsParams.Find(p=> (p.Key == "01"));

                    if ((tmo != null) && tmo.DisplayChangeable)
                    {
                        IApplicationItem tmp = CloningUtility.Clone<IParameter>(tmo);
                        tmp.Key = "TR" + ixTrend + @"\" + tmo.Key;

                        if (addSeparator)
                        {
                            _addSeparator(resultPage);
                            addSeparator = false;
                        }

                        IPoint point = _createTrendPoint(tmp, appTrend.DisplayName, pntBuilder, 4, 3, 8);

                        if (point != null)
                        {
                            resultPage.Points.Add(point);
                            count = count + 1;
                        }
                    }

                }

                // A StoreInMemory trend uses the configuration parameter whose key equals the
                // MAIL_PARAM_ID_ISP_SMTP_SERVER constant; a trend with neither mode adds nothing
                // but still advances ixTrend.
                if (appTrend.RelatedTrend.Mode == eTrendMode.StoreInMemory)
                {
                    IParameter tmo = trendsParams.Find(p=> (p.Key == MAIL_PARAM_ID_ISP_SMTP_SERVER));

                    if ((tmo != null) && tmo.DisplayChangeable)
                    {
                        IApplicationItem tmp = CloningUtility.Clone<IParameter>(tmo);
                        tmp.Key = "TR" + ixTrend + @"\" + tmo.Key;

                        if (addSeparator)
                        {
                            _addSeparator(resultPage);
                            addSeparator = false;
                        }

                        IPoint point = _createTrendPoint(tmp, appTrend.DisplayName, pntBuilder, 4, 3, 8);

                        if (point != null)
                        {
                            resultPage.Points.Add(point);
                            count = count + 1;
                        }
                    }
                }
                ixTrend = ixTrend + 1;
            }

            return resultPage;
               
        }
                
        
        /// <summary>
        /// Value points keep the builder's data size (-1 skips the override), carry the trend's
        /// display name as label, and place the value 7 columns and the unit 3 columns from the
        /// right edge.
        /// </summary>
        private IPoint _createTrendValuesPoint(IApplicationItem trendedPoint, string ptName, IPointsBuilder ptBuilder)
        {
            return _createTrendPoint(trendedPoint, ptName, ptBuilder, -1, 3, 7);
        }

        /// <summary>
        /// Configuration points keep the builder's label, get the given data size, and place the
        /// value 8 columns and the unit 3 columns from the right edge.
        /// </summary>
        private IPoint _createTrendConfigPoint(IApplicationItem trendedPoint, IPointsBuilder ptBuilder, int datasize)
        {
            return _createTrendPoint(trendedPoint, null, ptBuilder, datasize, 3, 8);
        }

        /// <summary>
        /// Returns the text after the last backslash, or the whole key when there is none, since
        /// LastIndexOf gives -1 and the substring then starts at 0. For example, "TE1\10" gives
        /// "10".
        /// </summary>
        private static string _baseKey(string key)
        {
            return key.Substring(key.LastIndexOf('\\') + 1);
        }

        /// <summary>
        /// Creates a point bound to the item at the origin and returns null unchanged when the
        /// builder gives none. A positive datasize is written to the numeric data point, and a
        /// non-null name becomes the flattened point label. The value label is placed at
        /// PageVirtualCols - valueColOffset: 20 columns with an offset of 8 give column 12, while a
        /// 6-column page keeps column 6 because the width is not larger than the offset.
        /// </summary>
        private IPoint _createTrendPoint(IApplicationItem trendedPoint, string ptName, IPointsBuilder ptBuilder, 
                        int datasize, int uomColOffset, int valueColOffset)
        {
            IPoint point = ptBuilder.CreatePoint(new Location(0, 0), trendedPoint);

            if (point == null)
                return point;

            if (datasize > 0)
            {
                ((NumericDataPoint)point.DataPoint).DataSize = datasize;
            }

            if (ptName != null)
            {
                ((DataPoint)point.DataPoint).PointLabel = _display.CharactersInfo.GetFlat(ptName);
            }

            int tmp = ((_display.PagesInfo.PageVirtualCols > valueColOffset) ? _display.PagesInfo.PageVirtualCols - valueColOffset : _display.PagesInfo.PageVirtualCols);
            
            ((LocalizedLabel)((InfoPoint)point).PointValueLabel).CurrentLocation = new Location(tmp, 0);

            // Only numeric input and output, pulser and progress bar points have a unit label. It
            // is placed at PageVirtualCols - uomColOffset (column 17 of 20 for an offset of 3),
            // and the data point's unit text is set to the flattened label value.
            if ((point.Type.Id == PointTypeEnum.NumericInput) || (point.Type.Id == PointTypeEnum.NumericOuput) ||
                (point.Type.Id == PointTypeEnum.Pulser) || (point.Type.Id == PointTypeEnum.ProgressBar))
            {
                tmp = ((_display.PagesInfo.PageVirtualCols > uomColOffset) ? _display.PagesInfo.PageVirtualCols - uomColOffset : _display.PagesInfo.PageVirtualCols);
                ((LocalizedLabel)((NumericPoint)point).UoMLabel).CurrentLocation = new Location(tmp, 0);
                ((NumericDataPoint)point.DataPoint)._uomLabel = _display.CharactersInfo.GetFlat(((NumericPoint)point).UoMLabel.Value);
            }

            return point;
        }
        #endregion
        #endregion
    }
}
