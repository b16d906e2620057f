/*
 * Creates elements and attributes with no namespace in the given XmlDocument, attaches them to a
 * parent node, and returns the new node so callers can keep building below it. Every node is owned
 * by the document passed to the constructor, so parent nodes must come from that same document.
 */
using System;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
	internal class ConvXmlUtility
	{
		private XmlDocument m_oXmlDoc;

		internal ConvXmlUtility(XmlDocument oXmlDoc)
		{
			m_oXmlDoc = oXmlDoc;
		}

		/// <summary>
		/// Appending an attribute whose name already exists on the parent replaces the earlier one,
		/// as XmlAttributeCollection.Append does.
		/// </summary>
		internal XmlAttribute AppendAttribute(XmlNode oXmlNodeParent, string strAttribName, string strValue)
		{
			XmlAttribute oXmlAttribute = (XmlAttribute)m_oXmlDoc.CreateNode(XmlNodeType.Attribute, strAttribName, "");
			oXmlAttribute.Value = strValue;
			oXmlNodeParent.Attributes.Append(oXmlAttribute);
			return oXmlAttribute;
		}

		internal XmlNode AppendNode(XmlNode oXmlNodeParent, string strNodeName)
		{
			XmlNode oXmlNode = m_oXmlDoc.CreateNode(XmlNodeType.Element, strNodeName, "");
			oXmlNodeParent.AppendChild(oXmlNode);
			return oXmlNode;
		}

		/// <summary>
		/// With a null reference node, InsertAfter puts the new element first among the children.
		/// </summary>
		internal XmlNode InsertNodeAfter(XmlNode oXmlNodeParent, XmlNode oXmlNodeAfter, string strNodeName)
		{
			XmlNode oXmlNode = m_oXmlDoc.CreateNode(XmlNodeType.Element, strNodeName, "");
			oXmlNodeParent.InsertAfter(oXmlNode, oXmlNodeAfter);
			return oXmlNode;
		}

		/// <summary>
		/// With a null reference node, InsertBefore puts the new element last among the children.
		/// </summary>
		internal XmlNode InsertNodeBefore(XmlNode oXmlNodeParent, XmlNode oXmlNodeBefore, string strNodeName)
		{
			XmlNode oXmlNode = m_oXmlDoc.CreateNode(XmlNodeType.Element, strNodeName, "");
			oXmlNodeParent.InsertBefore(oXmlNode, oXmlNodeBefore);
			return oXmlNode;
		}

		internal XmlNode AppendValueNode(XmlNode oXmlNodeParent, string strNodeName, string strValue)
		{
			XmlNode oXmlNode = m_oXmlDoc.CreateNode(XmlNodeType.Element, strNodeName, "");
			oXmlNodeParent.AppendChild(oXmlNode);
			// InnerText escapes markup characters, so the value is stored as plain text.
			oXmlNode.InnerText = strValue;
			return oXmlNode;
		}
	}
}
