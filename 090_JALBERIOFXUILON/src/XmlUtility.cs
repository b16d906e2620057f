/*
 * Parses the embedded Config XML resource once per instance and returns its timing section. A
 * parse failure rethrows the XmlException from the constructor. GetTiming returns null when no
 * //Config/Timing node exists.
 */
using System.Xml;

namespace JALBERIO.FX.UI.LON
{
    public class XmlUtility
    {
        protected const string XML_CONFIGURATION_TIMING = "//Config/Timing";
        public const string XML_CONFIGURATION_STEP = "Step";

        private XmlDocument _document = null;

        public XmlUtility()
        {
            _document = new XmlDocument();

            try
            {
                _document.LoadXml(Resource.Config);
            }
            catch (XmlException e)
            {
                _document = null;
                throw e;
            }
        }

        public XmlNode GetTiming()
        {
            if (_document != null)
                return _document.SelectSingleNode(XML_CONFIGURATION_TIMING);
            else
                return null;
        }
    }
}
