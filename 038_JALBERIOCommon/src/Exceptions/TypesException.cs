/*
 * Base for type-related exceptions, passing its message to BaseException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class TypesException : BaseException
    {
        public TypesException(String msg)
            : base(msg)
        {}
    }
}
