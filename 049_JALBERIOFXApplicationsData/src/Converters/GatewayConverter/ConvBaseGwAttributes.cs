/*
 * Holds the attributes of one gateway point in a dictionary keyed by attribute key, and leaves
 * filling and combining to derived classes through Build and Merge. Lookups return null for
 * unknown keys instead of throwing. Equality here is one-directional: every attribute of the other
 * collection must exist here and match, but extra attributes held here do not make the result
 * false. Enumeration yields the dictionary's values.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal abstract class ConvBaseGwAttributes : IConvGwAttributes
    {
        protected IConvGwPoint m_oGwPoint;
        /// <summary>
        /// Keyed by IConvGwAttribute.Key, which is upper-cased, so callers should look items up
        /// with upper-case keys.
        /// </summary>
        protected Dictionary<String, IConvGwAttribute> m_oDictAttributes = new Dictionary<string, IConvGwAttribute>();

        internal ConvBaseGwAttributes(IConvGwPoint oGwPoint)
        {
            m_oGwPoint = oGwPoint;
        }

        public override string ToString()
        {
            return m_oDictAttributes.Count.ToString();
        }

        #region IConvGwAttributes Members

        public abstract void Build(XmlNode oXmlNode);
        public abstract void Merge(IConvGwAttributes oGwAttributes);

        public IConvGwAttribute GetItem(String strKey)
        {
            IConvGwAttribute oGwAttribute = null;
            // On a miss TryGetValue leaves the out value null, so the method returns null; a null
            // key throws instead.
            m_oDictAttributes.TryGetValue(strKey, out oGwAttribute);

            return oGwAttribute as IConvGwAttribute;
        }

        /// <summary>
        /// An empty argument returns true, and a null argument throws when the foreach starts. The
        /// first attribute whose key is missing here or whose values differ ends the check with
        /// false.
        /// </summary>
        public bool Equals(IConvGwAttributes oGwAttributes)
        {
            foreach(IConvGwAttribute oGwAttribute in oGwAttributes)
            {
                IConvGwAttribute oGwAttribLoaded = GetItem(oGwAttribute.Key);
                // GetItem may return null; the attribute's own Equals then returns false for that
                // case.
                if (!oGwAttribute.Equals(oGwAttribLoaded))
                    return false;
            }

            return true;
        }

        #region IEnumerable<IConvGwAttribute> Members

        public int Count
        {
            get { return m_oDictAttributes.Count; }
        }

        public IEnumerator<IConvGwAttribute> GetEnumerator()
        {
            return m_oDictAttributes.Values.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_oDictAttributes.Values.GetEnumerator();
        }

        #endregion
        #endregion
    }
}
