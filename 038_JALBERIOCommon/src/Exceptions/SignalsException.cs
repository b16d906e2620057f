/*
 * Signals exception, a message-only subtype of TypesException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class SignalsException : TypesException
    {
        public SignalsException(String msg) : base(msg) { }
    }
}
