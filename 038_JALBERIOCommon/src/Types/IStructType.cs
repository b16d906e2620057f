/*
 * A structure type with an ordered list of field types and an IsArray flag. A struct value can be
 * built from a sequence of values, an array of values or an IArrayValue.
 */
using System.Collections.Generic;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Types
{
    public interface IStructType : IType
    {
        bool IsArray
        {
            get;
        }

        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IType> Fields
        {
            get;
        }

        IStructValue CreateValue(IEnumerable<IValue> val);
        IStructValue CreateValue(IValue[] values);
        IStructValue CreateValue(IArrayValue value);
    }
}
