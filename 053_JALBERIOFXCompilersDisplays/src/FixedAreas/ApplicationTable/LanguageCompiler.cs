using System;
using System.Linq;
using System.Text;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    /// <summary>
    /// Builds the language area: a count followed by the language item offset of each compiled
    /// language.
    /// </summary>
    internal class LanguageCompiler : IAreaCompiler
    {
        private const int LANGUAGE_AREA_ID = 0x28;

        private IDisplayApplication _appl;
        private bool _logEnabled;
        private ApplicationTable _container;

        internal LanguageCompiler(IDisplayApplication appl, ApplicationTable table)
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
        /// Compiles the Language Area
        /// </summary>
        /// <returns> Returns a StringBuilder contains the compiled data for the related Fixed Area.</returns>    
        //======================================================================================
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;
            long lCnt = 0;
            StringBuilder langAreaOffsets = new StringBuilder();
            ICompilableCharactersInfo charInfo = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            ICompilableDisplayApplication iCompAppl = (ICompilableDisplayApplication)_appl;
            ILanguagePreferenceDataPoint iLangPrefPt = iCompAppl.GetLanguagePreference();
            // Without a language preference only the master language is compiled, so the count is
            // 1.
            if (iLangPrefPt == null)
            {
                IApplicationLanguage nextLang = _appl.Languages.GetMasterLanguage();
                lCnt = CompileSingleLanguage(lCnt, langAreaOffsets, nextLang);
            }
            else
            {
                foreach (ILanguagePreferenceStatus langPrefPtStatus in iLangPrefPt.RenamedStatuses)
                {
                    String langStatus = langPrefPtStatus.AssociatedLanguage;
                    // Statuses with no associated language are skipped and not counted; the order
                    // of RenamedStatuses sets the order of the offsets.
                    if (!String.IsNullOrEmpty(langStatus))
                    {
                        IApplicationLanguage nextLang = _appl.Languages[langStatus];
                        lCnt = CompileSingleLanguage(lCnt, langAreaOffsets, nextLang);
                    }
                }
            }
            StringBuilder area = new StringBuilder();

            area.Append(charInfo.ToHex(LANGUAGE_AREA_ID, 2));
            // The count is written as one byte.
            area.Append(charInfo.ToHex(lCnt, 2));
            area.Append(langAreaOffsets.ToString());
            _container.SetArea(eDBTableType.LanguageArea, area);
            return area;
        }

        private long CompileSingleLanguage(long lcnt, StringBuilder langAreaOffsets, IApplicationLanguage nextLang)
        {
            //in FX this area is Index-based so the stored data are just the NEXT LANGUAGE OFFSET
            string strLangOffset = (nextLang as ICompile).GetOffset(eDBTableType.LANGUAGE_ITEMS_AREA);
            langAreaOffsets.Append(strLangOffset);
            lcnt++;
            return lcnt;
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
                string areaData = _container.GetArea(eDBTableType.LanguageArea).ToString();

                sb.AppendLine("LanguageArea (" + (areaData.Length >> 1) + ") = " + areaData);
            }
            else
            {
                sb = new StringBuilder("Device Area Logger not enabled");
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

                string areaData = _container.GetArea(eDBTableType.LanguageArea).ToString();

                sb.AppendLine("<Area Type='" + eDBTableType.LanguageArea + "' Length='" + (areaData.Length >> 1) + "'>" + areaData + "</Area>");
            }
            else
            {
                sb = new StringBuilder("<!-- Device Area Logger not enabled -->");
            }
            return sb;
        }
    }
}
