using System.IO;
using System.Xml;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 018 TrendsInterop: Initialize with FX Builder's database, the device and its firmware; LaunchPlugIn (the
        /// trends window) gives the edited trends area; Compile (a new instance, as FX Builder creates one per call)
        /// turns the application with that area and its point references into the trends tables. Writes the trends
        /// XML and the hex.
        /// </summary>
        private static int Trends(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            XmlDocument app = InteropApplication(args[0]);
            string device = app.DocumentElement.SelectSingleNode("Device").InnerText;
            string fw = app.DocumentElement.SelectSingleNode("FWVersion").InnerText;

            JALBERIO.FX.Interop.Trends.TrendsInterop trends = new JALBERIO.FX.Interop.Trends.TrendsInterop();
            trends.Initialize(DatabasePath(), device, fw);
            string trendsXml = "";
            trends.LaunchPlugIn(app.OuterXml, ref trendsXml);
            File.WriteAllText(args[1], trendsXml);

            // FX Builder keeps the edited area in the application and hands the points' references with it.
            if (trendsXml.Length > 0)
            {
                XmlDocumentFragment area = app.CreateDocumentFragment();
                area.InnerXml = trendsXml;
                XmlNode old = app.DocumentElement.SelectSingleNode("Trends_Area");
                if (old != null)
                    app.DocumentElement.RemoveChild(old);
                app.DocumentElement.AppendChild(area);
            }
            app.DocumentElement.AppendChild(app.ImportNode(ApplicationPoints(app), true));
            app.DocumentElement.AppendChild(app.CreateElement("DevicePoints"));

            string export = "";
            trends = new JALBERIO.FX.Interop.Trends.TrendsInterop();
            trends.Initialize(DatabasePath(), device, fw);
            trends.Compile(app.OuterXml, 0, ref export);
            File.WriteAllText(args[2], export);
            return 0;
        }
    }
}
