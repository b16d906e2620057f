/*
 * Represents a workflow the user cancelled. Status is always CanceledByUser, every string property
 * is empty, the protocol support file is None and every documentation flag is false. Callers
 * reading it therefore get no application details and no requested output.
 */
using JALBERIO.FXBuilder.Plugins.Express.Server;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class CancelWorkflowResult : IWorkflowResult
    {
        #region IWorkflowResult Members

        public eOperationStatus Status
        {
            // This fixed value is the only member that carries information, so callers tell
            // cancellation apart from other outcomes by checking Status alone.
            get { return eOperationStatus.CanceledByUser; }
        }

        public string ApplicationName
        {
            get { return string.Empty; }
        }

        public string Author
        {
            get { return string.Empty; }
        }

        public string Description
        {
            get { return string.Empty; }
        }

        public string ApdFileName
        {
            get { return string.Empty; }
        }

        public string OutputPath
        {
            get { return string.Empty; }
        }

        public eNetworkProtocolSupportFile RequiredProtocolSupportFile
        {
            get { return eNetworkProtocolSupportFile.None; }
        }

        public bool RequiredProtocolDocumentation
        {
            get { return false; }
        }

        public bool RequiredHwIODocumentation
        {
            get { return false; }
        }

        public bool RequiredCompleteDocumentation
        {
            get { return false; }
        }

        #endregion
    }
}
