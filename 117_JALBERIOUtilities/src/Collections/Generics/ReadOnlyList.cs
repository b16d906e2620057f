using System;
using System.Collections.Generic;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.Utilities.Collections.Generics
{
    /// <summary>
    /// Read-only list over m_innerList; derived lists fill and change m_innerList themselves.
    /// </summary>
    [Serializable]
    public class ReadOnlyList<T> : IReadOnlyList<T>
    {
        protected List<T> m_innerList;

        public ReadOnlyList()
        {
            m_innerList = new List<T>();
        }

        /// <summary>
        /// The items are copied, so later changes to the source do not show in this list.
        /// </summary>
        public ReadOnlyList(IEnumerable<T> list)
        {
            m_innerList = new List<T>(list);
        }

        public ReadOnlyList(System.Collections.IEnumerable list)
        {
            m_innerList = new List<T>();
            foreach (T item in list)
                m_innerList.Add(item);
        }

        public T this[int index]
        {
            get { return m_innerList[index]; }
        }

        public int Count
        {
            get { return m_innerList.Count; }
        }

        public bool Contains(T item)
        {
            return m_innerList.Contains(item);
        }

        public T Find(Predicate<T> match)
        {
            return m_innerList.Find(match);
        }

        public IReadOnlyList<T> FindAll(Predicate<T> match)
        {
            return new ReadOnlyList<T>(m_innerList.FindAll(match));
        }

        public IEnumerator<T> GetEnumerator()
        {
            return m_innerList.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_innerList.GetEnumerator();
        }

        /// <summary>
        /// Same as Clone(eCloningMode.Deep).
        /// </summary>
        public IReadOnlyList<T> Clone()
        {
            return (IReadOnlyList<T>)Clone(eCloningMode.Deep);
        }

        object ICloneable.Clone()
        {
            return Clone(eCloningMode.Deep);
        }

        /// <summary>
        /// The copy keeps the runtime type of this list. Shallow shares the items; the deep modes
        /// put a clone of each item in the copy (value types are copied as they are), and throw
        /// InvalidOperationException for an item that is not ICloneable.
        /// </summary>
        public object Clone(eCloningMode mode)
        {
            ReadOnlyList<T> toReturn = (ReadOnlyList<T>)this.MemberwiseClone();
            toReturn.m_innerList = new List<T>(m_innerList.Count);
            foreach (T item in m_innerList)
            {
                toReturn.m_innerList.Add(mode == eCloningMode.Shallow ? item : CloningUtility.CloneItem(item));
            }
            return toReturn;
        }
    }
}
