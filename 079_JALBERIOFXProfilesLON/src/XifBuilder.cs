#region Using Directives

using System;
using System.Xml;

using JALBERIO.Utilities;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common;
using DataItem = JALBERIO.Common.Network.LON.ILONNetworkNV;

#endregion Using Directives

namespace JALBERIO.FX.Profiles.LON
{
    internal class XifBuilder : JALBERIO.Common.Network.LON.IXifBuilder
    {
        #region Member Variables

        /// <summary>
        /// The XIF NV list is padded up to this count with placeholder outputs.
        /// </summary>
        private const int MAX_UNUSED_NVOS = 62;

        JALBERIO.Common.DBConnections m_oDBConns;
        string m_strDeviceName;
        string m_strXifTemplateFile = String.Empty;

        /// <param name="oDBConns"></param>
        /// <param name="strXifTemplateFile"></param>
        /// <param name="strDeviceName"></param>
        public XifBuilder(JALBERIO.Common.DBConnections oDBConns, string strXifTemplateFile, string strDeviceName)
        {
            m_oDBConns = oDBConns;
            m_strXifTemplateFile = strXifTemplateFile;
            m_strDeviceName = strDeviceName;
        }

        #endregion Member Variables

        /// <returns></returns>
        private XmlNode pAddUnunsedNVOs(XmlNode oXmlNode, int nMaxNVCount)
        {
            XmlDocument xmlDoc = oXmlNode.OwnerDocument;
            XmlNode n2 = oXmlNode.SelectSingleNode("NVs");
            int iNVOsToAdd = n2.ChildNodes.Count;
            // Each placeholder is a 1-byte Output NV of type 0. Nothing is added when the list
            // already holds nMaxNVCount or more entries. A missing "NVs" child throws
            // NullReferenceException.
            for (int i = iNVOsToAdd; i < nMaxNVCount; i++)
            {
                XmlNode n3 = XmlUtility.AddNode(xmlDoc, n2, "unused");
                XmlNode n4 = XmlUtility.AddNode(xmlDoc, n3, "Direction"); n4.InnerText = "Output";
                n4 = XmlUtility.AddNode(xmlDoc, n3, "SNVTType"); n4.InnerText = "0";
                n4 = XmlUtility.AddNode(xmlDoc, n3, "Length"); n4.InnerText = "1";
            }

            return oXmlNode;
        }

    }
}
