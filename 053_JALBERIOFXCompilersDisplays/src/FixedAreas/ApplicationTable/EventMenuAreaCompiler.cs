using System.Text;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    //======================================================================================
    /// <summary>
    /// Application Table Area Compiler Class.
    /// </summary>
    //======================================================================================
    internal class EventMenuAreaCompiler : IAreaCompiler
    {
        private const int EVENT_MENU_AREA_ID = 0x2E;

        private IDisplayApplication _appl;
        private bool _logEnabled;
        private ApplicationTable _container;

        internal EventMenuAreaCompiler(IDisplayApplication appl, ApplicationTable table)
        {
            _appl = appl;
            _logEnabled = false;
            _container = table;
        }

        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }

        //======================================================================================
        /// <summary>
        /// Compiles the Event Menu Area
        /// </summary>
        /// <returns> Returns a StringBuilder contains the compiled data for the related Fixed Area.</returns>    
        //======================================================================================
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;
            StringBuilder tempArea = new StringBuilder();
            ICompilableCharactersInfo charInfo = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            int eventPageCounter=0;
            string pageOffsetHex;
            foreach (IFolder folder in _appl.Folders)
            {
                if (folder.Type.Id == FolderTypeEnum.EVENT_VIEW)
                {
                    foreach (IPage page in folder.Pages)
                    {
                        ICompile compInterface = page as ICompile;
                        //Each pageOffset is a 2 bytes value.
                        pageOffsetHex = compInterface.GetOffset(eDBTableType.LANGUAGE_ITEMS_AREA);
                        tempArea.Append(pageOffsetHex);
                        // Reads the page Index as it stands when this runs, so pages have to be
                        // indexed before this area is compiled.
                        tempArea.Append(charInfo.ToHex(((page as ICompilablePage).Index), 2));
                        eventPageCounter++;
                    }
                }
            }

            // Byte length of the entries plus the four header bytes: two pages of three bytes each
            // give 6 + 4 = 10.
            int eventMenuLength = (tempArea.Length>>1) + 4;
            //Insert the area step and the number of event pages.
            tempArea.Insert(0,charInfo.ToHex(EVENT_MENU_AREA_ID, 2) + charInfo.ToHex(eventPageCounter, 2) + charInfo.ToHex(eventMenuLength, 4));
            _container.SetArea(eDBTableType.EventMenuArea, tempArea);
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
                sb.AppendLine();
                string areaHEXData = _container.GetArea(eDBTableType.EventMenuArea).ToString();

                sb.AppendLine("Event Menu Area (" + (areaHEXData.Length >> 1) + ") = " + areaHEXData);
                sb.AppendLine();
            }
            else
            {
                sb = new StringBuilder("Event Menu Area Logger not enabled");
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

                string areaHexData = _container.GetArea(eDBTableType.EventMenuArea).ToString();

                sb.AppendLine("<Area Type='" + eDBTableType.EventMenuArea + "' Length='" + (areaHexData.Length >> 1) + "'>" + areaHexData + "</Area>");
            }
            else
            {
                sb = new StringBuilder("<!-- Event Menu Area Logger not enabled -->");
            }
            return sb;
        }
    }
}
