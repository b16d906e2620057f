using System;

using JALBERIO.FxCommProBACnet.Driver;

namespace JALBERIO.FXCommProBacNet.Engine
{
    /// <summary>
    /// Exception for describe the fx application synchronizer fail.
    /// </summary>
    public class FxApplicationSynchronizerException : ApplicationException
    {
        /// <summary>
        /// The constructor of <see cref="FxApplicationSynchronizerException"/> class.
        /// </summary>
        /// <param name="message"> Describe message string.</param>
        public FxApplicationSynchronizerException(String message)
            : base(message)
        {
        }

        /// <summary>
        /// The constructor of <see cref="FxApplicationSynchronizerException"/> class.
        /// </summary>
        /// <param name="message"> Describe message string.</param>
        /// <param name="innerException">inner exception object.</param>
        public FxApplicationSynchronizerException(String message, Exception innerException)
            : base(message, innerException)
        {

        }
    }
}
