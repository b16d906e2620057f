/*
 * Wraps one XmlDocument, new or given, so that elements and attributes are created by that
 * document and appended to a parent node in one call. Document exposes the same instance for
 * reading or saving.
 */
using System.Xml;

namespace JALBERIO.CommPro.UI.Layout
{
    class XmlDocHelper
    {
        private XmlDocument m_oXmlDoc;

        internal XmlDocHelper(XmlDocument oXmlDoc)
        {
            m_oXmlDoc = oXmlDoc;
        }
        internal XmlDocHelper()
        {
            m_oXmlDoc = new XmlDocument();
        }

        internal XmlElement AddElement(XmlNode oParentNode, string strElementName)
        {
            // The parent must belong to the same document, or AppendChild throws.
            XmlElement oXmlElement = m_oXmlDoc.CreateElement(strElementName);
            oParentNode.AppendChild(oXmlElement);
            return oXmlElement;
        }

        internal XmlAttribute AddAttribute(XmlNode oParentNode, string strAttribName, string strAttribValue)
        {
            XmlAttribute oXmlAttribute = m_oXmlDoc.CreateAttribute(strAttribName);
            oXmlAttribute.Value = strAttribValue;
            // The parent must be an element, since Attributes is null for other nodes.
            oParentNode.Attributes.Append(oXmlAttribute);
            return oXmlAttribute;
        }

        /// <summary>
        /// Read-only property
        /// </summary>
        internal XmlDocument Document
        {
            get { return m_oXmlDoc; }
        }
    }
}
