/*
 * Provider timeout exception; inside this namespace it hides System.TimeoutException.
 */
using System;

namespace JALBERIO.Common.Items.Providers
{
    public class TimeoutException : ProviderException
    {
        public TimeoutException(String msg)
            : base(msg) { }
    }
}
