/*
 * Reads a struct description from an XML node: whether the struct itself is on the network and
 * which of its Field children are, answering later lookups by field name.
 */
using System.Xml;
using System.Collections.Generic;

using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Network.N2;

namespace JALBERIO.FX.Profiles.N2
{
    internal class N2StructItemInfo : IN2StructItemInfo
    {
        private bool m_bIsOnTheNetwork;
        /// <summary>
        /// Stays null when no Field child is on the network; IsFieldOnTheNetwork treats that as no
        /// matches.
        /// </summary>
        private IList<string> m_oFieldNameList;
        
        internal N2StructItemInfo(XmlNode oXmlNode)
        {
            m_bIsOnTheNetwork = pIsOnTheNetwork(oXmlNode);
            foreach (XmlNode oXmlNodeField in oXmlNode.SelectNodes("Field"))
            {
                if (pIsOnTheNetwork(oXmlNodeField))
                {
                    if (m_oFieldNameList == null)
                        m_oFieldNameList = new List<string>();

                    m_oFieldNameList.Add(oXmlNodeField.Attributes["Name"].Value);
                }
            }
        }

        private bool pIsOnTheNetwork(XmlNode oXmlNode)
        {
            XmlAttribute oXmlAttribute = oXmlNode.Attributes["OnTheNetwork"];

            // A missing OnTheNetwork attribute means false; a present one is converted by
            // BaseConverter.NumericStringToBool.
            return oXmlAttribute != null
                ? BaseConverter.NumericStringToBool(oXmlAttribute.Value)
                : false;
        }

        public bool IsFieldOnTheNetwork(string strFieldName)
        {
            if (m_oFieldNameList != null)
            {
                foreach(string strTmpFieldName in m_oFieldNameList)
                {
                    // Comparison ignores case, so a stored "Temp" matches a query for "TEMP".
                    if (string.Compare(strFieldName, strTmpFieldName, true) == 0)
                        return true;
                }
            }

            return false;
        }

        public bool IsOnTheNetwork
        {
            get { return m_bIsOnTheNetwork; }
        }
    }
}
