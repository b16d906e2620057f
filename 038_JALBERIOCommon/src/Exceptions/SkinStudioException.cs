/*
 * SkinStudio exception, a message-only subtype of ApplicationException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class SkinStudioException : ApplicationException
    {
        public SkinStudioException(String msg)
            : base(msg) { }
    }
}
