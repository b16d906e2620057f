/*
 * Keeps an FX profile's custom points in a dictionary keyed by each point's network item key, so
 * adding, removing and looking up all go through that key, and enumeration yields the stored
 * points themselves.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Common.Network.N2;

namespace JALBERIO.FX.Profiles.N2
{
    [Serializable]
    internal class N2CustomPoints : IN2CustomPoints, IEnumerable<ICustomPoint>
    {
        #region member variables
        private Dictionary<string, ICustomPoint>
           m_oDictCustomPoints = new Dictionary<string, ICustomPoint>();
        #endregion

        #region IN2CustomPoints

        public void Add(ICustomPoint oCustomPoint)
        {
            // Dictionary.Add throws ArgumentException when a point with the same item key is
            // already stored, so duplicates are rejected rather than replaced.
            m_oDictCustomPoints.Add(oCustomPoint.Item.Key, oCustomPoint);
        }

        public int Count
        {
            get
            {
                return m_oDictCustomPoints.Count;
            }
        }

        public void Remove(ICustomPoint oCustomPoint)
        {
            m_oDictCustomPoints.Remove(oCustomPoint.Item.Key);
        }

        public ICustomPoint this[string strNetworkItemKey]
        {
            get
            {
                ICustomPoint oCustomPoint = null;
                // An unknown key leaves oCustomPoint null, so the indexer returns null instead of
                // throwing.
                m_oDictCustomPoints.TryGetValue(strNetworkItemKey, out oCustomPoint);
                return oCustomPoint;
            }
        }
        #endregion

        #region IEnumerable<ICustomPoint>
        public IEnumerator<ICustomPoint> GetEnumerator()
        {
            return m_oDictCustomPoints.Values.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_oDictCustomPoints.Values.GetEnumerator();
        }
        #endregion
    }
}
