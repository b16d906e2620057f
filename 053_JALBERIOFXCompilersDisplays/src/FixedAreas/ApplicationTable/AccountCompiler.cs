/*
 * Builds the account area of the application table. Each account in the application gets one
 * entry: a four-digit zero placeholder followed by the account's VariableTablesStream offset. When
 * there is at least one account, the area is prefixed with ACCOUNT_AREA_ID and the account count,
 * each in two hex digits. It is then stored in the shared ApplicationTable under
 * AppTableTypeAccountTable, where the log methods read it back.
 */
using System;
using System.Text;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays.Accounts;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    /// <summary>
    /// This class is used to create and obtain info of account table.
    /// </summary>
    internal class AccountCompiler : IAreaCompiler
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

        #region Constructor

        internal AccountCompiler(IDisplayApplication appl, ApplicationTable table)
        {
            this._appl = appl;
            this._logEnabled = false;
            _container = table;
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
            #region Local variables
            _logEnabled = logEnabled;
            ICompilableCharactersInfo pCharsInfo = this._appl.Display.CharactersInfo as ICompilableCharactersInfo;
            StringBuilder sbAccountBuilder = new StringBuilder();
            StringBuilder sbAccountValues = new StringBuilder();
            #endregion

            #region Compiling process
            // Offsets are read as already stored on each account; the display compiler compiles
            // the setup table before the fixed areas.
            foreach (IAccount next in _appl.Accounts)
            {
                string sRef = (next as ICompile).GetOffset(eDBTableType.VariableTablesStream);
                sbAccountValues.Append("0000"); // label that will be populated when storing inside iControl
                sbAccountValues.Append(sRef);
             }
            #endregion

            #region Result
            // With no accounts the area stays empty, yet it is still stored below, replacing any
            // earlier account area with an empty one.
            if (sbAccountValues.Length > 0)
            {
                // ACCOUNT AREA - ID
                sbAccountBuilder.Append(pCharsInfo.ToHex((long)ApplicationTable.ACCOUNT_AREA_ID,2)); // area ID
                // # of accounts
				string numberOfAccountsInThisApplication = pCharsInfo.ToHex(_appl.Accounts.Count, 2);
                // Accounts.Count matches the number of entries added in the loop above, since each
                // account contributes one entry.
                sbAccountBuilder.Append(numberOfAccountsInThisApplication); 
                // ACCOUNT COLLECTION
                sbAccountBuilder.Append(sbAccountValues.ToString());
            }
            // add the area to the table
            _container.SetArea(eDBTableType.AppTableTypeAccountTable, sbAccountBuilder);
            #endregion 
            return sbAccountBuilder;
        }




        public StringBuilder GetLog(eLogFormat type)
        {
            if (type == eLogFormat.Txt)
                return _getTextualLog();
            else
                return _getXMLLog();
        }

        #endregion

        #region Private Functions

        /// <summary>
        /// Both log methods report the area length in hex characters, not in bytes as the alarm
        /// logs do.
        /// </summary>
        private StringBuilder _getTextualLog()
        {
            StringBuilder pRet;
            if (this._logEnabled)
            {
                pRet = new StringBuilder();
                pRet.AppendLine();
                string areaContent = _container.GetArea(eDBTableType.AppTableTypeAccountTable).ToString();
                pRet.AppendLine("Accounts Area (" + areaContent.Length + ") = " + areaContent);

            }
            else
            {
                pRet = new StringBuilder("Accounts Area Logger not enabled");
            }
            return pRet;
        }

        private StringBuilder _getXMLLog()
        {
            StringBuilder pRet;
            if (this._logEnabled)
            {
                pRet = new StringBuilder();
                string areaContent = _container.GetArea(eDBTableType.AppTableTypeAccountTable).ToString();
                pRet.AppendLine("<Area Type='" + eDBTableType.AppTableTypeAccountTable +
                                "' Length='" + areaContent.Length + "'>" +
                                areaContent + "</Area>");
            }
            else
            {
                pRet = new StringBuilder("<!-- Accounts Area Logger not enabled -->");
            }
            return pRet;
        }

        #endregion
    }
}
