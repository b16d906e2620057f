/*
 * Network failure exception, a message-only subtype of ProviderException.
 */
using System;

namespace JALBERIO.Common.Items.Providers
{
    public class NetworkException : Items.Providers.ProviderException
    {
        public NetworkException(String msg)
            : base(msg) { }
    }
}
