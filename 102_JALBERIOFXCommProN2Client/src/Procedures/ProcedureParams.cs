namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Base for the procedure arguments. It holds a reply time-out in seconds (default 25) and a
    /// retry count (default 3).
    /// </summary>
    public class ProcedureParams
    {
        protected int _timeout;
        protected int _retries;

        public ProcedureParams()
        {
            _timeout      = 25;
            _retries      = 3;
        }

        /// <summary>
        /// Constructor method
        /// </summary>
        /// <param name="timeout"> This is the amount of seconds we expects to response... By default it is 25 seconds</param>
        public ProcedureParams(int timeout)
        {
            _timeout = timeout;
            _retries = 3;
        }

        public ProcedureParams(int timeout, int numberOfRetries)
        {
            _timeout = timeout;
            _retries = numberOfRetries;
        }

        
        public int Timeout
        {
            get { return _timeout; }
            set { _timeout = value; }
        }

        public int NumberOfRetries
        {
            get { return _retries; }
            set { _retries = value; }
        }
    }
}
