/*
 * An array value with a length and read-only access to its elements by index.
 */
using System.Collections;

namespace JALBERIO.Common.Types
{
    public interface IArrayValue : IValue, IStringConvertable, IEnumerable
    {
        int Length
        {
            get;
        }

        IValue this[int index]
        {
            get;
        }
    }
}
