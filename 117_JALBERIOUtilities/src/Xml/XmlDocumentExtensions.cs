/*
 * Forwards each call to XmlUtility with the receiving document first, so nodes and attributes are
 * made and appended as calls on the document.
 */
using System.Xml;

namespace JALBERIO.Utilities.Xml
{
    /// <summary>
    /// XmlUtility called on the document.
    /// </summary>
    public static class XmlDocumentExtensions
    {
        public static XmlElement AddNode(this XmlDocument doc, XmlNode parent, string name)
        {
            return XmlUtility.AddNode(doc, parent, name);
        }

        /// <summary>
        /// Null values become empty text, and an attribute of the same name is replaced.
        /// </summary>
        public static XmlAttribute AddAttribute(this XmlDocument doc, XmlNode node, string name, object value)
        {
            return XmlUtility.AddAttribute(doc, node, name, value);
        }

        /// <summary>
        /// A null node appends nothing, and a node of another document is imported with its
        /// children before it is appended.
        /// </summary>
        public static void AppendNode(this XmlDocument doc, XmlNode parent, XmlNode node)
        {
            XmlUtility.AppendNode(doc, parent, node);
        }
    }
}
