/*
 * A text type that creates a text value from a string.
 */
using System;

namespace JALBERIO.Common.Types
{
    public interface ITextType : IType
    {
        ITextValue CreateValue(String val);
    }
}
