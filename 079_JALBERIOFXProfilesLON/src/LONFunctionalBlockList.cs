/*
 * Keeps a LON profile's functional blocks in insertion order, wrapping a List and passing every
 * IList, ICollection and enumeration call straight to it. The lookup methods scan that list from
 * the start and return the first match, so the order of Add and Insert calls decides which block
 * wins when keys or names repeat. Key 0 marks the system block, and the first block with any other
 * key counts as primary. When nothing matches, a lookup returns null, or -1 for the index search.
 */
namespace JALBERIO.FX.Profiles.LON
{
    using System;
    using System.Collections.Generic;
    using JALBERIO.Common.Network.LON;

    [Serializable()]
    internal class LONFunctionalBlockList : System.Collections.Generic.IList<ILONFunctionalBlock>, ILONFunctionalBlockList
    {
        /// <summary>
        /// Single backing store for every member. Add does not check for duplicates or null, but
        /// the lookups read Key or Name from each entry they reach, so entries are expected to be
        /// non-null.
        /// </summary>
        private List<ILONFunctionalBlock> m_oListFunctionalBlocks = new List<ILONFunctionalBlock>();

        #region ILONFunctionalBlockList Members

        /// <summary>
        /// Gets the functional block by key.
        /// </summary>
        /// <param name="nKey"></param>
        /// <returns></returns>
        public ILONFunctionalBlock GetFromKey(long nKey)
        {
            ILONFunctionalBlock fb;

            // Linear scan, first match wins: with keys [0, 20000], GetFromKey(20000) returns the
            // second entry and GetFromKey(5) returns null.
            for (int i = 0; i < m_oListFunctionalBlocks.Count; i++)
            {
                fb = m_oListFunctionalBlocks[i] as ILONFunctionalBlock;
                if (fb.Key == nKey)
                    return fb;
            }
            return null;
        }

        /// <summary>
        /// Gets the functional block by name.
        /// </summary>
        /// <param name="strName"></param>
        /// <returns></returns>
        public ILONFunctionalBlock GetFromName(string strName)
        {
            ILONFunctionalBlock fb;

            for (int i = 0; i < m_oListFunctionalBlocks.Count; i++)
            {
                fb = m_oListFunctionalBlocks[i] as ILONFunctionalBlock;
                // String equality here is ordinal and case-sensitive, so "PrimaryFB" does not
                // match "primaryfb".
                if (fb.Name == strName)
                    return fb;
            }
            return null;
        }

        /// <summary>
        /// Gets the first primary functional block.
        /// </summary>
        /// <returns></returns>
        public ILONFunctionalBlock GetPrimaryFunctionalBlock()
        {
            ILONFunctionalBlock fb;

            for (int i = 0; i < m_oListFunctionalBlocks.Count; i++)
            {
                fb = m_oListFunctionalBlocks[i] as ILONFunctionalBlock;
                // Any non-zero key qualifies, not only 20000: with keys [0, 20001, 20000] this
                // returns the 20001 block, because it comes first in the list.
                if (fb.Key != 0)
                    return fb;
            }
            return null;
        }

        /// <summary>
        /// Gets the system functional block.
        /// </summary>
        /// <returns></returns>
        public ILONFunctionalBlock GetSystemFunctionalBlock()
        {
            ILONFunctionalBlock fb;

            for (int i = 0; i < m_oListFunctionalBlocks.Count; i++)
            {
                fb = m_oListFunctionalBlocks[i] as ILONFunctionalBlock;
                // The system block is identified only by key 0, so if two blocks share key 0, the
                // earlier one is returned.
                if (fb.Key == 0)
                    return fb;
            }
            return null;
        }

        /// <summary>
        /// Must get indes based on key.
        /// </summary>
        /// <param name="nKey"></param>
        /// <returns></returns>
        public int GetFunctionalBlockIndex(long nKey)
        {
            ILONFunctionalBlock fb;

            // Returns a list position that can be passed to the indexer or RemoveAt. That position
            // shifts after any Insert or removal earlier in the list.
            for (int i = 0; i < m_oListFunctionalBlocks.Count; i++)
            {
                fb = m_oListFunctionalBlocks[i] as ILONFunctionalBlock;
                if (fb.Key == nKey)
                    return i;
            }
            return -1;

        }
        #endregion

        #region IList implementation

        public int IndexOf(ILONFunctionalBlock item)
        {
            return m_oListFunctionalBlocks.IndexOf(item);
        }

        public void Insert(int index, ILONFunctionalBlock item)
        {
            m_oListFunctionalBlocks.Insert(index, item);
        }

        public void RemoveAt(int index)
        {
            m_oListFunctionalBlocks.RemoveAt(index);
        }

        public ILONFunctionalBlock this[int index]
        {
            get
            {
                return m_oListFunctionalBlocks[index];
            }
            set
            {
                m_oListFunctionalBlocks[index] = value;
            }
        }

        #endregion

        #region ICollection implementation

        public void Add(ILONFunctionalBlock item)
        {
            m_oListFunctionalBlocks.Add(item);
        }

        public void Clear()
        {
            m_oListFunctionalBlocks.Clear();
        }

        public bool Contains(ILONFunctionalBlock item)
        {
            return m_oListFunctionalBlocks.Contains(item);
        }

        public void CopyTo(ILONFunctionalBlock[] array, int arrayIndex)
        {
            m_oListFunctionalBlocks.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return m_oListFunctionalBlocks.Count; }
        }

        public bool IsReadOnly
        {
            // Always writable, since every mutator passes straight through to the backing list.
            get { return false; }
        }

        public bool Remove(ILONFunctionalBlock item)
        {
            return m_oListFunctionalBlocks.Remove(item);
        }

        #endregion

        #region IEnumerable implementation

        public IEnumerator<ILONFunctionalBlock> GetEnumerator()
        {
            // The enumerator comes from List, so adding or removing blocks while a foreach is
            // running makes the next MoveNext throw InvalidOperationException.
            return m_oListFunctionalBlocks.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_oListFunctionalBlocks.GetEnumerator();
        }

        #endregion

    }
}
