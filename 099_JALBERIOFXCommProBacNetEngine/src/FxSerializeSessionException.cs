using System;

using JALBERIO.FxCommProBACnet.Driver;

namespace JALBERIO.FXCommProBacNet.Engine
{
    /// <summary>
    /// Load and save session data exception.
    /// </summary>
    public class FxSerializeSessionException : ApplicationException
    {
        /// <summary>
        /// The constructor of <see cref="FxSerializeSessionException"/> class.
        /// </summary>
        /// <param name="message"> Describe message string.</param>
        public FxSerializeSessionException(String message)
            : base(message)
        {
        }

        /// <summary>
        /// The constructor of <see cref="FxSerializeSessionException"/> class.
        /// </summary>
        /// <param name="message"> Describe message string.</param>
        /// <param name="innerException">inner exception object.</param>
        public FxSerializeSessionException(String message, Exception innerException)
            : base(message, innerException)
        {

        }
    }
}
