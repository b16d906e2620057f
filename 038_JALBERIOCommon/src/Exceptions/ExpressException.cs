/*
 * Express exception, a message-only subtype of this namespace's ApplicationException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class ExpressException : ApplicationException
    {
        public ExpressException(String msg)
            : base(msg){}
    }
}
