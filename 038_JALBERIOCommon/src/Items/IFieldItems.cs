using System;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Exceptions;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Collection of IFieldItem, containing the field items of the IStructItem
    /// </summary>
    public interface IFieldItems: IReadOnlyList<IFieldItem>, ICloneable
    {
        /// <summary>
        /// Returns the field with the given key.
        /// </summary>
        IFieldItem this[string key] { get; }

        /// <summary>
        /// Appends a field to the collection.
        /// </summary>
        void Add(IFieldItem item);

        /// <summary>
        /// Clear the collection and allow multiple modical of the content of the collection
        /// </summary>
        void Clear();
    }
}
