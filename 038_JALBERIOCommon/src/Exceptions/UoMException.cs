/*
 * UoM exception, a message-only subtype of TypesException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class UoMException : TypesException
    {
        public UoMException(String msg) : base(msg) { }
    }
}
