/*
 * Declares two exception types that derive from ApplicationException, each only passing a message
 * and an optional inner exception to the base constructor, so callers can catch either kind by its
 * own type.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine
{
    public class InvalidEngineInizializationException : ApplicationException
    {
        public InvalidEngineInizializationException (string message)
            : base(message)
        {
        }

        /// <summary>
        /// Keeps the underlying cause reachable through InnerException.
        /// </summary>
        public InvalidEngineInizializationException (string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }

    public class FxJobProtocolException : ApplicationException
    {
        public FxJobProtocolException(string message)
            : base(message)
        {
        }

        public FxJobProtocolException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
