/*
 * Builds the folder-enabler area of the application table as a hex string, two hex digits per
 * byte. Compile walks the application's enable conditions and writes one record for each condition
 * linked to both an application item and a folder. It then puts the area id and record count in
 * front and stores the result in the shared ApplicationTable, where GetLog reads it back. The
 * folder index in each record is the Index that FolderCompiler assigns, so the folder area has to
 * be compiled first for those indexes to be current.
 */
using System.Text;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    internal class EnableConditionCompiler : IAreaCompiler
    {
        /// <summary>
        /// Area id byte, written first in the header and followed by the record count.
        /// </summary>
        private const int FOLDER_ENABLER_AREA_ID = 0x29;

        /// <summary>
        /// SetApplication replaces this, but the dictionary and container given to the constructor
        /// stay the same.
        /// </summary>
        private IDisplayApplication _appl;
        /// <summary>
        /// Maps an enable condition's item key to the hex offset of its application item.
        /// </summary>
        private ICompilingDictionary _appItemDictionary;
        private ApplicationTable _container;
        /// <summary>
        /// Set by each Compile call and false until then, so GetLog before any Compile returns the
        /// "not enabled" text.
        /// </summary>
        private bool _logEnabled;

        //======================================================================================
        /// <summary>
        /// Compiler for Enable Condition Area
        /// </summary>
        /// <param name="appl">Application</param>
        /// <param name="ctrlAppDictionary">Application Dictionary</param>
        //======================================================================================
        internal EnableConditionCompiler(IDisplayApplication appl, ICompilingDictionary ctrlAppDictionary, ApplicationTable table)
        {
            _appl = appl;
            _appItemDictionary = ctrlAppDictionary;
            _container = table;
            _logEnabled = false;
        }

        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }

        //======================================================================================
        /// <summary>
        /// Compiles the Enable Condition Area
        /// </summary>
        /// <returns></returns>
        //======================================================================================
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;
            ICompilableCharactersInfo charInfo = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            StringBuilder sb = new StringBuilder();
            StringBuilder firmwareData = new StringBuilder();

            int count = _appl.EnableConditions.Count;
            int ecCount = 0;
            for (int i = 0; i < count; i++)
            {
                IEnableCondition ec = _appl.EnableConditions[i];
                // A condition missing either link gets no record and is not counted, so ecCount
                // can be lower than count.
                if (ec.RelatedApplicationItem != null && ec.RelatedFolder != null)
                {
                    ecCount++;

                    ICompilableFolder cFolder = (ICompilableFolder)ec.RelatedFolder;

                    string relatedItemOffset = _appItemDictionary.GetApplicationReference((ec as IApplicationRelatedItem).ItemKey);
                    // An item the dictionary cannot resolve gets FFFF in place of its offset, so
                    // the record keeps the same layout.
                    if (relatedItemOffset.Equals(""))
                    {
                        //write the reserved two bytes
                        relatedItemOffset = "FFFF";
                    }
                    firmwareData.Append(relatedItemOffset);
                    // One byte holding the folder's position among exported folders, as set by
                    // FolderCompiler.Compile.
                    firmwareData.Append(charInfo.ToHex(cFolder.Index, 2));

                    int statusesCount = ec.States.Count;
                    // The count byte holds the number of states on the condition and comes before
                    // the fixed run of four state value slots.
                    firmwareData.Append(charInfo.ToHex(statusesCount, 2));

                    // Each record always has four value bytes, and slots past the state count are
                    // written as "00". Example: states with values 1 and 3 give 02 01 03 00 00.
                    for (int j = 0; j < 4; j++)
                    {
                        if (j < statusesCount)
                        {
                            IState state = ec.States[j];
                            firmwareData.Append(charInfo.ToHex(state.Value, 2));
                        }
                        else
                        {
                            firmwareData.Append("00");
                        }
                    }
                }
            }
            // If no condition qualifies, the area stays empty with no header. The empty builder is
            // still stored, so the logs then report a length of 0.
            if (firmwareData.Length > 0)
            {
                sb.Append(charInfo.ToHex(FOLDER_ENABLER_AREA_ID, 2));
                sb.Append(charInfo.ToHex(ecCount, 2));
                sb.Append(firmwareData.ToString());
            }
            // Stored by area type so that GetLog can read it back later.
            _container.SetArea(eDBTableType.FOLDER_ENABLER_AREA, sb);
            return sb;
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
                string areaData = _container.GetArea(eDBTableType.FOLDER_ENABLER_AREA).ToString();

                // The byte length is half the hex string length, so a 20-character area logs as
                // (10).
                sb.AppendLine("FolderEnablerArea (" + (areaData.Length >> 1) + ") = " + areaData);
            }
            else
            {
                sb = new StringBuilder("Enable Condition Area Logger not enabled");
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
                sb.AppendLine();
                string areaData = _container.GetArea(eDBTableType.FOLDER_ENABLER_AREA).ToString();

                // Uses the same halved length as the text log, with the hex data as the element
                // content.
                sb.AppendLine("<Area Type='" + eDBTableType.FOLDER_ENABLER_AREA + "' Length='" + (areaData.Length >> 1) + "'>" + areaData + "</Area>");
            }
            else
            {
                sb = new StringBuilder("<!-- Enable Condition Area Logger not enabled -->");
            }

            return sb;
        }
    }
}
