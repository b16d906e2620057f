/*
 * Defines a small exception family rooted in ProviderException, which derives from BaseException.
 * TimeoutException, ReferenceNotFoundException and NetworkException each derive from
 * ProviderException, so catching ProviderException also catches all three. Each constructor only
 * passes a message to its base, and none takes an inner exception.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class ProviderException : BaseException
    {
        #region Constructor
        public ProviderException(string msg)
            : base(msg)
        {
        }
        #endregion
    }

    /// <summary>
    /// System also has a TimeoutException, so code that imports both System and this namespace must
    /// qualify the name.
    /// </summary>
    public class TimeoutException : ProviderException
    {
        #region Constructor
        public TimeoutException(string msg)
            : base(msg)
        {
        }
        #endregion
    }

    public class ReferenceNotFoundException : ProviderException
    {
        #region Constructor
        public ReferenceNotFoundException(string msg)
            : base(msg)
        {
        }
        #endregion
    }

    public class NetworkException : ProviderException
    {
        #region Constructor
        public NetworkException(string msg)
            : base(msg)
        {
        }
        #endregion
    }
}
