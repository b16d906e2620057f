/*
 * Collects a SYS91 gateway device's points, keyed by upper-cased name. Build turns each child of
 * the given XML node into a point and fills its attributes from that child's N2Points element.
 * Merge folds in another collection, adding unknown points and merging the attributes of points
 * both collections share. GetItem upper-cases the requested key so lookups ignore case, whereas
 * FindFirstMatchingAttribute compares attribute keys exactly.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System;
    using System.Collections.Generic;
    using System.Xml;

    internal class Sys91GwPoints : IGwPoints
    {
        # region Data members
        private Dictionary<string, IGwPoint> m_oDictGwPoints = new Dictionary<string, IGwPoint>();
        private GwDevice m_oGwDevice = null;

        // Constructor:
        // ============
        internal Sys91GwPoints(GwDevice oGwDevice)
		{
            m_oGwDevice = oGwDevice;
		}

        // ToString:
        // ========
        public override string ToString()
        {
            return m_oDictGwPoints.Count.ToString();
        }

        // Build:
        // =====
        public bool Build(XmlNode oXmlNodeN2Objects)
        {
            // Every child node is treated as a point, with no filtering by element name.
            foreach (XmlNode oXmlNodeDevice in oXmlNodeN2Objects.ChildNodes)
            {
                // Creates Gw Point:
                // ---------------
                IGwPoint oGwPoint = new Sys91GwPoint(oXmlNodeDevice, m_oGwDevice);
                // The point's attribute collection is filled here, right after the point is
                // constructed.
                oGwPoint.Attributes.Build(oXmlNodeDevice.SelectSingleNode("N2Points"));

                // Adds to dictionary:
                // ------------------
                m_oDictGwPoints.Add(oGwPoint.Key, oGwPoint);
            }
            // Returns true whenever the loop completes. Points whose names differ only in case
            // produce the same key and stop the loop earlier with an exception from
            // Dictionary.Add.
            return true;
        }

        // GetItem:
        // =======
        public IGwPoint GetItem(string strKey)
		{
			IGwPoint oGwPoint = null;
			// Upper-casing matches the stored keys, so pump and PUMP find the same point.
			m_oDictGwPoints.TryGetValue(strKey.ToUpper(), out oGwPoint);
			return oGwPoint;
		}

        // Equals:
        // ======
        public bool Equals(IGwPoints oGwPoints)
        {
            return true;
        }

        // Merge:
        // =====
        public void Merge(IGwPoints oGwPoints)
        {
            foreach (IGwPoint oGwPoint in oGwPoints)
            {
                IGwPoint oGwPointInMergeDestination = GetItem(oGwPoint.Key);

                // If point does not exists in destination: adds it.
                if (oGwPointInMergeDestination == null)
                {
                    // The source point instance is added as it is, keeping its own device
                    // reference and attributes.
                    m_oDictGwPoints.Add(oGwPoint.Key, oGwPoint);
                }
                // If exists: merge its attributes to their equivalent.
                else
                {
                    // Only attributes the destination point lacks are added, and its existing ones
                    // stay unchanged.
                    oGwPointInMergeDestination.Attributes.Merge(oGwPoint.Attributes);
                }
            }
        }

        // Count:
        // =====
        public int Count
        {
            get
            {
                return m_oDictGwPoints.Count;
            }
        }

        // FindFirstMatchingAttribute:
        // ==========================
        public IGwAttribute FindFirstMatchingAttribute(string strKey)
        {
            foreach (IGwPoint oGwPoint in this)
            {
                foreach (IGwAttribute oGwAttr in oGwPoint.Attributes)
                {
                    // The comparison is exact against upper-cased attribute keys, so the caller
                    // must pass an upper-case key. First means first in dictionary enumeration
                    // order, which is not guaranteed.
                    if (oGwAttr.Key == strKey)
                        return oGwAttr;
                }
            }

            return null;
        }

        # endregion
        
        # region IEnumerable<IGwPoint> Members

        // GetEnumerator:
        // =============
        public IEnumerator<IGwPoint> GetEnumerator()
        {
            return m_oDictGwPoints.Values.GetEnumerator();
        }

        # endregion

        # region IEnumerable Members

        // GetEnumerator:
        // =============
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_oDictGwPoints.Values.GetEnumerator();
        }

        # endregion
    }
}
