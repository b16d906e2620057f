using System.Collections.Generic;

namespace JALBERIO.Common.Collections
{
    /// <summary>
    /// Read-only list that can be enumerated and counted.
    /// </summary>
    public interface IListEnumerable<T> : IEnumerable<T>
    {
        int Count { get; }
    }
}
