namespace JALBERIO.Common.Utilities
{
    /// <summary>
    /// The XML helpers under the name the FX code calls them by.
    /// </summary>
    public class XMLUtility : JALBERIO.Utilities.Xml.XmlUtility
    {
    }
}
