/*
 * Holds the outcome of a finished workflow. The constructor stores the status and four strings
 * once, and the IWorkflowResult getters hand them back unchanged. No member writes the fields
 * after construction, so a result cannot change once built.
 */
namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// Result of a workflow that ran to its end: the application written and its header data.
    /// </summary>
    public class ExpressWorkflowResult : IWorkflowResult
    {
        private eOperationStatus m_Status;
        private string m_ApplicationName;
        private string m_Author;
        private string m_Description;
        private string m_ApdFileName;

        /// <summary>
        /// Arguments are stored as given, with no checks, so a null name or file name reaches
        /// callers as null.
        /// </summary>
        public ExpressWorkflowResult(eOperationStatus status, string applicationName, string author, string description, string apdFileName)
        {
            m_Status = status;
            m_ApplicationName = applicationName;
            m_Author = author;
            m_Description = description;
            m_ApdFileName = apdFileName;
        }

        #region IWorkflowResult Members

        public eOperationStatus Status
        {
            get { return m_Status; }
        }

        public string ApplicationName
        {
            get { return m_ApplicationName; }
        }

        public string Author
        {
            get { return m_Author; }
        }

        public string Description
        {
            get { return m_Description; }
        }

        public string ApdFileName
        {
            get { return m_ApdFileName; }
        }

        #endregion
    }
}
