/*
 * Chain of message-only format exceptions, from FormatException to FileFormatException to
 * ApdFormatException; here the unqualified FormatException hides System.FormatException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class FormatException : BaseException{
        public FormatException(String msg)
            : base(msg) { }
    }

    public class FileFormatException : FormatException
    {
        public FileFormatException(String msg)
            : base(msg) { }
    }

    public class ApdFormatException : FileFormatException
    {
        public ApdFormatException(String msg)
            : base(msg) { }
    }
}
