/*
 * A text value that also exposes its content as a string.
 */
using System;

namespace JALBERIO.Common.Types
{
    public interface ITextValue : IValue, IStringConvertable
    {
        String  ValueAsString
        {
            get;
        }
    }
}
