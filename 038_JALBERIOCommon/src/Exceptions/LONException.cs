/*
 * LON exception, a message-only subtype of NetworkProfileException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class LONException : NetworkProfileException
    {
        public LONException(String msg)
            : base(msg) { }
    }
}
