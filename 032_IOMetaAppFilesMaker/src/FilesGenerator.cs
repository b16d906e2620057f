/*
 * Reads two meta application documents, checks that each has a Configuration root, then writes one
 * interface file per module and one IomObjects.xml holding one Iom element per module. One output
 * counter is passed by reference through both _createIom calls, so absolute output indexes
 * continue from XM07 into XM14, while ObjOffset restarts at 0 for each module.
 */
using System.IO;
using System.Xml;

namespace IOMetaAppFilesMaker
{
    /// <summary>
    /// Makes the IOM files from the meta applications of the two I/O modules: for each module its
    /// network interface (XM07Interface.xml, XM14Interface.xml: XMInterface/ApplicationProfile/ApPoint)
    /// and, for both, the IOM objects file (IomObjects.xml) in the reduced form the IOM object
    /// manager reads back.
    /// </summary>
    public class FilesGenerator
    {
        private const string NODE_XML_CONFIGURATION = "Configuration";
        private const string NODE_XML_AP_POINT = "/Configuration/ApplicationProfile/ApPoint";
        private const string NODE_XML_INTERFACE = "XMInterface";
        private const string NODE_XML_APPLICATION_PROFILE = "ApplicationProfile";
        private const string NODE_XML_IOM_OBJECTS = "IomObjects";
        private const string NODE_XML_IOM = "Iom";

        private const string ATTRIBUTE_NAME = "Name";
        private const string ATTRIBUTE_DIRECTION = "Direction";
        private const string ATTRIBUTE_TYPE = "Type";
        private const string ATTRIBUTE_VALUE = "Value";
        private const string ATTRIBUTE_PERMANENT = "Permanent";
        private const string ATTRIBUTE_EXPORT_INDEX = "ExtendedInfo/@ExportIndex";
        private const string ATTRIBUTE_OBJECT_NUMBER = "ObjectNumber";

        private const string IOM_XM07 = "XM07";
        private const string IOM_XM14 = "XM14";
        private const string INTERFACE_FILE_SUFFIX = "Interface.xml";
        private const string IOM_OBJECTS_FILE = "IomObjects.xml";

        /// <summary>
        /// Both meta applications are read before anything is written, so a missing or wrong input
        /// leaves the folder untouched. Existing files of the same names are overwritten.
        /// </summary>
        public void GenerateFiles(string xm07Path, string xm14Path, string destinationFolder)
        {
            XmlDocument xm07 = _loadMetaApplication(xm07Path);
            XmlDocument xm14 = _loadMetaApplication(xm14Path);

            _writeInterface(IOM_XM07, xm07, destinationFolder);
            _writeInterface(IOM_XM14, xm14, destinationFolder);

            XmlDocument iomObjects = new XmlDocument();
            XmlElement root = iomObjects.CreateElement(NODE_XML_IOM_OBJECTS);
            // ObjectNumber is the fixed count 2, matching the two Iom elements appended below.
            root.SetAttribute(ATTRIBUTE_OBJECT_NUMBER, "2");
            // The XML declaration has to be the first node of the document, so it is appended
            // before the root element.
            iomObjects.AppendChild(iomObjects.CreateXmlDeclaration("1.0", "utf-8", null));
            iomObjects.AppendChild(root);

            // Output object indexes run on across both modules.
            int absoluteIndex = 0;
            // Example: if XM07 has three output points, they get AbsoluteObjectIndex 0, 1 and 2,
            // and the first output of XM14 gets 3.
            root.AppendChild(_createIom(iomObjects, IOM_XM07, 1, xm07, ref absoluteIndex));
            root.AppendChild(_createIom(iomObjects, IOM_XM14, 2, xm14, ref absoluteIndex));
            // The objects file is written last, after both interface files have been saved to the
            // same folder.
            iomObjects.Save(Path.Combine(destinationFolder, IOM_OBJECTS_FILE));
        }

        private XmlDocument _loadMetaApplication(string path)
        {
            XmlDocument doc = new XmlDocument();
            // With no resolver, external resources such as DTDs that the file refers to are not
            // fetched during loading.
            doc.XmlResolver = null;
            doc.Load(path);
            // Load throws when the file has no root element, so DocumentElement is set here; a
            // wrong root stops the run before any file is written.
            if (doc.DocumentElement.Name != NODE_XML_CONFIGURATION)
                throw new InvalidDataException(Path.GetFileName(path) + " is not a meta application");
            return doc;
        }

        /// <summary>
        /// The interface holds the meta application's points as they are.
        /// </summary>
        private void _writeInterface(string iomType, XmlDocument metaApp, string destinationFolder)
        {
            XmlDocument doc = new XmlDocument();
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", null));
            XmlElement root = doc.CreateElement(NODE_XML_INTERFACE);
            root.SetAttribute(ATTRIBUTE_NAME, iomType);
            doc.AppendChild(root);
            XmlNode profile = root.AppendChild(doc.CreateElement(NODE_XML_APPLICATION_PROFILE));

            // The path starts at the document root, so only ApPoint nodes directly under
            // Configuration/ApplicationProfile are copied; ImportNode makes a deep copy that
            // belongs to the new document, because nodes from another document cannot be appended
            // directly.
            foreach (XmlNode apPoint in metaApp.SelectNodes(NODE_XML_AP_POINT))
                profile.AppendChild(doc.ImportNode(apPoint, true));

            // For example, the XM07 module is written to XM07Interface.xml.
            doc.Save(Path.Combine(destinationFolder, iomType + INTERFACE_FILE_SUFFIX));
        }

        /// <summary>
        /// Permanent points become attributes with their value, the other input points inputs and
        /// the output points outputs; the logical address is the point's export index.
        /// </summary>
        private XmlNode _createIom(XmlDocument doc, string iomType, int iomObjId, XmlDocument metaApp, ref int absoluteIndex)
        {
            XmlNode iom = doc.CreateElement(NODE_XML_IOM);
            _addNode(doc, iom, "Name", iomType);
            _addNode(doc, iom, "IomObjID", iomObjId.ToString());
            // For example, the XM14 module with object ID 2 gets the device key XM14_2.
            _addNode(doc, iom, "DevKey", iomType + "_" + iomObjId);
            XmlNode inputs = doc.CreateElement("InReferences");
            XmlNode outputs = doc.CreateElement("OutReferences");
            XmlNode attributes = doc.CreateElement("Attributes");
            // This counts this module's outputs only, whereas absoluteIndex keeps counting across
            // both modules.
            int outputOffset = 0;

            foreach (XmlElement apPoint in metaApp.SelectNodes(NODE_XML_AP_POINT))
            {
                // ExportIndex is read from the point's ExtendedInfo child; when it is missing,
                // LogicalAddress is written as an empty element.
                XmlNode exportIndex = apPoint.SelectSingleNode(ATTRIBUTE_EXPORT_INDEX);
                string logicalAddress = (exportIndex != null) ? exportIndex.Value : string.Empty;
                // The point name becomes an element name, so after '&' is replaced it must still
                // be a valid XML name; for example, A&B becomes element A_B.
                string name = apPoint.GetAttribute(ATTRIBUTE_NAME).Replace("&", "_");

                // Permanent is tested first, so a permanent point with Direction Out becomes an
                // attribute and takes no output offset or absolute index.
                if (apPoint.GetAttribute(ATTRIBUTE_PERMANENT) == "1")
                {
                    XmlNode attr = attributes.AppendChild(doc.CreateElement(name));
                    _addNode(doc, attr, "LogicalAddress", logicalAddress);
                    _addNode(doc, attr, "SNVTType", apPoint.GetAttribute(ATTRIBUTE_TYPE));
                    _addNode(doc, attr, "Value", apPoint.GetAttribute(ATTRIBUTE_VALUE));
                    _addNode(doc, attr, "isPermanent", "1");
                }
                else if (apPoint.GetAttribute(ATTRIBUTE_DIRECTION) == "Out")
                {
                    XmlNode output = outputs.AppendChild(doc.CreateElement(name));
                    _addNode(doc, output, "LogicalAddress", logicalAddress);
                    _addNode(doc, output, "SNVTType", apPoint.GetAttribute(ATTRIBUTE_TYPE));
                    // Both counters use postfix increments, so a module's first output gets
                    // ObjOffset 0, and its absolute index is whatever value the earlier module
                    // left.
                    _addNode(doc, output, "ObjOffset", (outputOffset++).ToString());
                    _addNode(doc, output, "AbsoluteObjectIndex", (absoluteIndex++).ToString());
                }
                else
                {
                    XmlNode input = inputs.AppendChild(doc.CreateElement(name));
                    _addNode(doc, input, "LogicalAddress", logicalAddress);
                    _addNode(doc, input, "SNVTType", apPoint.GetAttribute(ATTRIBUTE_TYPE));
                    _addNode(doc, input, "isPermanent", "0");
                }
            }

            // As in the IOM object manager's reduced form, empty sections are left out.
            foreach (XmlNode section in new XmlNode[] { inputs, outputs, attributes })
            {
                // Sections that are kept still appear in the fixed order InReferences,
                // OutReferences, Attributes.
                if (section.HasChildNodes)
                    iom.AppendChild(section);
            }
            return iom;
        }

        private void _addNode(XmlDocument doc, XmlNode parent, string name, string text)
        {
            // AppendChild returns the new element, so the text is set on that element; an empty
            // text gives an empty element.
            parent.AppendChild(doc.CreateElement(name)).InnerText = text;
        }
    }
}
