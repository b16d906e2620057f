/*
 * Holds the outcome of the register-template step. Each constructor passes a status and the
 * RegisterTemplate tab model to the base Result. The object also carries an output path, a
 * protocol support-file count and three documentation flags. Callers add messages with AddMessage
 * and read them back through ActionMessages.
 */
using System.Collections.Generic;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    public class AppWizardsSettingsResult : Result, IAppWizardsSettingsResult
    {
        /// <summary>
        /// Both constructors create this list, so AddMessage never finds it null. Messages keep
        /// their insertion order, and duplicates are kept.
        /// </summary>
        List<string> m_Messages;
        string _outputPath;
        int _reqProtocolFiles;
        bool _requiredProtocolDocumentation;
        bool _requiredHwIODocumentation;
        bool _requiredCompleteDocumentation;

        /// <summary>
        /// With no argument the status is Completed. Callers that need another status use the
        /// constructor below.
        /// </summary>
        public AppWizardsSettingsResult() : base(eResultStatus.Completed, eTabModel.RegisterTemplate) {
            m_Messages = new List<string>();
        }

        public AppWizardsSettingsResult(eResultStatus s) : base(s, eTabModel.RegisterTemplate) {
            m_Messages = new List<string>();
        }

        public void AddMessage(string msg) {
            m_Messages.Add(msg);
        }

        #region IAppWizardsSettingsResult Members

        public string OutputPath
        {
            get { return _outputPath; }
            set { _outputPath = value; }
        }

        public int RequiredProtocolSupportFile
        {
            get { return _reqProtocolFiles; }
            set { _reqProtocolFiles = value; }
        }

        public bool RequiredProtocolDocumentation {
            get { return _requiredProtocolDocumentation; }
            set { _requiredProtocolDocumentation = value; }
        }

        public bool RequiredHwIODocumentation {
            get { return _requiredHwIODocumentation; }
            set { _requiredHwIODocumentation = value; }
        }

        /// <summary>
        /// This property is not part of IAppWizardsSettingsResult, so only code that holds the
        /// class type can read or set it.
        /// </summary>
        public bool RequiredCompleteDocumentation {
            get { return _requiredCompleteDocumentation; }
            set { _requiredCompleteDocumentation = value; }
        }

        #endregion

        #region IAppWizardsSettingsResult Members


        public IEnumerable<string> ActionMessages
        {
            // The cast returns the same list object, not a copy. An enumeration taken earlier
            // therefore sees later messages, and calling AddMessage while enumerating makes the
            // List enumerator throw.
            get { return  (IEnumerable<string>) m_Messages; }
        }

        #endregion
    }
}
