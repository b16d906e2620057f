/*
 * Base for network-profile exceptions, passing its message to BaseException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class NetworkProfileException : BaseException
    {
        public NetworkProfileException(String msg)
            : base(msg) { }
    }
}
