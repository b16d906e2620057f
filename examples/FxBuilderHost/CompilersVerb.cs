using System.IO;
using System.Xml;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 014 CompilersInterop: SetDBPath with FX Builder's database, then CompileExtendedArea with the application
        /// and its point references (no N2 table). Writes the extended application XML. Then CompileN2Object for each
        /// gateway object of the application and CompileIomObject for each object of its I/O modules, as FX Builder
        /// hands them over (ObjectXml); writes what comes back beside the extended area (.objects.xml).
        /// </summary>
        private static int Compilers(string[] args)
        {
            if (args.Length < 2)
                return Usage();
            XmlDocument app = InteropApplication(args[0]);
            app.DocumentElement.AppendChild(app.ImportNode(ApplicationPoints(app), true));
            app.DocumentElement.AppendChild(app.CreateElement("DevicePoints"));

            JALBERIO.FX.Interop.Compilers.CompilersInterop compilers = new JALBERIO.FX.Interop.Compilers.CompilersInterop();
            compilers.SetDBPath(DatabasePath());
            File.WriteAllText(args[1], compilers.CompileExtendedArea(app.OuterXml, ""));

            XmlDocument result = new XmlDocument();
            XmlElement compiled = (XmlElement)result.AppendChild(result.CreateElement("Objects"));
            XmlElement root = app.DocumentElement;
            JALBERIO.FX.Interop.Gateway.GatewayInterop gateway = new JALBERIO.FX.Interop.Gateway.GatewayInterop();
            gateway.Init(DatabasePath(), root.SelectSingleNode("UnitSystem") == null ? "SI" : root.SelectSingleNode("UnitSystem").InnerText,
                root.SelectSingleNode("Device").InnerText, root.SelectSingleNode("FWVersion").InnerText);
            foreach (XmlElement placed in root.SelectNodes("AppObjects//O_gateway_id"))
            {
                // The object as FX Builder holds it: its device's gateway objects as 068 hands them over.
                XmlElement device = (XmlElement)root.SelectSingleNode("GatewayDevices/GwDev[@Key='" + placed.SelectSingleNode("DevKey").InnerText + "']");
                XmlDocument fx = new XmlDocument();
                fx.LoadXml(gateway.LoadGatewayXml(device.OuterXml));
                XmlNode obj = fx.SelectSingleNode("//GatewayObjects/Gateway[GwObjID='" + placed.SelectSingleNode("GwObjID").InnerText + "']");
                string stream = ObjectXml("O_GATEWAY_ID", obj, "ProtocolReference= Protocol=0 Mode=0 IsConnected=0 LinkReference=0000", "",
                    "DevType=" + obj.SelectSingleNode("DevType").InnerText, "DevSubType=" + obj.SelectSingleNode("DevSubType").InnerText,
                    "DevAddr=" + device.GetAttribute("Address"), "DevKey=" + device.GetAttribute("Key"));
                compilers.CompileN2Object(ref stream);
                XmlElement n2 = (XmlElement)compiled.AppendChild(result.CreateElement("N2Object"));
                n2.SetAttribute("Name", placed.SelectSingleNode("UserName").InnerText);
                n2.InnerText = stream;
            }

            // An I/O module's objects as FX Builder's database keeps them (IomObjects.xml, as IOMetaAppFilesMaker
            // writes them), at the module's address.
            XmlDocument iomObjects = new XmlDocument();
            iomObjects.Load(Path.Combine(DatabasePath(), "Configurations", "LocalBusDevices", "IOMs", "IomObjects.xml"));
            foreach (XmlElement module in root.SelectNodes("IomDevices/IomDev"))
            {
                XmlNodeList objects = module.SelectNodes("IomObjects/IomObj");
                for (int i = 0; i < objects.Count; i++)
                {
                    string id = ((XmlElement)objects[i]).GetAttribute("IomObjID");
                    string stream = ObjectXml("Iom", iomObjects.SelectSingleNode("IomObjects/Iom[IomObjID='" + id + "']"), "IsConnected=0 LinkReference=0000", "isMapAsOO=0",
                        "DevAddr=" + module.GetAttribute("N2Address"), "AppID=" + module.GetAttribute("ApplicationID"), "DevKey=" + module.GetAttribute("Key"),
                        "IomObjectID=" + id, "IsLastOnDev=" + (i == objects.Count - 1 ? "1" : "0"));
                    string cdb = "", ddb = "";
                    compilers.CompileIomObject(ref stream, ref cdb, ref ddb);
                    XmlElement iom = (XmlElement)compiled.AppendChild(result.CreateElement("IomObject"));
                    iom.SetAttribute("Name", module.GetAttribute("UserName"));
                    iom.SetAttribute("CDB", cdb);
                    iom.SetAttribute("DDB", ddb);
                    iom.InnerText = stream;
                }
            }
            result.Save(Path.ChangeExtension(args[1], ".objects.xml"));
            return 0;
        }

        /// <summary>
        /// An object as FX Builder hands it to the compilers: the root with the given attributes (name=value), its
        /// InReferences, OutReferences and Attributes as Inputs, Outputs and Attributes, each item's values as
        /// attributes; an input or output lacking one of its defaults (an input not linked, ...) takes it.
        /// </summary>
        private static string ObjectXml(string name, XmlNode obj, string inputs, string outputs, params string[] attributes)
        {
            XmlDocument doc = new XmlDocument();
            XmlElement root = (XmlElement)doc.AppendChild(doc.CreateElement(name));
            foreach (string attribute in attributes)
                root.SetAttribute(attribute.Substring(0, attribute.IndexOf('=')), attribute.Substring(attribute.IndexOf('=') + 1));
            string[] sections = { "InReferences", "Inputs", "OutReferences", "Outputs", "Attributes", "Attributes" };
            for (int s = 0; s < sections.Length; s += 2)
            {
                XmlElement section = (XmlElement)root.AppendChild(doc.CreateElement(sections[s + 1]));
                foreach (XmlElement item in obj.SelectNodes(sections[s] + "/*"))
                {
                    XmlElement element = (XmlElement)section.AppendChild(doc.CreateElement(item.Name));
                    foreach (string value in (s == 0 ? inputs : s == 2 ? outputs : "").Split(new[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries))
                            element.SetAttribute(value.Substring(0, value.IndexOf('=')), value.Substring(value.IndexOf('=') + 1));
                    foreach (XmlElement value in item.SelectNodes("*"))
                        element.SetAttribute(value.Name, value.InnerText);
                }
            }
            return doc.OuterXml;
        }
    }
}
