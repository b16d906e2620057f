/*
 * Writes the fixed Device Area record, area type code 6 followed by a constant body, into the
 * ApplicationTable under APP_DataPoints. While compiling, it also sets the APP_DataPoints offset
 * to "00" on every point's data point and on every UI and background logic event; this is the same
 * offset the DataPointCompiler record builders read with GetOffset. Its logs rebuild the record
 * text from the constant rather than reading the container.
 */
using System.Text;

using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    internal class DeviceCompiler : IAreaCompiler
    {
        #region Constants

        /// <summary>
        /// Body that follows the two-character area type code; Compile and both logs build the same
        /// record from it.
        /// </summary>
        private const string DEVICE_AREA_STREAM = "0100000000FFFF";

        #endregion

        #region Member Variables

        private IDisplayApplication _appl;

        /// <summary>
        /// False until Compile runs, so earlier log calls return the "not enabled" text.
        /// </summary>
        private bool _logEnabled;

        #endregion

        #region Public Properties

        private ApplicationTable _container;

        #endregion

        #region Constructor and Destructor
        internal DeviceCompiler(IDisplayApplication appl, ApplicationTable table) 
        {
            _appl = appl;
            _logEnabled = false;
            _container = table;
        }

        #endregion

        #region IAreaCompiler Members

        /// <summary>
        /// Only swaps the application used by the next Compile and by the logs' character tool.
        /// </summary>
        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }

        /// <summary>
        /// Compiles the memory stream for the Device Area
        /// </summary>
        /// <returns></returns>
        public StringBuilder Compile(bool logEnabled) 
        {
            _logEnabled = logEnabled;
            StringBuilder dataStream = new StringBuilder((_appl.Display.CharactersInfo as ICompilableCharactersInfo).ToHex(6, 2) + DEVICE_AREA_STREAM);

            //To complete the job, the offsets for the Device Area need to be nullified
            foreach (JALBERIO.Common.Displays.Folders.IFolder folder in _appl.Folders)
            {
                // Folders without pages and pages without points are skipped here.
                if (folder.Pages != null)
                {
                    foreach (JALBERIO.Common.Displays.Pages.IPage page in folder.Pages)
                    {
                        if (page.Points != null)
                        {
                            foreach (JALBERIO.Common.Displays.Points.IPoint point in page.Points)
                            {
                                (point.DataPoint as ICompile).SetOffset(eDBTableType.APP_DataPoints, "00");
                            }
                        }
                    }
                }
            }

            //UI Events
            foreach (JALBERIO.Common.Displays.Events.IApplicationLogicEvent appEvent in _appl.ApplicationLogicEvents) 
            {
                (appEvent as ICompile).SetOffset(eDBTableType.APP_DataPoints, "00");
            }

            //Background Events
            foreach (JALBERIO.Common.Displays.Events.IApplicationLogicEvent appEvent in _appl.ApplicationLogicEventsNotUI)
            {
                (appEvent as ICompile).SetOffset(eDBTableType.APP_DataPoints, "00");
            }

            // The same builder object is passed to SetArea and returned to the caller.
            _container.SetArea(eDBTableType.APP_DataPoints, dataStream);

            return dataStream;
        }

        /// <summary>
        /// Gets the log in the specified format
        /// </summary>
        /// <param name="type">format type</param>
        /// <returns>string builder containing the log</returns>
        public StringBuilder GetLog(eLogFormat type)
        {
            // Any format other than Txt yields XML.
            if (type == eLogFormat.Txt)
            {
                return _getTextualLog();
            }
            else
            {
                return _getXMLLog();
            }
        }

        #endregion

        public StringBuilder _getTextualLog()
        {
            if (_logEnabled)
            {
                StringBuilder textLog = new StringBuilder();
                textLog.AppendLine();
                // The reported length is half the constant's character count plus one for the type
                // code: 14 characters give 7 + 1 = 8.
                textLog.AppendLine("Device Area (" + ((DEVICE_AREA_STREAM.Length >> 1) + 1) + ") = " + (_appl.Display.CharactersInfo as ICompilableCharactersInfo)
                    .ToHex(6, 2) + DEVICE_AREA_STREAM);
                return textLog;
            }
            else
            {
                return new StringBuilder("Device Area Logger not enabled");
            }
        }

        public StringBuilder _getXMLLog()
        {
            if (_logEnabled)
            {
                StringBuilder XMLGram = new StringBuilder();
                // Same record and length as the text log, wrapped in an Area element typed as
                // APP_DataPoints.
                XMLGram.AppendLine("<Area Type='" + eDBTableType.APP_DataPoints + "' Length='" + ((DEVICE_AREA_STREAM.Length >> 1) + 1) + "'>"
                    + (_appl.Display.CharactersInfo as ICompilableCharactersInfo)
                    .ToHex(6, 2) + "0100000000FFFF" + "</Area>");
                return XMLGram;
            }
            else
            {
                return new StringBuilder("<!--Device Area Logger not enabled-->");
            }
        }
    }
}
