/*
 * Wraps one XmlDocument to create elements and attributes with no namespace and attach them to
 * given parent nodes. Parents must belong to that same document, and each helper returns the new
 * node so callers can fill it further.
 */
using System;
using System.Xml;

namespace JALBERIO.FX.GatewayConverter
{
    class XmlUtility
    {
        private XmlDocument m_oXmlDoc = null;

        internal XmlUtility(XmlDocument oXmlDoc)
        {
            m_oXmlDoc = oXmlDoc;
        }

        internal XmlAttribute AppendAttribute(XmlNode oXmlNodeParent, string strAttribName, string strValue)
        {
            XmlAttribute oXmlAttribute = 
                (XmlAttribute)m_oXmlDoc.CreateNode(XmlNodeType.Attribute, strAttribName, "");
            oXmlAttribute.Value = strValue;
            // If the parent already has an attribute of this name, Append removes it and adds the
            // new one.
            oXmlNodeParent.Attributes.Append(oXmlAttribute);
            return oXmlAttribute;
        }

        internal XmlNode AppendNode(XmlNode oXmlNodeParent, string strNodeName)
        {
            XmlNode oXmlNode =
                m_oXmlDoc.CreateNode(XmlNodeType.Element, strNodeName, "");
            oXmlNodeParent.AppendChild(oXmlNode);
            return oXmlNode;
        }

        internal XmlNode InsertNodeAfter(XmlNode oXmlNodeParent, XmlNode oXmlNodeAfter, string strNodeName)
        {
            XmlNode oXmlNode =
                m_oXmlDoc.CreateNode(XmlNodeType.Element, strNodeName, "");
            // A null oXmlNodeAfter inserts the new node as the parent's first child.
            oXmlNodeParent.InsertAfter(oXmlNode, oXmlNodeAfter);
            return oXmlNode;
        }

        internal XmlNode InsertNodeBefore(XmlNode oXmlNodeParent, XmlNode oXmlNodeBefore, string strNodeName)
        {
            XmlNode oXmlNode =
                m_oXmlDoc.CreateNode(XmlNodeType.Element, strNodeName, "");
            // A null oXmlNodeBefore inserts the new node as the parent's last child.
            oXmlNodeParent.InsertBefore(oXmlNode, oXmlNodeBefore);
            return oXmlNode;
        }

        internal XmlNode AppendValueNode(XmlNode oXmlNodeParent, string strNodeName, string strValue)
        {
            XmlNode oXmlNode =
                m_oXmlDoc.CreateNode(XmlNodeType.Element, strNodeName, "");
            oXmlNodeParent.AppendChild(oXmlNode);
            // InnerText replaces any children with one text node and escapes markup characters in
            // strValue.
            oXmlNode.InnerText = strValue;
            return oXmlNode;
        }
    }
}
