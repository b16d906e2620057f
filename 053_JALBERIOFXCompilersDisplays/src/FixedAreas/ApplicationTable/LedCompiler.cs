using System;
using System.Text;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    /// <summary>
    /// Builds the LED area: one eight-byte record for each LED that has a condition whose source is
    /// set and is not a page.
    /// </summary>
    internal class LedCompiler : IAreaCompiler
    {
        private const int LED_AREA_ID = 0x14;

        private IDisplayApplication _appl;
        private bool _logEnabled;
        private ApplicationTable _container;

        internal LedCompiler(IDisplayApplication appl, ApplicationTable table)
        {
            _appl = appl;
            _container = table;
        }

        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }

        //======================================================================================
        /// <summary>
        /// Compiles the Led Area
        /// </summary>
        /// <returns></returns>
        //======================================================================================
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;
            StringBuilder ledArea = new StringBuilder();
            int ledCounter = 0;
            ICompilableCharactersInfo charInfo = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            foreach (IApplicationLed led in _appl.ApplicationLeds)
            {
                foreach(ILedCondition cond in led.LedConditions)
                {
                    if(cond.Source != null)
                    {
                        //Is a Led which has his rules inside a ledRules 
                        //object or inside a script editors
                        IPage page = cond.Source as IPage;
                        if(page == null)
                        {
                            // The record depends only on the LED, so an LED with several
                            // qualifying conditions is written once, for the first of them.
                            ledArea.Append(CompileLed(charInfo, led));
                            ledCounter++;
                            break;
                        }
                    }
                }
            }
            if (ledArea.Length > 0)
            {
                // An empty area gets no header, the same as the enable condition area.
                ledArea.Insert(0, charInfo.ToHex(LED_AREA_ID, 2) + charInfo.ToHex(ledCounter, 2));
            }
            _container.SetArea(eDBTableType.LedArea, ledArea);
            return ledArea;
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

        private StringBuilder CompileLed(ICompilableCharactersInfo charsInfo, IApplicationLed led)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(charsInfo.ToHex((led.Led as IFirmwareItem).FirmwareCode, 2));
            sb.Append(charsInfo.ToHex((led as IDisplayCompilableItem).Index, 2));

            int counter = 0;

            // count the number of rules with blinking mode != no blinking mode
            foreach(ILedCondition cond in led.LedConditions)
            {
                foreach(ILedConditionMode mode in cond.BlinkingModes)
                {
                    // Modes with no blinking mode set are not counted, and neither are modes set
                    // to no blinking.
                    if (mode.BlinkingMode != null && mode.BlinkingMode.Id != BlinkingModeEnum.Off)
                    {
                        counter++;
                    }
                }
            }
            sb.Append(charsInfo.ToHex(counter, 2));
            // Padding byte before the two-byte device area offset.
            sb.Append("00");

            sb.Append((led as ICompile).GetOffset(eDBTableType.DeviceArea));
            return sb;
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
                string areaData = _container.GetArea(eDBTableType.LedArea).ToString();

                sb.AppendLine("Led Area (" + (areaData.Length >> 1) + ") = " + areaData);
            }
            else
            {
                sb = new StringBuilder("Led Area Logger not enabled");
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
                string areaData = _container.GetArea(eDBTableType.LedArea).ToString();

                sb.AppendLine("<Area Type='" + eDBTableType.LedArea + "' Length='" + (areaData.Length >> 1) + "'>" + areaData + "</Area>");
            }
            else
            {
                sb = new StringBuilder("<!-- Led Area Logger not enabled -->");
            }
            return sb;
        }
    }
}
