/*
 * Writes an application's header as child elements of a new element named by m_sAppElementName.
 * Unlike the base header serializer, it writes no Key, UserName or SwId attributes. Instead it
 * casts the element to IApplication and copies header fields into child nodes, then adds a
 * Supervisor node holding SysLib. The Tool text is built from the header's ToolVersion.
 */
using System.Xml;

using JALBERIO.Utilities.Xml;

using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Application;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    public class ApdApplicationHeaderSerializer : ApdAppElementHeaderSerializer
    {        
        protected const string XML_ATTR_DEVICEAPPLICATION_N2ADDRESS = "N2Address";
        protected const string XML_ATTR_DEVICEAPPLICATION_IS_MASTER = "IsMaster";

        public ApdApplicationHeaderSerializer(string defaultName) : base(defaultName)
        {
        }

        public override XmlElement Serialize(XmlDocument doc, IApplicationElement oAppElement)
        {
            // The double cast through object compiles for any element. If the element is not an
            // IApplication, it throws InvalidCastException at run time.
            IApplicationHeader oOrigHeader = ((IApplication)(object)oAppElement).Header;

            // Build Node
            XmlElement nodeApplication = doc.CreateElement(m_sAppElementName);

            // Header Node
            // => Name & Category
            XmlUtility.AddNode(doc, nodeApplication, "Name",         oOrigHeader.Name);
            // The header's Category is written under the element name "Group".
            XmlUtility.AddNode(doc, nodeApplication, "Group",     oOrigHeader.Category);
            XmlUtility.AddNode(doc, nodeApplication, "Model",        oOrigHeader.Model);
            // The Description child reuses the base class's attribute-name constant as its element
            // name.
            XmlUtility.AddNode(doc, nodeApplication, XML_ATTR_APPELEMENT_DESCRIPTION,  oOrigHeader.Description);
            XmlUtility.AddNode(doc, nodeApplication, "User",         oOrigHeader.Author);
            XmlUtility.AddNode(doc, nodeApplication, "Code",         oOrigHeader.Code);
            XmlUtility.AddNode(doc, nodeApplication, "Tool",         pGetToolForApd(oOrigHeader.ToolVersion));
            XmlUtility.AddNode(doc, nodeApplication, "Device",       oOrigHeader.Device);
            XmlUtility.AddNode(doc, nodeApplication, "FWVersion",    oOrigHeader.FwVersion);
            XmlUtility.AddNode(doc, nodeApplication, "UnitSystem",   oOrigHeader.UnitSystem.ToString());

            XmlElement nodeMonitoring = XmlUtility.AddNode(doc, nodeApplication, "Supervisor");
            XmlUtility.AddNode(doc, nodeMonitoring, "SysLib", oOrigHeader.SysLib);

            return nodeApplication;
        }

        private string pGetToolForApd(System.Version oVersion)
        {
            return string.Format("FXBuilder {0}.{1}.{2}", oVersion.Major, oVersion.Minor, oVersion.Build);
        }
    }
}
