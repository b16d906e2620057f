/*
 * Exception for a reference that cannot be found, a message-only subtype of ProviderException.
 */
using System;

namespace JALBERIO.Common.Items.Providers
{
    public class ReferenceNotFoundException : ProviderException
    {
        public ReferenceNotFoundException(String msg)
            : base(msg) { }
    }
}
