/*
 * Exception for cloning failures, passing its message to BaseException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class CloningException:BaseException
    {
        public CloningException(String msg)
            : base(msg) { }
    }
}
