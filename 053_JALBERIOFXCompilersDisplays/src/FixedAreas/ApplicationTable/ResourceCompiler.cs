/*
 * Builds the RESOURCE area of the application table: a short header, then a main menu, then one
 * submenu per folder of the alarm, alarm-control-tree, clock, event or scheduler type. Compile
 * numbers submenus from 1 and collects each folder's menu offset and index for the main menu. It
 * builds the main menu last, because it needs the submenu count, and inserts it at the front.
 * Submenu items point at pages through their MENU offsets and the page Index, so they carry
 * whatever Index the last page compilation set. The result is stored in the ApplicationTable,
 * which GetLog reads.
 */
using System;
using System.Text;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    internal class ResourceCompiler : IAreaCompiler
    {
        #region Private Fields

        /// <summary>
        /// Application whose folders are compiled; SetApplication replaces it.
        /// </summary>
        private IDisplayApplication _appl;
        /// <summary>
        /// Receives the finished RESOURCE area; the log methods read it back from here.
        /// </summary>
        private ApplicationTable _container;
        /// <summary>
        /// Set by each Compile call; while false, GetLog returns a placeholder message.
        /// </summary>
        private Boolean _logEnabled;
        
        #endregion

        #region Constructor
        internal ResourceCompiler(IDisplayApplication appl, ApplicationTable table)
        {
            this._appl = appl;
            this._container = table;
            this._logEnabled = false;
        }


        #endregion

        #region IAreaCompiler Members

        /// <summary>
        /// Set Application to Compile
        /// </summary>
        /// <param name="app">IDisplayApplication</param>
        public void SetApplication(IDisplayApplication app)
        {
            this._appl = app;
        }
        
        /// <summary>
        /// Compiles the Resource area: the main menu followed by one menu per menu folder.
        /// </summary>
        /// <param name="logEnabled">If true the compilation can be logged</param>
        /// <returns>The compiled Resource area</returns>
        public StringBuilder Compile( Boolean logEnabled)
        {
            this._logEnabled = logEnabled;

            StringBuilder sbCompile = new StringBuilder();
            StringBuilder sbResources = new StringBuilder();
            StringBuilder sbMenuTable = new StringBuilder();
            
            
            ICompilableCharactersInfo _charsInfo =
                _appl.Display.CharactersInfo as ICompilableCharactersInfo;

            // The first folder of RESOURCE type anchors the main menu.
            IFolder resourceFolder = _appl.Folders.Find(
                (f => f.Type.Id == FolderTypeEnum.RESOURCE));
            
            // With no such folder, or one hidden from the menu, an empty builder is returned and
            // the container's RESOURCE area is not updated.
            if( resourceFolder == null || !resourceFolder.IsVisibleInMenu)
                return sbCompile;

            Int32 numOfMenus = 0;
            
            StringBuilder sbMenuOffsets = new StringBuilder();
            Int32 index = 0;            
            
            // Only folders of the five listed types become submenus; the resource folder itself
            // and all other types are skipped.
            foreach (IFolder f in this._appl.Folders)
            {
                switch (f.Type.Id)
                {
                    case FolderTypeEnum.ALARM_CONTROL_TREE:
                    case FolderTypeEnum.CLOCK:
                    case FolderTypeEnum.EVENT:
                    case FolderTypeEnum.SCHEDULER:
                    case FolderTypeEnum.ALARM:
                        // Incremented before use, so submenus are numbered from 1 and 0 stays free
                        // for the main menu; with two qualifying folders they get 1 and 2.
                        index++;
                        String strMenu = this.CompileMenu(f, index);
                        sbResources.Append(strMenu);
                        numOfMenus++;
                        
                        // Main-menu entry for this submenu: the folder's MENU offset followed by
                        // its index.
                        String menuOffset = (f as ICompilableFolder).GetOffset( eDBTableType.MENU ); 
                        sbMenuOffsets.Append(menuOffset);
                        sbMenuOffsets.Append(_charsInfo.ToHex(index, 2));
                        break;

                }
            }
            String strMainMenu = this.CompileMainMenu(resourceFolder, numOfMenus, sbMenuOffsets.ToString());
            // Inserted at position 0 so the main menu precedes the submenus even though it is
            // built after them.
            sbResources.Insert(0, strMainMenu);

                
            String offset = _charsInfo.ToHex(44, 2);
            String countMenus = _charsInfo.ToHex(1, 2);
            // The header's three fields take 2 + 2 + 4 = 8 characters, i.e. 4 bytes, so this value
            // is the byte length of the whole area: 30 characters of menus give 15 + 4 = 19.
            String lengthLess4 = _charsInfo.ToHex((sbResources.Length / 2) + 4, 4);

            sbCompile.Append(offset);
            sbCompile.Append(countMenus);            
            sbCompile.Append(lengthLess4);
            sbCompile.Append(sbResources.ToString());

            this._container.SetArea(eDBTableType.RESOURCE, sbCompile);

            return sbCompile;
        }

        /// <summary>
        /// Main menu record: index 0, the submenu count, then one offset and index pair per
        /// submenu, in folder order.
        /// </summary>
        private String CompileMainMenu(IFolder resourceFolder, Int32 numOfMenus, String menuItemsStream)
        {
            StringBuilder sbMainMenu = new StringBuilder();
            ICompilableCharactersInfo _charsInfo =
                _appl.Display.CharactersInfo as ICompilableCharactersInfo;

            //Main Menu index
            sbMainMenu.Append(_charsInfo.ToHex(0, 2));
            //Number of menus                        
            sbMainMenu.Append(_charsInfo.ToHex(numOfMenus, 2));

            sbMainMenu.Append(menuItemsStream);

            return sbMainMenu.ToString();

        }
        
        /// <summary>
        /// This method compiles a Resource Menu based on a Menu folder.
        /// </summary>
        /// <param name="resourceFolder">Folder whose pages are the menu items</param>
        /// <param name="index">Index of the menu</param>
        private String CompileMenu(IFolder resourceFolder, Int32 index)
        {
            StringBuilder sbMenu = new StringBuilder();
            ICompilableCharactersInfo _charsInfo =
                _appl.Display.CharactersInfo as ICompilableCharactersInfo;
           
            //Menu index
            sbMenu.Append(_charsInfo.ToHex(index, 2));
            //Number of menu items
            sbMenu.Append(_charsInfo.ToHex(resourceFolder.Pages.Count, 2));

            // CompileMenuItems writes one item per page in the folder, active or not, so the count
            // written above matches the number of items.
            String menuItems = this.CompileMenuItems(resourceFolder);
            sbMenu.Append(menuItems);           
            
            return sbMenu.ToString();
      
        }

        /// <summary>
        /// This method compiles multiple Resource Menu Items pointing the pages contained in a folder.
        /// </summary>
        /// <param name="resourceFolder">Folder containing the pages</param>
        /// <returns>The compiled menu items</returns>
        private String CompileMenuItems(IFolder resourceFolder)
        {
            ICompilableCharactersInfo _charsInfo = 
                _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            StringBuilder sbManuItems = new StringBuilder();
            
            foreach ( IPage p in resourceFolder.Pages )
            {
                String pageOffset = (p as ICompilablePage).GetOffset(eDBTableType.MENU);
                // Offsets shorter than four characters are left-padded with zeros, e.g. "A3"
                // becomes "00A3"; longer ones are kept as they are.
                if (pageOffset.Length < 4)
                {
                    pageOffset = pageOffset.PadLeft(4, '0');
                }
                                                                   
                sbManuItems.Append(pageOffset);        
                // The page Index is the one PageCompiler assigned when it compiled the page.
                sbManuItems.Append(_charsInfo.ToHex((p as ICompilablePage).Index, 2));
                
            }            

            return sbManuItems.ToString();
        }

        /// <summary>
        /// Get the log of the last compilation.
        /// </summary>
        /// <param name="type">The format type required.</param>
        /// <returns>A StringBuilder containing a rapresentation of the compiled area.</returns>
        public StringBuilder GetLog(eLogFormat type)
        {
            // Any format other than Txt gets the XML log.
            if (type == eLogFormat.Txt)
                return this._getTextualLog();

            return this._getXMLLog();
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Returns the textual rapresentation of the Resource Area
        /// </summary>
        /// <returns>Textual rapresentation of the Resource Area.</returns>
        private StringBuilder _getTextualLog()
        {
            if (!this._logEnabled)
            {
                return new StringBuilder("Resource Area Logger not enabled");
            }

            StringBuilder _sb = new StringBuilder();
            String encoded = _container.GetArea(
                eDBTableType.RESOURCE).ToString();
            // Length is shown in bytes, half the character count.
            _sb.AppendLine("Resource Area (" + (encoded.Length >> 1) + ") = " + encoded);

            return _sb;
        }

        /// <summary>
        /// Returns the XML rapresentation of the Resource Area
        /// </summary>
        /// <returns>XML rapresentation of the Resource Area.</returns>
        private StringBuilder _getXMLLog()
        {
            if (!this._logEnabled)
            {
                return new StringBuilder("<!-- Resource Area Logger not enabled -->");
            }

            StringBuilder _sb = new StringBuilder();
            String encoded = _container.GetArea(eDBTableType.RESOURCE).ToString();
            // Same byte length as the text log, wrapped as an Area element tagged with the
            // RESOURCE type.
            _sb.AppendLine("<Area Type='" + eDBTableType.RESOURCE + "' Length='" + (encoded.Length >> 1) + "'>");
            
            _sb.Append(encoded);

            _sb.Append("</Area>");

            return _sb;
        }
        #endregion       
    }
}
