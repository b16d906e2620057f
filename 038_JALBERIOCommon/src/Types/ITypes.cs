using System.Collections;
using System.Collections.Generic;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A read-only indexed list of types. Indexes run from 0 to Count - 1.
    /// </summary>
    public interface ITypes : IEnumerable
    {
        #region	Properties
        /// <summary>
        /// Gets the number of types in the list
        /// </summary>
        int Count { get;}

        /// <summary>
        /// Gets the type at the specified index.
        /// </summary>
        IType this[int index] { get;}
        #endregion
    }
}
namespace JALBERIO.Common.Types
{
    /// <summary>
    /// A read-only indexed list of values. Indexes run from 0 to Count - 1, matching ITypes.
    /// </summary>
    public interface IValues : IEnumerable
    {
        #region	Properties
        /// <summary>
        /// Gets the number of values in the list
        /// </summary>
        int Count {get;}

        /// <summary>
        /// Gets the value at the specified index.
        /// </summary>
        IValue this[int index] { get; }
        #endregion
    }
}
