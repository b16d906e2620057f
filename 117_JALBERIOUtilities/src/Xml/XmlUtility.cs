using System;
using System.Xml;
using System.Xml.XPath;

namespace JALBERIO.Utilities.Xml
{
    /// <summary>
    /// Builds and reads XML documents. Attributes can be given as "Name=Value" strings, split at
    /// the first '='.
    /// </summary>
    public class XmlUtility
    {
        /// <summary>
        /// Creates the empty element name and appends it to parent.
        /// </summary>
        public static XmlElement AddNode(XmlDocument doc, XmlNode parent, string name)
        {
            return AddNode(doc, parent, name, null);
        }

        /// <summary>
        /// Creates the element name with the text value (none when value is null) and the
        /// "Name=Value" attributes, and appends it to parent.
        /// </summary>
        public static XmlElement AddNode(XmlDocument doc, XmlNode parent, string name, string value, params string[] attributes)
        {
            XmlElement element = CreateNode(doc, name, value, attributes);
            parent.AppendChild(element);
            return element;
        }

        /// <summary>
        /// Creates the element name, not attached to the document, with the text value (none when
        /// value is null) and the "Name=Value" attributes.
        /// </summary>
        public static XmlElement CreateNode(XmlDocument doc, string name, string value, params string[] attributes)
        {
            XmlElement element = doc.CreateElement(name);
            if (value != null)
            {
                element.InnerText = value;
            }
            if (attributes != null)
            {
                foreach (string attribute in attributes)
                {
                    int separator = attribute.IndexOf('=');
                    if (separator < 0)
                        throw new ArgumentException("Attribute \"" + attribute + "\" is not in the form Name=Value");
                    AddAttribute(doc, element, attribute.Substring(0, separator), attribute.Substring(separator + 1));
                }
            }
            return element;
        }

        /// <summary>
        /// Sets the attribute name of node to the value's text (empty for null).
        /// </summary>
        public static XmlAttribute AddAttribute(XmlDocument doc, XmlNode node, string name, object value)
        {
            XmlAttribute attribute = doc.CreateAttribute(name);
            attribute.Value = Convert.ToString(value);
            node.Attributes.SetNamedItem(attribute);
            return attribute;
        }

        /// <summary>
        /// Appends node to parent, first importing it when it belongs to another document; a null
        /// node (a section the file does not hold) appends nothing.
        /// </summary>
        public static void AppendNode(XmlDocument doc, XmlNode parent, XmlNode node)
        {
            if (node == null) return;
            if (node.OwnerDocument != doc)
            {
                node = doc.ImportNode(node, true);
            }
            parent.AppendChild(node);
        }

        /// <summary>
        /// Creates the document element name.
        /// </summary>
        public static XmlElement AddRoot(XmlDocument doc, string name)
        {
            XmlElement root = doc.CreateElement(name);
            doc.AppendChild(root);
            return root;
        }

        /// <summary>
        /// The value, or defaultValue when the value is null or empty.
        /// </summary>
        public static string GetDefaultValue(string value, string defaultValue)
        {
            return string.IsNullOrEmpty(value) ? defaultValue : value;
        }

        /// <summary>
        /// The text of the child element name of node, or defaultValue when there is no such
        /// child or its text is empty.
        /// </summary>
        public static string GetElementValue(XmlNode node, string name, string defaultValue)
        {
            XmlNode child = node.SelectSingleNode(name);
            return child == null ? defaultValue : GetDefaultValue(child.InnerText, defaultValue);
        }

        public static XPathDocument ConvertXmlNodeToXPathDocument(XmlNode node)
        {
            return new XPathDocument(new XmlNodeReader(node));
        }
    }
}
