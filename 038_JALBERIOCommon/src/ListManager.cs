/*
 * Declares three exception types whose only constructor takes no arguments, so none carries a
 * custom message or inner exception.
 */
using System;
using JALBERIO.Common.Interfaces;

namespace JALBERIO.Common
{
    /// <summary>
    /// Inside JALBERIO.Common, this name is found before System.TimeoutException.
    /// </summary>
    public class TimeoutException : Exception
    {
        public TimeoutException()
        {
        }
    }

    public class ReferenceNotFoundException : Exception
    {
        public ReferenceNotFoundException()
        {
        }
    }

    public class NetworkException : Exception
    {
        public NetworkException()
        {
        }
    }
}
