/*
 * Exception derived from ApplicationException, built from a message alone or from a message plus
 * the exception that caused it.
 */
using System;

namespace JALBERIO.CommPro.UI.Layout
{
    public class SerializeLayoutException : ApplicationException
    {
        public SerializeLayoutException(string message)
            : base(message)
        {
        }

        public SerializeLayoutException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
