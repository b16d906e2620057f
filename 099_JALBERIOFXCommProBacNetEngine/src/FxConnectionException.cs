using System;

using JALBERIO.FxCommProBACnet.Driver;

namespace JALBERIO.FXCommProBacNet.Engine
{
    /// <summary>
    /// Exception for describe the fx connection fail.
    /// </summary>
    public class FxConnectionException : ApplicationException
    {
        /// <summary>
        /// The constructor of <see cref="FxConnectionException"/> class.
        /// </summary>
        /// <param name="message"> Describe message string.</param>
        public FxConnectionException(String message)
            : base(message)
        {

        }

        /// <summary>
        /// The constructor of <see cref="FxConnectionException"/> class.
        /// </summary>
        /// <param name="message"> Describe message string.</param>
        /// <param name="innerException">inner exception object.</param>
        public FxConnectionException(String message, Exception innerException)
            : base(message, innerException)
        {

        }
    }
}
