/*
 * Builds the PAGE area of the application table as a hex-character stream: a header with the page
 * count, then one record per exported page holding fixed fields and the page's info-point stream.
 * Compile walks the exported folders; scheduler folders yield up to three pages built from streams
 * SchedulerCompiler leaves in the scheduler container, and other folders go through
 * CompileFolderPages and CompileSinglePage. A running byte offset and a page counter are shared by
 * these calls and reset on each Compile. The area goes to the ApplicationTable, where GetLog reads
 * it, and each page's Index is written onto the page for ResourceCompiler's menu items.
 */
using System;
using System.Text;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Schedulers;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    /// <summary>
    /// This class represents the Page area compiler.
    /// It implements IAreaCompiler interface.
    /// </summary>
    internal class PageCompiler: IAreaCompiler
    {
        #region Private Fields
        /// <summary>
        /// Application whose folders, pages, LEDs and schedulers are compiled; SetApplication
        /// replaces it so one instance can be reused.
        /// </summary>
        private IDisplayApplication _appl;
        /// <summary>
        /// Receives the finished PAGE area through SetArea and serves it back to the log methods
        /// through GetArea.
        /// </summary>
        private ApplicationTable _container;

        /// <summary>
        /// Set from the argument of each Compile call; while false, _addLog and _insertLog record
        /// nothing and GetLog returns a placeholder message.
        /// </summary>
        private Boolean _logEnabled;

        /// <summary>
        /// Text log, created together with _logXMLString on first use by _addLog or _insertLog so
        /// the two stay line-for-line parallel.
        /// </summary>
        private StringBuilder _logTXTString;

        /// <summary>
        /// XML twin of _logTXTString; each entry is the same tag and content wrapped as an element.
        /// </summary>
        private StringBuilder _logXMLString;

        /// <summary>
        /// Pages emitted in the last Compile, counted in CompileFolderPages and
        /// CompileSchedulerPage; it ends equal to the page count written in the header.
        /// </summary>
        private Int32 _compiledPages; 

        /// <summary>
        /// Running byte offset into the PAGE area, pointing just past the most recently compiled
        /// page. It starts at 2 because the header is two one-byte fields, and each page adds its
        /// 10 fixed bytes plus half its info-point stream length.
        /// </summary>
        private Int32 _nextPageOffset = 2;
        #endregion

        #region Constructor
        /// <summary>
        /// This constructor takes two parameters. One is the associated application which needs 
        /// to be compiled and the other is the reference to ApplicationTable class.
        /// 
        /// This class needs to be Internal for multiple concurrent applications issues.
        /// The compilation of multiple apps could cause a mutual interaction between objects. 
        /// We cannot protect the method "Compile" because it are accessed by the User Interface 
        /// and a big amount of code is needed. We just don't need anybody else to access these
        /// sub-classes directly.
        /// </summary>
        /// <param name="appl">Associated application TO BE COMPILED!</param>
        /// <param name="table">Reference to ApplicationTable class.</param>
        internal PageCompiler(IDisplayApplication appl, ApplicationTable table)
        {
            this._appl = appl;
            this._container = table;

            // Logging stays off until Compile supplies its own flag.
            this._logEnabled = false;

        }
        #endregion

        #region IAreaCompiler Implementation

        /// <summary>
        /// Set Application to Compile
        /// </summary>
        /// <param name="app">IDisplayApplication</param>
        public void SetApplication(IDisplayApplication app)
        {
            // Only the application is swapped; the container and the logging state are kept.
            this._appl = app;
        }

        /// <summary>
        /// This method tells the compiler to compile the entire area with its objects and update 
        /// the ApplicationTable class reference.
        /// </summary>
        /// <param name="logEnabled">
        /// if true compiler will log representation of compiled application and will include this 
        /// log in the "Trace" object returned by "Compile" method
        /// </param>
        /// <returns>The compiled Page area</returns>
        public StringBuilder Compile(Boolean logEnabled)
        {
            // Both counters are reset here, so every Compile lays out offsets from the start of a
            // fresh area instead of continuing the previous run.
            _compiledPages = 0;
            _nextPageOffset = 2;
            this._logEnabled = logEnabled;

            StringBuilder sbCompile = new StringBuilder();
            StringBuilder sbPages = new StringBuilder();
            // Character info supplies ToHex, which formats every numeric field in the area.
            ICompilableCharactersInfo _charsInfo = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            Int32 nPages = 0;
            Int32 nPagesInFolder;

            Int32 folderIndex = 0;
            Int32 folderMenuIndex = 0;

            // First pass: counts folders that are visible in the menu and not virtual, capped at
            // the display's MaxMenuItems; with 5 such folders and a cap of 4 the result is 4. The
            // count is added to the info-point count of every menu page.
            foreach (IFolder f in _appl.Folders)
            {
                //if the current folder is menu
                //we need to count only visible folders
                if (f.IsVisibleInMenu == true)
                {
                    if (folderMenuIndex < _appl.Display.FoldersInfo.MaxMenuItems && (f.IsVirtual ==  false))
                    {
                        folderMenuIndex++;
                    }
                }
            }

            // Second pass emits the pages. Only exported folders reach the end of the loop body,
            // so folderIndex numbers exported folders only and a skipped folder leaves no gap.
            foreach (IFolder f in _appl.Folders)
            {
                if (f.IsToExport() == false)
                {
                    continue;
                }

                // Reset per folder so that only the first page emitted for a folder carries the
                // folder-start flag and the folder's page count.
                Boolean isFirstInFolder = true;
                // Default page count for the folder; the scheduler branch overrides it with the
                // number of scheduler types present.
                nPagesInFolder = f.CountActivePages;

                switch (f.Type.Id)
                {
                    case FolderTypeEnum.Schedulers:

                        Int32 calendarSchedulersNum = 0;
                        Int32 onOffSchedulersNum = 0;
                        Int32 weekSchedulersNum = 0;

                        // Counts active schedulers of each of the three types; an inactive
                        // scheduler contributes nothing.
                        foreach (IApplicationScheduler scheduler in _appl.ApplicationSchedulers)
                        {
                            if (scheduler.IsActive)
                            {
                                if (scheduler.Type.Id == PointTypeEnum.ExceptionDay)
                                {
                                    calendarSchedulersNum++;
                                }

                                if (scheduler.Type.Id == PointTypeEnum.OnOffScheduler)
                                {
                                    onOffSchedulersNum++;
                                }

                                if (scheduler.Type.Id == PointTypeEnum.WeekScheduler)
                                {
                                    weekSchedulersNum++;
                                }
                            }
                        }

                        // One page per scheduler type with at least one active scheduler, e.g. two
                        // calendar and one week scheduler give 2 pages, not 3.
                        nPagesInFolder =
                            (calendarSchedulersNum > 0 ? 1 : 0)
                                + (onOffSchedulersNum > 0 ? 1 : 0)
                                + (weekSchedulersNum > 0 ? 1 : 0);

                        // These are the streams SchedulerCompiler stores in the application's
                        // scheduler container; if it has not run for this application, whatever
                        // the container held before is used.
                        ICompilableSchedulerContainer schedulersContainer =
                             (_appl as ICompilableDisplayApplication).SchedulersContainer;

                        // Pages are emitted in the fixed order calendar, on/off, week; each
                        // scheduler count is written as that page's info-point count.
                        if (calendarSchedulersNum > 0)
                        {
                            String streamCalendar = schedulersContainer.CalendarSchedulerStream;
                            String pageCalendar = this.CompileSchedulerPage(PageTypeEnum.CALENDAR_SCHEDULER_PAGE, nPages,
                                folderIndex, nPagesInFolder, isFirstInFolder, calendarSchedulersNum, streamCalendar).ToString();

                            sbPages.Append(pageCalendar);
                            isFirstInFolder = false;
                            nPages++;
                        }
                        if (onOffSchedulersNum > 0)
                        {
                            String streamOnOff = schedulersContainer.OnOffSchedulerStream;
                            String pageOnOff = this.CompileSchedulerPage(PageTypeEnum.ON_OFF_SCHEDULER_PAGE,
                                nPages, folderIndex, nPagesInFolder, isFirstInFolder,
                                onOffSchedulersNum, streamOnOff).ToString();

                            sbPages.Append(pageOnOff);
                            isFirstInFolder = false;
                            nPages++;
                        }
                        if (weekSchedulersNum > 0)
                        {
                            String streamWeek = schedulersContainer.WeekSchedulerStream;
                            String pageWeek = this.CompileSchedulerPage(PageTypeEnum.WEEK_SCHEDULER_PAGE, nPages,
                                folderIndex, nPagesInFolder, isFirstInFolder, weekSchedulersNum, streamWeek).ToString();

                            sbPages.Append(pageWeek);
                            isFirstInFolder = false;
                            nPages++;
                        }

                        break;

                    case FolderTypeEnum.RESOURCE:
                    case FolderTypeEnum.ALARM_CONTROL_TREE:
                    case FolderTypeEnum.CLOCK:
                    case FolderTypeEnum.EVENT:
                    case FolderTypeEnum.SCHEDULER:
                    case FolderTypeEnum.ALARM:
                        // Returns how many active pages the folder produced; nPages advances by
                        // that many so the next folder's pages continue the global numbering.
                        Int32 numPage = this.CompileFolderPages(f, nPages, folderMenuIndex, folderIndex, nPagesInFolder, 
                            isFirstInFolder, ref sbPages);
                        if (numPage > 0)
                        {
                            nPages += numPage;
                            isFirstInFolder = false;                            
                        }                     
                        break;

                    case FolderTypeEnum.MATH_LOGIC:
                    case FolderTypeEnum.MODBUS_CLIENT:
                    case FolderTypeEnum.BACNET_CLIENT:
                        Int32 num1 = this.CompileFolderPages(f, nPages, folderMenuIndex, folderIndex, nPagesInFolder, 
                            isFirstInFolder, ref sbPages);
                        if (num1 > 0)
                        {
                            nPages += num1;
                            isFirstInFolder = false;
                        }
                        break;

                    default:
                        Int32 num = this.CompileFolderPages(f, nPages, folderMenuIndex, folderIndex, nPagesInFolder, 
                            isFirstInFolder, ref sbPages);
                        if (num > 0)
                        {
                            nPages += num;
                            isFirstInFolder = false;
                        }
                        break;
                }

                folderIndex++;
            }
            
            //Add page header
            String offset = _charsInfo.ToHex(18, 2);
            // Header: the fixed value 18 and the page count, one field each, ahead of all page
            // records; these two one-byte fields are why _nextPageOffset starts at 2.
            String numberOfPages = _charsInfo.ToHex(nPages, 2);                        
            sbCompile.Append(offset);
            sbCompile.Append(numberOfPages);
            sbCompile.Append(sbPages.ToString());

            //Add to log
            _insertLog(2, "PageHeader", 0, offset + numberOfPages);

            // Stores the area in the container; GetLog reads it from there, so the log reflects
            // the last Compile.
            this._container.SetArea(eDBTableType.PAGE, sbCompile);

           //Return compilation
            return sbCompile;
        }

        /// <summary>
        /// Get the log of the last compilation.
        /// </summary>
        /// <param name="type">The format type required.</param>
        /// <returns>A StringBuilder containing a textual rapresentation of the compiled area.</returns>
        public StringBuilder GetLog(eLogFormat type)
        {
            // Any format other than Txt gets the XML log.
            if (type == eLogFormat.Txt)
                return this._getTextualLog();

            return this._getXMLLog();
        }
        #endregion #region IAreaCompiler Implementation

        #region Private Methods

        /// <summary>
        /// Compiles every active page of one folder, appending each record to sbPages, and returns
        /// how many were compiled. Indices continue from pageIndex: with pageIndex 3 and pages
        /// active, inactive, active, the pages get indices 3 and 4 and the method returns 2.
        /// Inactive pages get no index and no record.
        /// </summary>
        private Int32 CompileFolderPages( IFolder folder, Int32 pageIndex, Int32 numMenus, Int32 folderIndex, Int32 numberOfPages, Boolean isFirstInFolder, ref StringBuilder sbPages)
        {
            Int32 pagesNum = 0;
            //Compile folder
            foreach (IPage page in folder.Pages)
            {
                if (page.IsActive == false)
                {
                    continue;
                }

                (page as ICompilablePage).Index = pageIndex + pagesNum;

                // Menu pages also count the menu entries from Compile's first pass, e.g. 4 info
                // points plus 3 menus gives 7.
                Int32 numberOfIP = page.CountActiveInfoPoints;
                if (page.Type.Id == PageTypeEnum.MENU_PAGE)
                {
                    numberOfIP = numberOfIP + numMenus;
                }
               
                String pageStr = this.CompileSinglePage(page, pageIndex + pagesNum, folderIndex, 
                    numberOfPages, isFirstInFolder, numberOfIP, numMenus).ToString();

                sbPages.Append(pageStr);
                // isFirstInFolder is a local copy, so clearing it here only affects later pages of
                // this folder; Compile tracks its own flag from the returned count.
                isFirstInFolder = false;

                pagesNum++;
                _compiledPages++;
                
            }
           return pagesNum;
        }
        
        /// <summary>
        /// This method supports the compilation of multiple pages belonging the same folder.
        /// </summary>
        /// <param name="page">Page to compile</param>
        /// <param name="pageIndex">Index of the compiled page in the Application pages collection</param>
        /// <param name="folderIndex">Index of the folder containing the page</param>
        /// <param name="numberOfPages">Number of pages in folder</param>
        /// <param name="isFirstInFolder">True is the page is the first of the page folder</param>
        /// <returns>The compiled page</returns>
        private StringBuilder CompileSinglePage(IPage page, Int32 pageIndex, Int32 folderIndex, 
            Int32 numberOfPages, Boolean isFirstInFolder, Int32 numberOfIP, Int32 numMenus)
        {
            StringBuilder sbPage = new StringBuilder();

            // Firmware type code, with custom, password and logout pages mapped to the custom code
            // by _getPageType.
            Int32 iPageFW = this._getPageType(page);
            ICompilableCharactersInfo _charsInfo = _appl.Display.CharactersInfo as ICompilableCharactersInfo;

            Int32 timeout;
            Int32 maxRow = _appl.Display.PagesInfo.PageVirtualRows;
            // A menu page with no menu entries takes type code 3 when its last used row exceeds
            // PageVirtualRows, and 2 otherwise.
            if ((page.Type.Id == PageTypeEnum.MENU_PAGE) && (numMenus == 0))
            {
                if (page.LastUsedRow > maxRow)
                    iPageFW = 3;
                else
                    iPageFW = 2;
            }
            // A text page that fits within PageVirtualRows also takes type code 2; one that does
            // not keeps its own code.
            if ((page.Type.Id == PageTypeEnum.TEXT_PAGE) && (page.LastUsedRow <= maxRow))
            {
                iPageFW = 2;
            }
            
            // The first page of a folder sets bit 7 of the type code and carries the folder's page
            // count, e.g. code 5 becomes 133 (0x85); later pages write 00 in the count field.
            if (isFirstInFolder == true)
            {
                iPageFW = iPageFW | 128;
                sbPage.Append(_charsInfo.ToHex(iPageFW, 2));
                sbPage.Append(_charsInfo.ToHex(numberOfPages, 2));
            }
            else
            {
                sbPage.Append(_charsInfo.ToHex(iPageFW, 2));
                sbPage.Append("00");
            }

            sbPage.Append(_charsInfo.ToHex(numberOfIP, 2));
            
            Int32 lastUsedRow = page.LastUsedRow;
            Int32 passwordLevel = page.EntryState.Value;
            
            // Virtual pages write 255 for both last used row and password level instead of their
            // own values.
            if (page.IsVirtual == true)
            {
                lastUsedRow = 255;
                passwordLevel = 255;
            }
            
            sbPage.Append(_charsInfo.ToHex(lastUsedRow, 2));
            sbPage.Append(_charsInfo.ToHex(passwordLevel, 2));

            timeout = page.Timeout.Value;

            sbPage.Append(_charsInfo.ToHex(timeout, 2));
            sbPage.Append(_charsInfo.ToHex(folderIndex, 2));
            
            // Zero when no LED condition refers to this page, otherwise the LED's firmware code
            // plus one.
            Int32 haveLedAssociated = this.GetAssociatedLed(page);            
            sbPage.Append(_charsInfo.ToHex(haveLedAssociated, 2));                        

            // Info-point stream prepared on the page beforehand; it follows the fixed fields, and
            // halving its character length gives its size in bytes.
            String ipStream  = (page as ICompilablePage).InfoPointStream;
            Int32 ipStreamLength = ipStream.Length;

            //Add 10 for the fixed parameter (2 byte per parameter)
            _nextPageOffset = _nextPageOffset + (10) + (ipStreamLength / 2); 

            // Eight two-character fields plus this four-character offset make 20 characters, the
            // ten bytes added above, so the offset points at the next page. Example: a first page
            // with an 8-character stream moves the offset from 2 to 2 + 10 + 4 = 16.
            sbPage.Append(_charsInfo.ToHex(_nextPageOffset, 4));

            // Logged before the info-point stream is appended, so the log shows the fixed fields
            // with the stream in parentheses.
            this._addLog(3, "Page", sbPage.ToString() + " (" + ipStream + ")");

            sbPage.Append(ipStream); 

            return sbPage;
        }

        /// <summary>
        /// Builds one scheduler page from a precompiled scheduler stream; the record layout matches
        /// CompileSinglePage, but type code, password level and timeout come from display defaults
        /// for the page type, last used row is 0 and no LED is linked.
        /// </summary>
        private StringBuilder CompileSchedulerPage(PageTypeEnum pageTypeEnum, Int32 pageIndex, Int32 folderIndex, Int32 numberOfPages, Boolean isFirstInFolder, Int32 numberOfIP, String ipStream)
        {
            StringBuilder sbPage = new StringBuilder();
            //get page type byte
            Int32 iPageFW = (this._appl.Display.PagesInfo.GetPageType(pageTypeEnum) as IFirmwareItem).FirmwareCode;
            ICompilableCharactersInfo _charsInfo = _appl.Display.CharactersInfo as ICompilableCharactersInfo;

            if (isFirstInFolder == true)
            {
                iPageFW = iPageFW | 128;
                sbPage.Append(_charsInfo.ToHex(iPageFW, 2));
                sbPage.Append(_charsInfo.ToHex(numberOfPages, 2));
            }
            else
            {
                sbPage.Append(_charsInfo.ToHex(iPageFW, 2));
                sbPage.Append("00");
            }

            sbPage.Append(_charsInfo.ToHex(numberOfIP, 2));

            Int32 lastUsedRow = 0;
            Int32 passwordLevel = _appl.Display.PagesInfo.GetPageType(pageTypeEnum).DefaultEntryState.Value;
            
            sbPage.Append(_charsInfo.ToHex(lastUsedRow, 2));
            sbPage.Append(_charsInfo.ToHex(passwordLevel, 2));

            // The display's default timeout, the one with IsDefault set.
            ITimeout timeout = this._appl.Display.PagesInfo.SupportedTimeouts.Find((to => to.IsDefault == true));

            sbPage.Append(_charsInfo.ToHex(timeout.Value, 2));
            sbPage.Append(_charsInfo.ToHex(folderIndex, 2));

            //we have no LED associated from page (instead bytecode has led specification)
            Int32 haveLedAssociated = 0;
            sbPage.Append(_charsInfo.ToHex(haveLedAssociated, 2));

            Int32 ipStreamLength = ipStream.Length;

            //Add 10 for the fixed parameter (2 byte per parameter)
            _nextPageOffset = _nextPageOffset + (10) + (ipStreamLength / 2);

            // The offset advances exactly as in CompileSinglePage, so scheduler and ordinary pages
            // share one running offset.
            sbPage.Append(_charsInfo.ToHex(_nextPageOffset, 4));

            _addLog(3, "Page", sbPage.ToString() + " (" + ipStream + ")");

            sbPage.Append(ipStream);

            // Counted here, whereas ordinary pages are counted in CompileFolderPages.
            _compiledPages++;
            return sbPage;
        }


        /// <summary>
        /// Scans every LED's conditions for one whose source is a page with the same SourceID and
        /// returns that LED's firmware code plus one; the first match wins. The plus one keeps a
        /// LED with code 0 distinct from the 0 returned when nothing matches.
        /// </summary>
        private Int32 GetAssociatedLed(IPage page)
        {
            Int32 haveLedAssociated = 0;
                       
            foreach (IApplicationLed led in _appl.ApplicationLeds)
            {
                foreach (ILedCondition cond in led.LedConditions)
                {                    
                    // Conditions whose source is not a page fail the null check and are skipped.
                    IPage associatedPage = cond.Source as IPage;

                    if (associatedPage != null && associatedPage.SourceID == page.SourceID)
                    {
                        IFirmwareItem ledFrmwItem = led.Led as IFirmwareItem;
                        return ledFrmwItem.FirmwareCode + 1 /* OnLine Led offset */;
                    }
                }
            }
                        
            return haveLedAssociated;
        }

      
        /// <summary>
        /// This method returns firmware page type.  
        /// It takes in consideration that the CHANGE_PWD and ENTER_PWD pages are implemented using
        /// a CUSTOM page.
        /// </summary>
        /// <param name="page">The page whose firmware type is required</param>
        /// <returns>The firmware page type</returns>
        private Int32 _getPageType(IPage page)
        {
            Int32 iPageFW = (page.Type as IFirmwareItem).FirmwareCode;

            // Custom, password-related and logout pages all share the custom page's firmware code;
            // any other type keeps its own.
            switch (page.Type.Id)
            {
                case PageTypeEnum.CUSTOM_PAGE:
                case PageTypeEnum.CHANGE_PWD_PAGE:
                case PageTypeEnum.ENTER_PWD_PAGE:
                case PageTypeEnum.NEW_PWD_PAGE:
                case PageTypeEnum.CONFIRM_PWD_PAGE:
                case PageTypeEnum.LOGOUT_PAGE:
                    iPageFW = (_appl.Display.PagesInfo.GetPageType(PageTypeEnum.CUSTOM_PAGE) as IFirmwareItem).FirmwareCode;
                    break;
            }

            return iPageFW;
        }

        /// <summary>
        /// This method returns textual rapresentation of the Page Area.
        /// </summary>
        /// <returns>Textual rapresentation of the Page Area.</returns>
        private StringBuilder _getTextualLog()
        {
            if (!this._logEnabled)
            {
                return new StringBuilder("Page Area Logger not enabled");
            }

            StringBuilder _sb = new StringBuilder();
            // Reads the area stored by the last Compile; the length shown is in bytes, half the
            // character count, e.g. 40 characters gives 20.
            String encoded = _container.GetArea(eDBTableType.PAGE).ToString();
            _sb.AppendLine("PageArea (" + (encoded.Length >> 1) + ") = " + encoded);

            return _sb;
        }

        /// <summary>
        /// This method returns XML rapresentation of the Page Area.
        /// </summary>
        /// <returns>XML rapresentation of the Page Area.</returns>
        private StringBuilder _getXMLLog()
        {
            if (!this._logEnabled)
            {
                return new StringBuilder("<!-- Page Area Logger not enabled -->");
            }

            StringBuilder _sb = new StringBuilder();
            String encoded = _container.GetArea(eDBTableType.PAGE).ToString();
            // Same byte length as the text log, plus the number of pages compiled in the last run.
            _sb.AppendLine("<Area Type='" + eDBTableType.PAGE + "' Length='" + (encoded.Length >> 1) + "'  CompiledPages='" + _compiledPages + "'>");

            _sb.Append(encoded);

            _sb.Append("</Area>");

            return _sb;
        }


        /// <summary>
        /// This method is used to format textual compilation log. 
        /// </summary>
        /// <param name="indentation">Indentation depth</param>
        /// <param name="tag">Element's tag</param>
        /// <param name="log">Element content</param>
        private void _addLog(Int32 indentation, String tag, String log)
        {

            if (!this._logEnabled)
            {
                return;
            }

            // The same entry is written twice: as "tag : content" for the text log and as an
            // element for the XML log.
            String _indent = new String(' ', indentation);
            String _tagOpen = _indent + tag + " : " + log;
            String _tagClosed = _indent + "<" + tag + ">" + log + "</" + tag + ">";

            // The two builders are created together, so checking one covers both.
            if (this._logTXTString == null)
            {
                this._logTXTString = new StringBuilder();
                this._logXMLString = new StringBuilder();
            }

            this._logTXTString.AppendLine(_tagOpen);
            this._logXMLString.AppendLine(_tagClosed);

        }

        /// <summary>
        /// Like _addLog, but inserts the entry at a character position instead of appending;
        /// Compile uses position 0 so the page header comes before the page lines logged while
        /// compiling.
        /// </summary>
        private void _insertLog(Int32 indentation, String tag, Int32 position, String log)
        {

            if (!this._logEnabled)
            {
                return;
            }

            String _indent = new String(' ', indentation);
            String _tagOpen = _indent + tag + " : " + log;
            String _tagClosed = _indent + "<" + tag + ">" + log + "</" + tag + ">";

            if (this._logTXTString == null)
            {
                this._logTXTString = new StringBuilder();
                this._logXMLString = new StringBuilder();
            }

            this._logTXTString.Insert(position, _tagOpen + "\n\r");
            this._logXMLString.Insert(position, _tagClosed + "\n\r");

        }
        #endregion

        /// <summary>
        /// Pages emitted by the last Compile, scheduler pages included.
        /// </summary>
        public Int32 CompiledPages
        {
            get { return _compiledPages; }
        }

    }

}
