/*
 * Holds the application objects in order, so each object's list position drives its index and its
 * O-prefixed key. Lookups by key and by name are linear scans, and name checks ignore case.
 * Removing objects also detaches their XML nodes, and RemapKeys then realigns every remaining
 * object's index with its new position.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System;
    using System.Collections;
    using System.Collections.Generic;

    internal class AppObjects : IEnumerable<AppObject>
    {
        // Data members:
        // ============
        private List<AppObject> m_oListAppObjects = new List<AppObject>();

        // Add:
        // ===
        internal void Add(AppObject oAppObject)
        {
            m_oListAppObjects.Add(oAppObject);
        }

        // Remove:
        // ======
        internal void Remove(List<AppObject> oListAppObjects)
        {
            // Each object's XML node is detached before the object leaves the list, so the object
            // must have been built from an XML node. The keys of the remaining objects are not
            // updated here.
            foreach (AppObject oAppObject in oListAppObjects)
            {
                oAppObject.RemoveXmlNode();
                m_oListAppObjects.Remove(oAppObject);
            }
        }

        // RemapKey:
        // ========
        internal void RemapKeys()
        {
            // Objects are processed in list order and each one finds its own position. The list
            // itself is not changed during the loop.
            foreach (AppObject oAppObject in this)
            {
                oAppObject.RemapKey(this);
            }
        }

        // GetItem:
        // =======
        internal AppObject GetItem(string strGlobalKey)
        {
            foreach (AppObject oAppObject in m_oListAppObjects)
            {
                // Returns the first object whose key matches exactly, or null if none does. Keys
                // are case-sensitive here, so o2 does not find O2.
                if (oAppObject.GlobalKey == strGlobalKey)
                    return oAppObject;
            }

            return null;
        }

        // Item:
        // ===
        internal AppObject this[int nIndex]
        {
            get
            {
                return m_oListAppObjects[nIndex];
            }
        }

        // Count:
        // =====
        internal int Count
        {
            get
            {
                return m_oListAppObjects.Count;
            }
        }

        // NameExists:
        // ==========
        internal bool NameExists(string strUserName)
        {
            foreach (AppObject oAppObject in m_oListAppObjects)
            {
                // Both names are upper-cased before comparing, so Pump and PUMP count as the same
                // name.
                if (oAppObject.UserName.ToUpper() == strUserName.ToUpper())
                    return true;
            }

            return false;
        }

        // ToString:
        // ========
        public override string ToString()
        {
            return m_oListAppObjects.Count.ToString();
        }

        #region IEnumerable<AppObject> Members

        // GetEnumerator:
        // =============
        public IEnumerator<AppObject> GetEnumerator()
        {
            return m_oListAppObjects.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        // GetEnumerator:
        // =============
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_oListAppObjects.GetEnumerator();
        }

        #endregion
    }
}
