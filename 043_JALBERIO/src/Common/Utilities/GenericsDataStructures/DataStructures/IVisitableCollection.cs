using System;
using System.Collections.Generic;
using JALBERIO.Common.Utilities.GenericsDataStructures.Visitors;

namespace JALBERIO.Common.Utilities.GenericsDataStructures.DataStructures
{
    /// <summary>
    /// A collection whose elements a visitor can walk.
    /// </summary>
    public interface IVisitableCollection<T> : ICollection<T>, IComparable
    {
        void Accept(IVisitor<T> visitor);

        bool IsFixedSize { get; }

        bool IsEmpty { get; }

        bool IsFull { get; }
    }
}
