/*
 * Keeps the items of a profile in two lists split by IsPermanent, permanent (CPs) and volatile
 * (NVs), plus a list of macro attributes. AddItem numbers each item by its position in its list at
 * the time it is added. Key lookups try the volatile list first, then the permanent one, going
 * down into struct fields when no top-level item matches. Network items match by PointKey and
 * others by Key. Read-only wrappers expose the lists, and Clone makes a deep copy.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Profiles
{
    /// <summary>
    /// Implementation of IProfile
    /// </summary>
    /// <typeparam name="T"></typeparam>
    [Serializable]
    public abstract partial class Profile<T> : IProfile<T> where T : IApplicationItem
    {
        private string msName;
        private string msDescription;
        protected List<T> m_permanentList;
        protected List<T> m_volatileList;
        private List<IMacroAttribute> m_attributes;

        /// <summary>
        /// Default constructor
        /// </summary>
        public Profile() : this ("","") { ;}

        public Profile(string Name, string Description)
        {
            msName = Name;
            msDescription = Description;
            m_permanentList = new List<T>();
            m_volatileList = new List<T>();
            m_attributes = new List<IMacroAttribute>();
        }
		
        #region Public properties
        public string Name
        {        get { return msName; }        }

        public string Description
        {        get { return msDescription; }        }
        #endregion Public properties

        #region IProfile<T> implementation
        public void AddItem(T item)
        {
            IApplicationItem oItem = item as IApplicationItem;

            if (oItem.IsPermanent)
            {
                // Index is the list's count before adding, so items are numbered 0, 1, 2 in the
                // order added. Removals never renumber the rest.
                oItem.Index = m_permanentList.Count;
                m_permanentList.Add(item);
            }else{
                oItem.Index = m_volatileList.Count;
                m_volatileList.Add(item);
            }
        }

        public void RemoveItem(T item)
        {
            IApplicationItem oItem = item as IApplicationItem;
            // The item is removed from the list its IsPermanent names; an item that is not there
            // is ignored.
            if (oItem.IsPermanent)
            {
                m_permanentList.Remove(item);
            }else{
                m_volatileList.Remove(item);
            }
        }

        public void RemoveItem(string key)
        {
            // Searches volatile items, then permanent items, then attributes, all by Key. Only the
            // first match at top level is removed, and neither PointKey nor fields are consulted.
            T oItem = m_volatileList.Find(item => item.Key == key);
            if (oItem != null)
            {
                m_volatileList.Remove(oItem);
            }else{
                oItem = m_permanentList.Find(item => item.Key == key);
                if (oItem != null)
                {
                    m_permanentList.Remove(oItem);
                }else{
                    IMacroAttribute oAtt = m_attributes.Find(item => item.Key == key);
                    if (oAtt != null)
                    {
                        m_attributes.Remove(oAtt);
                    }
                }
            }
        }

        public T RetrieveItem(string key)
        {
		
			T theItem = default(T);
            theItem = SearchInCollection(key, m_volatileList);
            // The volatile list is searched first, so an NV wins over a CP that has the same key.
            if (theItem == null)
            {
                theItem = SearchInCollection(key, m_permanentList);
            }

            return theItem;
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<T> PermanentItems
        {
            get
            {
                // A new read-only wrapper on each call.
                return new ReadOnlyList<T>(m_permanentList); ;
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<T> VolatilesItems
        {
            get
            {
                return new ReadOnlyList<T>(m_volatileList);
            }
        }

        /// <summary>
        /// The volatile items (NVs), as PermanentItems gives the CPs.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<T> NVs
        {
            get { return VolatilesItems; }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<T> CPs
        {
            get { return PermanentItems; }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IMacroAttribute> Attributes
        {
            get
            {
                return new ReadOnlyList<IMacroAttribute>(m_attributes);
            }
        }

        public void AddAttribute(IMacroAttribute oAtt)
        {
            m_attributes.Add(oAtt);
        }

        public void RemoveAttribute(IMacroAttribute oAtt)
        {
            m_attributes.Remove(oAtt);
        }

        /// <summary>
        /// Deep Clone through serialization.
        /// </summary>
        /// <returns>Deep cloned copy of this object</returns>
        public object Clone()
        {
            return CloningUtility.Clone<IProfile<T>>(this);
        }
        #endregion IProfile<T> implementation

        /// <summary>
        /// Network items are found by their PointKey, the key the protocol profiles refer to them
        /// by; other items by Key. A struct's fields, which a protocol profile may expose one by one,
        /// are searched after the items. Returns default(T) when no item matches.
        /// </summary>
        private T SearchInCollection(string key, List<T> list)
        {
            // Only the first match at this level is kept. The loop below searches an item's fields
            // only while nothing has matched, depth-first in list order, and keeps only the fields
            // that are of type T.
            T theItem = list.Find(item => (item is INetworkItem ? ((INetworkItem)item).PointKey : item.Key) == key);
            foreach (T item in list)
                if (theItem == null && item.Fields != null)
                    theItem = SearchInCollection(key, item.Fields.OfType<T>().ToList());
            return theItem;
        }
    }
}
