/*
 * Builds the alarm table from the application's logic events: UI events first, then non-UI events,
 * and a null list is skipped. Each event that has statuses becomes one record added to a
 * FixedTable. The position returned by Add is stored on the event as its AlarmTable offset, which
 * the alarm data point area later copies into its own records. The finished table goes into the
 * shared container under AlarmTable, and the log methods read it from there.
 */
using System;
using System.Text;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas
{
    internal class AlarmTableCompiler : IAreaCompiler
    {
        #region Class member

        private DisplayApplicationDB _container;
        private IDisplayApplication _appl;
        private bool _logEnabled;

        #endregion

        #region Constructor

        internal AlarmTableCompiler(IDisplayApplication displayAppl, DisplayApplicationDB container)
        {
            this._appl = displayAppl;
            this._container = container;
            this._logEnabled = false;
        }

        #endregion

        #region IAreaCompiler Members

        /// <summary>
        /// Each call starts a new FixedTable, so the stored table reflects only the current
        /// application's events.
        /// </summary>
        public StringBuilder Compile(bool logEnabled)
        {
            this._logEnabled = logEnabled;

            FixedTable export = new FixedTable();
            JALBERIO.Common.Displays.Compilers.ICompilableCharactersInfo pCharsInfo = this._appl.Display.CharactersInfo as JALBERIO.Common.Displays.Compilers.ICompilableCharactersInfo;
            if (this._appl.ApplicationLogicEvents != null)
            {
                foreach (IApplicationLogicEvent nextEvt in this._appl.ApplicationLogicEvents)
                {

                    this.pCompileSingleEvent(export, nextEvt, pCharsInfo);
                }
            }
			if (this._appl.ApplicationLogicEventsNotUI != null)
			{
				foreach (IApplicationLogicEvent nextEvt in this._appl.ApplicationLogicEventsNotUI)
				{

					this.pCompileSingleEvent(export, nextEvt, pCharsInfo);
				}
			}
							
			this._container.SetTable(eDBTableType.AlarmTable, export.TableStream);
			return export.TableStream;
        }

        public StringBuilder GetLog(eLogFormat type)
        {
            if (type == eLogFormat.Txt)
                return _getTextualLog();
            else
                return _getXMLLog();
        }

        #endregion

        #region Private Members

        /// <summary>
        /// Each status adds its id in two hex digits, a two-digit zero filler and the status's
        /// ApplicationStrings offset, so two statuses give two such groups. An event with null
        /// Statuses gets no record and no AlarmTable offset.
        /// </summary>
        private void pCompileSingleEvent(FixedTable alarmTable, IApplicationLogicEvent nextEvt, ICompilableCharactersInfo charsInfo)
        {

            if (nextEvt.Statuses == null)
            {
                return;
            }
            StringBuilder sbEvt = new StringBuilder();
			foreach (IUserText next in nextEvt.Statuses)
            {
                IApplicationEventStatus nextStatus = next as IApplicationEventStatus;
                int iId = nextStatus.Id;
                string sReferenceOfEventString = (nextStatus as ICompile).GetOffset(eDBTableType.ApplicationStrings);
                sbEvt.Append(charsInfo.ToHex(iId, 2));
                sbEvt.Append(charsInfo.ToHex(0, 2)); // filler
                sbEvt.Append(sReferenceOfEventString);
            }
            (nextEvt as ICompile).SetOffset(eDBTableType.AlarmTable, alarmTable.Add(sbEvt.ToString()));

        }

        /// <summary>
        /// The length shown is in bytes, half the hex character count.
        /// </summary>
        private StringBuilder _getTextualLog()
        {
            StringBuilder pRet;
            if (_logEnabled)
            {
                pRet = new StringBuilder();

                StringBuilder pTmp = this._container.GetTable(eDBTableType.AlarmTable);
                if (pTmp != null)
                {
                    pRet.AppendLine();
                    pRet.AppendLine("AlarmTable (" + (pTmp.Length >> 1) + ") = " + pTmp.ToString());
                }
            }
            else
            {
                pRet = new StringBuilder("Alarm Table Logger not enabled");
            }
            return pRet;
        }

        private StringBuilder _getXMLLog()
        {
            StringBuilder pRet;
            if (_logEnabled)
            {
                pRet = new StringBuilder();
                StringBuilder pTmp = this._container.GetTable(eDBTableType.AlarmTable);
                if (pTmp != null)
                {
                    pRet.AppendLine("<Table Type='" + eDBTableType.AlarmTable +
                        "' Length='" + (pTmp.Length >> 1) + "'>" +
                        pTmp.ToString() + "</Table>");
                }
            }
            else
            {
                pRet = new StringBuilder("<!-- Alarm Table Logger not enabled -->");
            }
            return pRet;
        }

        #endregion

        #region ICompiler Members


        /// <summary>
        /// Only the source application changes; the next Compile rebuilds the table from it.
        /// </summary>
        public void SetApplication(JALBERIO.Common.Displays.IDisplayApplication app)
        {
            _appl = app;
        }

        #endregion
    }
}
