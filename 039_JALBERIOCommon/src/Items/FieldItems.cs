using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Represents a fields collection.
    /// </summary>
    [Serializable]
    public class FieldItems : ReadOnlyList<IFieldItem>, IFieldItems
    {
        #region CTORs

        /// <summary>
        /// Initializes a new instance of this object class. This is a default CTOR.
        /// </summary>
        public FieldItems() : base() { }

        /// <summary>
        /// Initializes a new empty instance sized for the given number of fields.
        /// </summary>
        public FieldItems(int capacity) : base() { m_innerList.Capacity = capacity; }

        /// <summary>
        /// Initializes a new instance of this object class.
        /// </summary>
        /// <param name="fields">The fields list.</param>
        public FieldItems(IEnumerable fields) : base(fields) { }

        #endregion

        #region Indexers

        /// <summary>
        /// Retrieves a field item by its key from this collection.
        /// </summary>
        /// <param name="key">The key of the field item to retrieve.</param>
        /// <returns>The retrieve field item. In case no such item was found, null is returned.</returns>
        public IFieldItem this[string key]
        {
            // Uses ordinal string equality, so a key differing only in case finds nothing; with
            // duplicate keys the first item added wins.
            get { return m_innerList.Find(fi => fi.Key == key); }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Adds a field item to this collection.
        /// </summary>
        /// <param name="item">The field item to add.</param>
        public void Add(IFieldItem item)
        {
            // No duplicate-key or null check is made, so a second field with the same key is
            // stored but never reachable through the string indexer.
            m_innerList.Add(item);
        }

        /// <summary>
        /// Removes all field items from this collection.
        /// </summary>
        public void Clear()
        {
            // Deserialization calls this to drop the default fields a new StructItem creates
            // before adding the fields read from XML.
            m_innerList.Clear();   
        }

        #endregion
    }
}
