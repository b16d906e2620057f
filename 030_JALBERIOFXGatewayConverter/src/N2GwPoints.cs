/*
 * Builds and holds the points of one gateway device, keyed by each point's Key, from the device's
 * object nodes in the XML. Each point gets its attributes from the node's N2Points element. The
 * set can be looked up, compared one way against another set, merged with it, or searched for an
 * attribute key across all points.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Xml;
using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.GatewayConverter
{
    internal class N2GwPoints : IGwPoints
    {
        GwDevice m_oGwDevice = null;
        Dictionary<string, IGwPoint> m_oDictGwPoints = new Dictionary<string,IGwPoint>();

        internal N2GwPoints(GwDevice oGwDevice)
        {
            m_oGwDevice = oGwDevice;
        }

        public override string ToString()
        {
            return m_oDictGwPoints.Count.ToString();
        }

        #region IGwPoints Member

        public bool Build(XmlNode oXmlNodeN2Objects)
        {
            // Only the first Item under each node supplies the name, type and number, because
            // SelectSingleNode returns the first match.
            foreach (XmlNode oNode in oXmlNodeN2Objects.ChildNodes)
            {
                XmlNode oUserNameNode = oNode.SelectSingleNode("N2Points/Item/UserName");
                XmlNode oItemTypeNode = oNode.SelectSingleNode("N2Points/Item/ItemType");
                XmlNode oItemNumberNode = oNode.SelectSingleNode("N2Points/Item/ItemNumber");

                if (null == oItemTypeNode)
                {
                    // Gateway Device Imports can be build from a Trend Study export
                    // For a Trend point, there is no protocol info furnished
                    continue;
                }

                string strShortName = Utility.GetObjectItemPart(m_oGwDevice, oUserNameNode.InnerText);
                Debug.Assert(null != strShortName, "N2GwPoints.Build() - Can't retrieve ObjectItem part from \"" + oUserNameNode.InnerText + "\"");

                // The short name loses everything from its last underscore, e.g. "Supply_Fan_Cmd"
                // becomes "Supply_Fan".
                int indexOf = strShortName.LastIndexOf('_');
                Debug.Assert(-1 != indexOf, "N2GwPoints.Build() - Gateway Point \"" + strShortName + "\" doesn't contain the expected underscore");
                strShortName = strShortName.Substring(0, indexOf);

                string strItemType = oItemTypeNode.InnerText;
                string strItemNumber = oItemNumberNode.InnerText;

                IGwPoint oGwPoint = new N2GwPoint(m_oGwDevice, strShortName, strItemType, strItemNumber);
                // Attributes are built from every child of N2Points, not just the first Item.
                oGwPoint.Attributes.Build(oNode.SelectSingleNode("N2Points"));

                // Dictionary.Add throws ArgumentException when two nodes yield the same Key, which
                // ends the build.
                m_oDictGwPoints.Add(oGwPoint.Key, oGwPoint);
            }
            // Returns true whenever it finishes; skipped nodes without an ItemType do not change
            // that.
            return true;
        }

        public IGwPoint GetItem(string strKey)
        {
            IGwPoint oGwPoint = null;
            m_oDictGwPoints.TryGetValue(strKey, out oGwPoint);
            return oGwPoint;
        }

        /// <summary>
        /// Checks only one way: every point here must exist in the other set with equal attributes,
        /// so extra points in the other set still give true.
        /// </summary>
        public bool Equals(IGwPoints oGwPoints)
        {
            foreach (IGwPoint oNewGwPoint in m_oDictGwPoints.Values)
            {
                IGwPoint oOrigGwPoint = oGwPoints.GetItem(oNewGwPoint.Key);
                if (null == oOrigGwPoint)
                    return false;

                if (false == oNewGwPoint.Attributes.Equals(oOrigGwPoint.Attributes))
                    return false;
            }

            return true;
        }

        /// <summary>
        /// A point missing here is added as the same instance, so both sets then share it; a point
        /// present in both merges its attributes instead.
        /// </summary>
        public void Merge(IGwPoints oGwPoints)
        {
            foreach (IGwPoint oCurGwPoint in oGwPoints)
            {
                IGwPoint oGwPoint = GetItem(oCurGwPoint.Key);
                if (null == oGwPoint)
                {
                    m_oDictGwPoints.Add(oCurGwPoint.Key, oCurGwPoint);
                }
                else
                {
                    oGwPoint.Attributes.Merge(oCurGwPoint.Attributes);
                }
            }
        }

        public int Count
        {
            get { return m_oDictGwPoints.Count; }
        }

        /// <summary>
        /// Returns the first attribute with that key, in enumeration order across all points, or
        /// null when no point has it.
        /// </summary>
        public IGwAttribute FindFirstMatchingAttribute(string strKey)
        {
            foreach (IGwPoint oGwPoint in this)
            {
                foreach (IGwAttribute oGwAttribute in oGwPoint.Attributes)
                {
                    if (oGwAttribute.Key == strKey)
                    {
                        return oGwAttribute;
                    }
                }
            }
            return null;
        }

        #endregion

        #region IEnumerable<IGwPoint> Members

        public IEnumerator<IGwPoint> GetEnumerator()
        {
            return m_oDictGwPoints.Values.GetEnumerator() as IEnumerator<IGwPoint>;
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_oDictGwPoints.Values.GetEnumerator();
        }

        #endregion
    }
}
