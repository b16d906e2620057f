/*
 * Builds the folder area of the application table as a hex string, two hex digits per byte.
 * Compile goes through the application's folders in order and handles each folder that IsToExport
 * accepts. It appends that folder's record from CompileSingleFolder and stores the folder's
 * position among exported folders in its Index, which the enable-condition area writes out.
 * CompileSingleFolder keeps a running page offset in _pageOffset, so records must be built in
 * folder order within one Compile call. The finished area starts with the area id and the folder
 * count and is stored in the shared ApplicationTable, where GetLog reads it.
 */
using System.Text;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    internal class FolderCompiler : IAreaCompiler
    {
        /// <summary>
        /// Written as FFFF in place of the menu label offset when a folder has no menu entry.
        /// </summary>
        private const int NOT_VALID_OFFSET = 0xFFFF;
        private const int FOLDER_AREA_ID = 0x10;

        private IDisplayApplication _appl;
        /// <summary>
        /// Number of active pages in the exported folders already written. Each record's first byte
        /// takes this value, and it grows after each record.
        /// </summary>
        private int _pageOffset;
        /// <summary>
        /// Set by Compile and false until then, so GetLog before any Compile returns the "not
        /// enabled" text.
        /// </summary>
        private bool _logEnabled;
        private ApplicationTable _container;

        internal FolderCompiler(IDisplayApplication appl, ApplicationTable table)
        {
            _appl = appl;
            _container = table;
            _logEnabled = false;
        }

        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }

        //======================================================================================
        /// <summary>
        /// Compiles the Folder Area
        /// </summary>
        /// <returns> Returns a StringBuilder contains the compiled data for the related Fixed Area.</returns>    
        //======================================================================================
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;
            // Reset so that every Compile numbers pages from zero; otherwise a second compile
            // would continue from the previous total.
            _pageOffset = 0;
            StringBuilder tempArea = new StringBuilder();
            int validFolderCounter = 0;
            ICompilableCharactersInfo charInfo = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            for (int i = 0; i < _appl.Folders.Count; i++)
            {
                IFolder folder = _appl.Folders[i];
                // Folders that are not exported get no record and are not assigned an Index here.
                if (folder.IsToExport())
                {
                    // Every case runs the same three steps: append the record, set Index to the
                    // current counter, then increment it. So Index equals the record's position in
                    // the area, starting at 0.
                    switch (folder.Type.Id)
                    {
                        case FolderTypeEnum.PASSWORD_PAGES: //Folder with front panel LEDs
                            tempArea.Append(CompileSingleFolder(charInfo, logEnabled, folder));
                            (folder as ICompilableFolder).Index = validFolderCounter;
                            validFolderCounter++;
                            break;
                        case FolderTypeEnum.USER_FORMAT: //Folder with Graphical Information Points
                        case FolderTypeEnum.USER_OUTPUTS:
                        case FolderTypeEnum.ANALOG_OUTPUTS:
                        case FolderTypeEnum.DIGITAL_OUTPUTS:
                        case FolderTypeEnum.SPECIAL_OUTPUTS:
                        case FolderTypeEnum.OTHER_OUTPUTS:
                            tempArea.Append(CompileSingleFolder(charInfo, logEnabled, folder));
                            (folder as ICompilableFolder).Index = validFolderCounter;
                            validFolderCounter++;
                            break;
                        case FolderTypeEnum.GENERIC_USER_MENUS: //Folder with a list of folder which will represent a menu
                        case FolderTypeEnum.CHAMP_SELECTION: //Folder with a list of folder which will represent a chamberi selectionp age
                        case FolderTypeEnum.EQUIPMENT_CONFIGURATION: //Folder with a list of folder which will represent a user menu
                            tempArea.Append(CompileSingleFolder(charInfo, logEnabled, folder));
                            (folder as ICompilableFolder).Index = validFolderCounter;
                            validFolderCounter++;
                            break;

                        default: //Standard Folder (User/Advanced/Default..)
                            tempArea.Append(CompileSingleFolder(charInfo, logEnabled, folder));
                            (folder as ICompilableFolder).Index = validFolderCounter;
                            validFolderCounter++;
                            break;
                    }
                }
            }
            // The count is inserted at position 0 first and the id is inserted after it, which
            // leaves the id first, then the count, then the records. Swapping these two lines
            // would swap the header bytes.
            tempArea.Insert(0, charInfo.ToHex(validFolderCounter, 2));
            tempArea.Insert(0, charInfo.ToHex(FOLDER_AREA_ID, 2));
            // Stored by area type so that GetLog can read it back later.
            _container.SetArea(eDBTableType.FolderArea, tempArea);
            return tempArea;
        }

        //======================================================================================
        /// <summary>
        /// GetLog (Textual | XML)
        /// </summary>
        /// <param name="type">Log type</param>
        /// <returns>The string with the Log data follows the correct format requested.</returns>
        //======================================================================================
        public StringBuilder GetLog(eLogFormat type)
        {
            if (type == eLogFormat.Txt)
                return _getTextualLog();
            else
                return _getXMLLog();
        }

        //======================================================================================
        /// <summary>
        /// Returns the data to log in the Log File with Textual Format.
        /// If data are still not available returns a string explaining the error occurred.
        /// </summary>
        /// <returns>Log File Content in Textual Format.</returns>
        //======================================================================================
        private StringBuilder _getTextualLog()
        {
            StringBuilder sb;
            if (_logEnabled)
            {
                sb = new StringBuilder();
                string areaData = _container.GetArea(eDBTableType.FolderArea).ToString();

                // The byte length is half the hex string length.
                sb.AppendLine("FolderArea (" + (areaData.Length >> 1) + ") = " + areaData);
            }
            else
            {
                sb = new StringBuilder("Folder Area Logger not enabled");
            }
            return sb;
        }

        //======================================================================================
        /// <summary>
        /// Returns the data to log in the Log File with XML Format.
        /// </summary>
        /// <returns>Log File Content in XML Format.</returns>
        //======================================================================================
        private StringBuilder _getXMLLog()
        {
            StringBuilder sb;
            if (_logEnabled)
            {
                sb = new StringBuilder();

                string areaData = _container.GetArea(eDBTableType.FolderArea).ToString();

                sb.AppendLine("<Area Type='" + eDBTableType.FolderArea + "' Length='" + (areaData.Length >> 1) + "'>" + areaData + "</Area>");
            }
            else
            {
                sb = new StringBuilder("<!-- Folder Area Logger not enabled -->");
            }

            return sb;
        }

        /// <summary>
        /// Public but stateful: every call advances _pageOffset, so calling it outside Compile
        /// shifts the page offsets of every later record.
        /// </summary>
        public StringBuilder CompileSingleFolder(ICompilableCharactersInfo charsInfo, bool logEnabled, IFolder folder)
        {
            StringBuilder sb = new StringBuilder();
            // The folder's first page, counted across the exported folders before it. Example:
            // exported folders with 3, 2 and 4 active pages get 00, 03 and 05.
            sb.Append(charsInfo.ToHex(_pageOffset, 2));
            // One byte holding the password level id.
            sb.Append(charsInfo.ToHex(folder.PasswordLevel.Id, 2));
            ICompilableFolder cfolder = folder as ICompilableFolder;

            // The menu label offset is written only if the folder is visible in the menu and the
            // display allows at least one menu item; otherwise the record gets FFFF.
            if (folder.IsVisibleInMenu && _appl.Display.FoldersInfo.MaxMenuItems > 0)
                sb.Append(cfolder.GetOffset(eDBTableType.LANGUAGE_ITEMS_AREA));
            else
                sb.Append(NOT_VALID_OFFSET.ToString("X4"));

            // The folder name offset is written in every case.
            sb.Append(cfolder.GetOffset(eDBTableType.FOLDER_NAME_AREA));

            // Only the number of inactive buttons is written, followed by a zero byte. A null or
            // empty list gives two zero bytes, so the record length is the same either way.
            if (folder.InactiveButtons != null && folder.InactiveButtons.Count > 0)
            {
                sb.Append(charsInfo.ToHex(folder.InactiveButtons.Count, 2));
                sb.Append("00");
            }
            else
            {
                sb.Append("0000");
            }

            // Added after the record is built, so this folder's own first page is the total from
            // the folders before it.
            _pageOffset += folder.CountActivePages;

            return sb;
        }
    }
}
