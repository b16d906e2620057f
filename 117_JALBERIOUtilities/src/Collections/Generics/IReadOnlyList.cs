using System;
using System.Collections.Generic;

namespace JALBERIO.Utilities.Collections.Generics
{
    /// <summary>
    /// A list its users can read, search and clone but not change.
    /// </summary>
    public interface IReadOnlyList<T> : IEnumerable<T>, ICloneable
    {
        T this[int index] { get; }

        int Count { get; }

        bool Contains(T item);

        T Find(Predicate<T> match);

        IReadOnlyList<T> FindAll(Predicate<T> match);

        new IReadOnlyList<T> Clone();
    }
}
