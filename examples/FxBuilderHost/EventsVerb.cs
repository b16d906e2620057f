using System;
using System.Configuration;
using System.IO;
using System.Xml;
using JALBERIO.Common.Network;
using JALBERIO.Common.Types;
using JALBERIO.FX;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 020 EventsInterop: Initialize with FX Builder's database and the application, LaunchPlugIn (the events
        /// window) gives the edited events, Compile turns them into the events area with the application's point
        /// references. Writes the events XML and the hex.
        /// </summary>
        private static int Events(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            XmlDocument app = InteropApplication(args[0]);
            string device = app.DocumentElement.SelectSingleNode("Device").InnerText;
            string fw = app.DocumentElement.SelectSingleNode("FWVersion").InnerText;

            JALBERIO.FX.Interop.Events.EventsInterop events = new JALBERIO.FX.Interop.Events.EventsInterop();
            events.Initialize(DatabasePath(), app.OuterXml);
            string eventsXml = events.LaunchPlugIn();
            File.WriteAllText(args[1], eventsXml);

            // Compile reads the events of the application it is given, where FX Builder keeps the edited ones.
            File.WriteAllText(args[2], events.Compile("<Configuration>" + eventsXml + "</Configuration>", ApplicationPoints(app).OuterXml, "<DevicePoints />", device, fw));
            return 0;
        }

        /// <summary>
        /// FX Builder's database: FXFrameworkDB of the configuration, beside the program.
        /// </summary>
        public static string DatabasePath()
        {
            return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings["FXFrameworkDB"] ?? "Data");
        }

        /// <summary>
        /// The application as FX Builder hands it to its plug-ins: the .apd with the key of the main device
        /// application (D1), the item key of each application point beside its point key, and its services area
        /// with the address book (an empty one when the application has none).
        /// </summary>
        public static XmlDocument InteropApplication(string apdFile)
        {
            XmlDocument app = new XmlDocument();
            app.XmlResolver = null;
            app.Load(apdFile);
            app.DocumentElement.AppendChild(app.CreateElement("Key")).InnerText = "D1";
            if (app.SelectSingleNode("/*/Services_Area") == null)
                app.DocumentElement.AppendChild(app.CreateElement("Services_Area")).AppendChild(app.CreateElement("AddressBook"));
            foreach (XmlElement point in app.SelectNodes("/*/ApplicationProfile/ApPoint"))
                point.SetAttribute("ItemKey", point.GetAttribute("Key"));
            return app;
        }

        /// <summary>
        /// The application points with the references FX Builder gives them in the controller's database
        /// (050 ExportManager.BuildNetworkitemReference of each point of the loaded application) and their type.
        /// </summary>
        public static XmlElement ApplicationPoints(XmlDocument app)
        {
            INetworkProfile profile = LoadApplication(app).NetworkProfile;
            XmlDocument doc = new XmlDocument();
            XmlElement points = doc.CreateElement("ApplicationPoints");
            doc.AppendChild(points);
            foreach (XmlElement apPoint in app.SelectNodes("/*/ApplicationProfile/ApPoint"))
            {
                XmlElement point = doc.CreateElement("Point");
                point.SetAttribute("Key", apPoint.GetAttribute("Key"));
                point.SetAttribute("Reference", ExportManager.ByteToHex(ExportManager.BuildNetworkitemReference(
                    profile.RetrieveItem(apPoint.GetAttribute("Key")), eCDBApplicationFormat.Standalone)));
                point.SetAttribute("Type", apPoint.GetAttribute("Type"));
                points.AppendChild(point);
            }
            return points;
        }
    }
}
