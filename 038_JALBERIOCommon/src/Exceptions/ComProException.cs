/*
 * ComPro exception, a subtype of this namespace's ApplicationException carrying only a message.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class ComProException:ApplicationException
    {
        public ComProException(String msg)
            : base(msg) { }
    }
}
