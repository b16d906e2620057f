/*
 * A structure value that exposes its field values as a read-only list.
 */
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Types
{
    public interface IStructValue : IValue, IStringConvertable
    {
        IReadOnlyList<IValue> Fields
        {
            get;
        }
    }
}
