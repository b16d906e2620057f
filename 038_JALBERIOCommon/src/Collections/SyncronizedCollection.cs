using System;
using System.Collections;

namespace JALBERIO.Common.Collections
{
    /// <summary>
    /// Base of collections shared between threads: every call on InnerList is made under its lock,
    /// and enumeration runs over a copy taken under that lock.
    /// </summary>
    [Serializable]
    public class SyncronizedCollection : IEnumerable
    {
        private ArrayList _innerList = ArrayList.Synchronized(new ArrayList());

        protected ArrayList InnerList
        {
            get { return _innerList; }
        }

        public int Count
        {
            get { return _innerList.Count; }
        }

        public void Clear()
        {
            _innerList.Clear();
        }

        public void RemoveAt(int index)
        {
            _innerList.RemoveAt(index);
        }

        public IEnumerator GetEnumerator()
        {
            object[] items;
            lock (_innerList.SyncRoot)
            {
                items = _innerList.ToArray();
            }
            return items.GetEnumerator();
        }
    }
}
