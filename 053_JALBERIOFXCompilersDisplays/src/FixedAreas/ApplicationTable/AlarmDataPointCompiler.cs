/*
 * Builds the alarm area of the application table, one record per alarm event. Visible UI events
 * come first in list order, then every non-UI event. The area is prefixed with ALARM_AREA_ID and
 * the record count, and stored in the shared ApplicationTable only when at least one record was
 * written. Records carry the AlarmTable offsets that AlarmTableCompiler stores on each event,
 * application string offsets and a host reference from the compiling dictionary, so those must be
 * set before Compile runs.
 */
using System;
using System.Text;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Events;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    internal class AlarmDataPointCompiler : IAreaCompiler
    {
        private IDisplayApplication _appl;
        /// <summary>
        /// Used to check if log enabled creating _getTextualLog and _getXMLLog
        /// </summary>
        private bool _logEnabled;

        /// <summary>
        /// A ApplicationTableCompiler refence is needed to add area compiled. This variable stores the ref
        /// </summary>
        private ApplicationTable _container;
        /// <summary>
        /// Maps each event's related event key to its hosted reference.
        /// </summary>
        private ICompilingDictionary _compilingDictionary;
       
        #region Constructor

        internal AlarmDataPointCompiler(IDisplayApplication appl, ApplicationTable table, ICompilingDictionary ctrlAppDisctionary)
        {
            this._appl = appl;
            this._logEnabled = false;
            _container = table;
            this._compilingDictionary = ctrlAppDisctionary;
        }

        #endregion
        #region ISingleCompiler Members


        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }

        #endregion

        #region IAreaCompiler Members

        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;
            StringBuilder sb = new StringBuilder();
            ICompilableCharactersInfo pCharsInfo = this._appl.Display.CharactersInfo as ICompilableCharactersInfo;

            int iCount = 0;
			// Hidden UI events are left out, so the count and order follow only the visible ones.
			foreach (IApplicationLogicEvent nextEvt in this._appl.ApplicationLogicEvents)
			{

				if (nextEvt.IsVisible)
				{
                    pCompileSingleEvent(sb,nextEvt, pCharsInfo);
                    iCount++;
                }
			}
			//THIS EVENTS ARE NOT UI AT ALL -SO THEY ARE ALL PUSHED BACK TO THE END OF THE LIST
			foreach (IApplicationLogicEvent nextEvt in this._appl.ApplicationLogicEventsNotUI)
			{
                pCompileSingleEvent(sb,nextEvt, pCharsInfo);
                    iCount++;
              
			}
			// The header is inserted only after the loop, when the count is known. With no records
			// the area is never set, and GetArea later returns an empty builder.
			if (iCount > 0)
            {
                // area ID and number of alarms
                sb.Insert(0, pCharsInfo.ToHex((long)ApplicationTable.ALARM_AREA_ID, 2) + pCharsInfo.ToHex(iCount, 2));
                _container.SetArea(eDBTableType.AppTableTypeAlarmTable, sb);
            }
			return sb;
        }

        #endregion

        /// <summary>
        /// Appends one record: packed flags byte, alarm offset, hosted event reference, status
        /// count, export index, string offset and AlarmTable offset, in that order.
        /// </summary>
        private void pCompileSingleEvent(StringBuilder sb, IApplicationLogicEvent evt, ICompilableCharactersInfo charsInfo)
        {
            #region Single EVT compiling
			// A missing priority counts as 1.
			int i = (evt.Priority == null) ? 1 : evt.Priority.Id;
            // Password level sits from bit 6, priority from bit 4, the acknowledge password flag
            // at bit 3 and the visualization modality in the low bits. Example: level 2, priority
            // 1, flag on and modality 3 give 128 + 16 + 8 + 3 = 155.
            int b = (evt.PasswordLevel.Id << 6) |
                    (i << 4) |
                    ((evt.AllowsAcknowledgePassword) ? 8 : 0) |
                    ((int)evt.VisualizationModality);
            sb.Append(charsInfo.ToHex(b, 2));
            sb.Append((evt as ICompile).GetOffset(eDBTableType.AppTableTypeOffestAlarms));
            string sReferenceOfHostedEvent_4hex = _compilingDictionary.GetApplicationReference(((IEvent)evt.RelatedEvent).EventKey);
            // An empty reference from the dictionary is written as 0000 so the field is never
            // empty.
            if (sReferenceOfHostedEvent_4hex.Equals(""))
            {
                sReferenceOfHostedEvent_4hex = "0000";
            }
            sb.Append(sReferenceOfHostedEvent_4hex);

            sb.Append(charsInfo.ToHex(evt.Statuses.Count, 2));
            sb.Append(charsInfo.ToHex(((IEvent)evt.RelatedEvent).ExportIndex, 2));
            sb.Append((evt as ICompile).GetOffset(eDBTableType.ApplicationStrings));
            sb.Append((evt as ICompile).GetOffset(eDBTableType.AlarmTable));
            #endregion
        }

        public StringBuilder GetLog(eLogFormat type)
        {
            if (type == eLogFormat.Txt)
                return _getTextualLog();
            else
                return _getXMLLog();
        }


        /// <summary>
        /// The length shown is in bytes, half the hex character count.
        /// </summary>
        private StringBuilder _getTextualLog()
        {
            StringBuilder pRet;
            if (this._logEnabled)
            {
                pRet = new StringBuilder();
				pRet.AppendLine();
				string area = _container.GetArea(eDBTableType.AppTableTypeAlarmTable).ToString();
				pRet.AppendLine("Alarm Area (" + (area.Length >> 1) + ") = " + area);
                pRet.AppendLine();

            }
            else
            {
                pRet = new StringBuilder("Alarm Area Logger not enabled");
            }
            return pRet;
        }

        private StringBuilder _getXMLLog()
        {
            StringBuilder pRet;
            if (this._logEnabled)
            {
                pRet = new StringBuilder();
				string area = _container.GetArea(eDBTableType.AppTableTypeAlarmTable).ToString();
				pRet.AppendLine("<Area Type='" + eDBTableType.AppTableTypeAlarmTable +
			                "' Length='" + (area.Length >> 1) + "'>" +
			                area + "</Area>");
            }
            else
            {
                pRet = new StringBuilder("<!-- Alarm Area Logger not enabled -->");
            }
            return pRet;
        }

    }
}
