/*
 * Out-of-range exception for types; Converter.ToShortFloat throws it for values outside the
 * short-float limits.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class OutOfRangeException : TypesException
    {
        public OutOfRangeException(String msg) : base(msg) { }
    }
}
