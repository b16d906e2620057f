/*
 * Base for a gateway point's attribute collection, keyed by each attribute's upper-cased Key.
 * Subclasses decide how Build reads attributes from XML and how Merge folds in another collection.
 * This class provides lookup, counting, enumeration and comparison.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System;
    using System.Collections.Generic;
    using System.Xml;

    internal abstract class BaseGwAttributes : IGwAttributes
    {
        // Abstract methods:
        // ================
        public abstract void Build(XmlNode oXmlNode);
        public abstract void Merge(IGwAttributes oGwAttributes);

        // Properties:
        // ==========
        protected IGwPoint m_oGwPoint =  null;
        /// <summary>
        /// Lookups are case-sensitive, so callers of GetItem must pass the upper-cased key.
        /// </summary>
        protected Dictionary<string, IGwAttribute> m_oDictAttributes = new Dictionary<string, IGwAttribute>();

        // Constructor:
        // ===========
        internal BaseGwAttributes(IGwPoint oGwPoint)
        {
            m_oGwPoint = oGwPoint;
        }

        // ToString:
        // ========
        public override string ToString()
        {
            return m_oDictAttributes.Count.ToString();
        }

        // GetItem:
        // =======
        public IGwAttribute GetItem(string strKey)
        {
			IGwAttribute oGwAttribute = null;
			// A missing key leaves the out value null, so an absent attribute is reported as null
			// rather than by an exception.
			m_oDictAttributes.TryGetValue(strKey, out oGwAttribute);
			return oGwAttribute;
        }

        // Equals:
        // ======
        public bool Equals(IGwAttributes oGwAttributes)
        {
            // Compares by Key.
            foreach (IGwAttribute oGwAttr1 in this)
            {
                // Finds this IGwAttribute into other list
                IGwAttribute oGwAttr2 = oGwAttributes.GetItem(oGwAttr1.Key);
                // A key missing from the other collection gives null, which attribute Equals
                // treats as unequal. The check runs one way only: attributes present only in the
                // other collection are not examined, so an empty collection equals any other.
                if (!oGwAttr1.Equals(oGwAttr2))
                    return false;
            }
            return true;
        }

        // Count:
        // =====
        public int Count
        {
            get
            {
                return m_oDictAttributes.Count;
            }
        }

        # region IEnumerable<IGwAttribute> Members

        // GetEnumerator:
        // =============
        public IEnumerator<IGwAttribute> GetEnumerator()
        {
            // Enumeration order follows the dictionary and is not guaranteed to match the XML
            // order.
            return m_oDictAttributes.Values.GetEnumerator();
        }

        # endregion

        # region IEnumerable Members

        // GetEnumerator:
        // =============
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_oDictAttributes.Values.GetEnumerator();
        }

        # endregion
    }
}
