using System;
using JALBERIO.FXCommProN2.Server;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// This class is for the NetworkException
    /// </summary>
    public class NetworkException : ApplicationException
    {
        // Construction ***********************************************************
        private eNetworkError _NetworkError;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="message"></param>
        public NetworkException(string message) : base(message)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="source"></param>
        /// <param name="message"></param>
        public NetworkException(string source, string message) : base(message)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="NetworkError"></param>
        public NetworkException(eNetworkError NetworkError)
        {
            // Only this constructor sets the error code; the two message constructors leave
            // NetworkError at the enum's default value, and this one leaves the message at the
            // base default.
            _NetworkError = NetworkError;
        }

        /// <summary>
        /// Access for Network Layer Error
        /// </summary>
        public eNetworkError NetworkError
        {
            // Meaningful only for exceptions built from an eNetworkError; check which constructor
            // raised it before relying on it.
            get { return _NetworkError; }
        }
    }
}
