/*
 * A read-only, cloneable type info list that can add one type string or several and can test
 * membership by ID.
 */
using System;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Types
{
    public interface ITypeInfoList : IReadOnlyList<ITypeInfo>, ICloneable, IStringConvertable
    {
        void Add(String type);
        void AddRange(String types);
        Boolean ContainsType(String id);
    }
}
