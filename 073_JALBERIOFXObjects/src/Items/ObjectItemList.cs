/*
 * Read-only list of object items that can still be changed through Add, Remove and the internal
 * Insert, all of which work on the inherited m_innerList. Lookup by name or key returns the first
 * match, or default(T) when nothing matches. GetPreviousItem returns the item whose FWInfo
 * position is one below that of the given item.
 */
using System;
using System.Collections.Generic;
using System.Collections;

using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Objects;

namespace JALBERIO.FX.Objects.Items
{
    [Serializable]
    public class ObjectItemList<T> : ReadOnlyList<T>, IObjectItemList<T> where T : IObjectItem
    {
        #region Public
        #region Constructors
        public ObjectItemList()
        { }


        public ObjectItemList(ICollection<T> innerlist)
            :
            base(innerlist)
        { }
        #endregion

        public void Add(T item)
        {
            m_innerList.Add(item);
        }

        public void Remove(T item)
        {
            m_innerList.Remove(item);
        }

        public IApplicationItem GetPreviousItem(IApplicationItem item)
        {
            // An item that is not an IObjectItem has no previous item and gets null.
            if (item is IObjectItem)
            {
                // Cast to the concrete ObjectItem, so the given item must be an ObjectItem.
                ObjectItem objectItem = (ObjectItem)(object)item;

                foreach (T x in this)
                {
                    // For an item at position 5, this returns the first item at position 4; an
                    // item at the lowest position, or one with no item just below it, gets null.
                    if (x.FWInfo.Position == objectItem.FWInfo.Position - 1)
                    {
                        return (IApplicationItem)x;
                    }
                }
            }
            return null;
        }

        internal void Insert(int index, T item)
        {
            m_innerList.Insert(index, item);
        }

        public T GetItemByName(string name)
        {
            return m_innerList.Find(delegate(T item)
            {
                // Names are compared with ==, so the match is exact and case-sensitive; keys are
                // compared the same way below.
                return item.Name == name;
            });
        }

        public T GetItemByKey(string key)
        {
            return m_innerList.Find(delegate(T item)
            {
                return item.Key == key;
            });
        }

        #endregion
    }
}
