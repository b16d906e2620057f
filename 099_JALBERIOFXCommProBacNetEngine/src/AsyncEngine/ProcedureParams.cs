using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine
{
    /// <summary>
    /// This is the base class for all the procedure specific polymorphic classes. 
    /// </summary>
    public class ProcedureParams
    {
        /// <summary>
        /// The timeout value of any method request 
        /// </summary>
        protected int _timeout;

        /// <summary>
        /// The number of retries for any method request 
        /// </summary>
        protected int _retries;

        /// <summary>
        /// Stays at -1 unless a derived class overrides UniqueID.
        /// </summary>
        private int _uniqueID = -1;

        /// <summary>
        /// Creates a new ProcedureParams object
        /// </summary>
        public ProcedureParams()
        {
            // Defaults are a timeout of 25 and 3 retries; the other constructors keep 3 retries
            // unless told otherwise.
            _timeout = 25;
            _retries = 3;
        }

        /// <summary>
        /// Creates a new ProcedureParams object
        /// </summary>
        /// <param name="timeout">
        /// The timeout value in seconds. 
        /// </param>
        public ProcedureParams(int timeout)
        {
            _timeout = timeout;
            _retries = 3;
        }

        /// <summary>
        /// Creates a new ProcedureParams object
        /// </summary>
        /// <param name="timeout">
        /// The timeout value in seconds. 
        /// </param>
        /// <param name="numberOfRetries">
        /// The number of retries. 
        /// </param>
        public ProcedureParams(int timeout, int numberOfRetries)
        {
            _timeout = timeout;
            _retries = numberOfRetries;
        }

        /// <summary>
        /// Gets or sets the timeout value for every request sent
        /// </summary>
        public int Timeout
        {
            get
            {
                return _timeout;
            }

            set
            {
                _timeout = value;
            }
        }

        /// <summary>
        /// Gets or sets the number retries for every request sent
        /// </summary>
        public int NumberOfRetries
        {
            get
            {
                return _retries;
            }

            set
            {
                _retries = value;
            }
        }

        /// <summary>
        /// Gets unique ID (this method always returns -1 as default, derived will result its own generic functionality)
        /// </summary>
        /// <returns>
        /// Unique ID
        /// </returns>
        public virtual int UniqueID()
        {
            return _uniqueID;
        }
    }
}
