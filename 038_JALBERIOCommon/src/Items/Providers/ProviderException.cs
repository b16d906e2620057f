/*
 * Base for provider exceptions, passing its message to BaseException.
 */
using System;

namespace JALBERIO.Common.Items.Providers
{
    public class ProviderException : Exceptions.BaseException
    {
        public ProviderException(String msg)
            : base(msg) { }
    }
}
