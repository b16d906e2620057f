/*
 * Exception type derived from ApplicationException; its constructors hand a message, and
 * optionally the causing exception, straight to the base class.
 */
using System;

namespace JALBERIO.FX.UI.ConditionsEditor
{
    public class InvalidConditionException : System.ApplicationException
    {
        public InvalidConditionException(string message) : base(message) { }
        public InvalidConditionException(string message, Exception innerException) : base(message, innerException) { }
    }
}
