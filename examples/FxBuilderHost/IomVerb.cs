using System.IO;
using System.Xml;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 069 IomInterop: Init with FX Builder's database, the unit system and the controller, then for each I/O
        /// module of the application (IomDevices/IomDev) LoadIomXml (the module as FX Builder keeps it) and SaveIomXml
        /// at the module's address (the module as the application stores it). Writes both of each module.
        /// </summary>
        private static int Iom(string[] args)
        {
            if (args.Length < 2)
                return Usage();
            XmlDocument app = new XmlDocument();
            app.XmlResolver = null;
            app.Load(args[0]);

            JALBERIO.FX.Interop.Iom.IomInterop iom = new JALBERIO.FX.Interop.Iom.IomInterop();
            iom.Init(DatabasePath(), app.SelectSingleNode("/*/UnitSystem") == null ? "SI" : app.SelectSingleNode("/*/UnitSystem").InnerText,
                app.SelectSingleNode("/*/Device").InnerText, app.SelectSingleNode("/*/FWVersion").InnerText);

            XmlDocument result = new XmlDocument();
            XmlElement root = (XmlElement)result.AppendChild(result.CreateElement("IomDevices"));
            foreach (XmlElement iomDev in app.SelectNodes("/*/IomDevices/IomDev"))
            {
                string fxBuilderXml = iom.LoadIomXml(iomDev.OuterXml);
                string apdXml = iom.SaveIomXml(fxBuilderXml, int.Parse(iomDev.GetAttribute("N2Address")));
                XmlDocumentFragment fragment = result.CreateDocumentFragment();
                fragment.InnerXml = fxBuilderXml + apdXml;
                root.AppendChild(fragment);
            }
            result.Save(args[1]);
            return 0;
        }
    }
}
