/*
 * Application-level base exception; inside this namespace it hides System.ApplicationException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class ApplicationException : BaseException
    {
        public ApplicationException(String msg)
            : base(msg) { }
    }
}
