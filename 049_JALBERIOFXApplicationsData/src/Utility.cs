namespace JALBERIO.FX.Applications.Data
{
    using System.Xml;
    using System.Xml.XPath;
    /// <summary>
    /// The utility class.
    /// </summary>
    public static class Utility
    {
        /// <summary>
        /// Gets the inner XML of a child element.
        /// </summary>
        /// <param name="oParentNavigator">The parent navigator.</param>
        /// <param name="strNodeName">Name of the node.</param>
        /// <returns>The inner XML, or an empty string if the node is missing.</returns>
        public static string GetXmlElementValue(XPathNavigator oParentNavigator, string strNodeName)
        {
            // A missing node returns an empty string, so an absent element cannot be told apart
            // from an empty one.
            XPathNavigator pathNav = oParentNavigator.SelectSingleNode(strNodeName);
            if (pathNav != null)
                return pathNav.InnerXml;
            else
                return "";
        }
        
        /// <summary>
        /// Construct from string to XmlNode
        /// </summary>
        /// <param name="strXmlStream">The XML text.</param>
        /// <returns>The first child node of the parsed document.</returns>
        public static XmlNode BuildXmlNodeFromXmlStream(string strXmlStream)
        {
            XmlDocument doc = new XmlDocument();
            // Clearing the resolver stops external DTDs and entities from being fetched while
            // parsing.
            doc.XmlResolver = null;
            doc.LoadXml(strXmlStream);
            // FirstChild may be an XML declaration or comment instead of the root element when the
            // text begins with one.
            return doc.FirstChild;
        }


    }
}
