namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// This class is for the ApplicationDownloadException
    /// </summary>
    public class ApplicationDownloadException : ProcedureException
    {
        // Construction ***********************************************************
        private AppDownloadCheckFailure _check;

        /// <summary>
        /// Constructor for the ApplicationDownloadException
        /// </summary>
        /// <param name="check"></param>
        public ApplicationDownloadException(AppDownloadCheckFailure check)
            : base("Application Download Exception.")
        {
            //Save off the ApplicationDownloadCheckFailure Exception value in the member variable
            _check = check;
        }
        /// <summary>
        /// Same as the single-argument form but with a custom message; the check failure is kept
        /// for callers that switch on it.
        /// </summary>
        public ApplicationDownloadException(AppDownloadCheckFailure check, string message)
            : base(message)
        {
            _check = check;
        }


        // Properties **************************************************************

        /// <summary>
        /// Access for ApplicationDownloadCheckFailure
        /// </summary>
        public AppDownloadCheckFailure CheckFailure
        {
            // Failure kind fixed at construction, readable by handlers that need more than the
            // message.
            get { return _check; }
        }
    }
}
