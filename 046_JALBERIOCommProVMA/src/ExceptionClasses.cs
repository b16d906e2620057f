/*
 * Two ApplicationException types let callers tell a failed read of a box flow point from a failed
 * write. Every constructor hands only the message text to the base exception.
 */
using System;

namespace JALBERIO.CommPro.VMA
{
    public class ReadBoxFlowPointException : System.ApplicationException
    {
        public ReadBoxFlowPointException(string message)
            : base(message)
        {
        }

        public ReadBoxFlowPointException(string source, string message)
            : base(message)
        {

        }
    }

    public class WriteBoxFlowPointException : System.ApplicationException
    {
        public WriteBoxFlowPointException(string message)
            : base(message)
        {
        }

        public WriteBoxFlowPointException(string source, string message)
            : base(message)
        {

        }
    }
}
