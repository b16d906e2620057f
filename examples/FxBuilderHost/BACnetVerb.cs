using System;
using System.IO;
using System.Xml;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 063 BACnetInterop: Initialize with the application, its device, firmware, unit system and FX Builder's
        /// database, DeviceSupported, LaunchPlugIn (the BACnet window) with the application and its BACnet profile (none,
        /// or a profile file); then, on a new instance as FX Builder makes one per call after a launch, SynchronizeProfile,
        /// GenerateDocumentation and CompileProfile with the application's point references. Writes the profile, the
        /// documentation and the compiled BACnet area.
        /// </summary>
        private static int BACnet(string[] args)
        {
            if (args.Length < 5)
                return Usage();
            XmlDocument app = InteropApplication(args[0]);
            string appXml = app.OuterXml;
            string profile = args[1] == "-" ? "" : File.ReadAllText(args[1]);

            JALBERIO.FX.Interop.BACnet.BACnetInterop bacnet = BACnetInterop(app);
            if (string.IsNullOrEmpty(bacnet.DeviceSupported(app.DocumentElement.SelectSingleNode("Device").InnerText)))
            {
                Console.Error.WriteLine("The application's device has no BACnet support.");
                return 1;
            }
            bacnet.LaunchPlugIn(appXml, ref profile);

            bacnet = BACnetInterop(app);
            bacnet.SynchronizeProfile(appXml, ref profile);
            File.WriteAllText(args[2], profile);
            bacnet.GenerateDocumentation(appXml, profile, Path.GetFullPath(args[3]));

            string code = profile, log = "";
            bacnet.CompileProfile(ApplicationPoints(app).OuterXml, appXml, ref code, ref log);
            File.WriteAllText(args[4], code);
            Console.Error.Write(log);
            return 0;
        }

        private static JALBERIO.FX.Interop.BACnet.BACnetInterop BACnetInterop(XmlDocument app)
        {
            XmlElement root = app.DocumentElement;
            XmlNode units = root.SelectSingleNode("UnitSystem");
            JALBERIO.FX.Interop.BACnet.BACnetInterop bacnet = new JALBERIO.FX.Interop.BACnet.BACnetInterop();
            bacnet.Initialize(root.SelectSingleNode("Name").InnerText, root.SelectSingleNode("Device").InnerText,
                root.SelectSingleNode("FWVersion").InnerText, units != null ? units.InnerText : "SI", DatabasePath());
            return bacnet;
        }
    }
}
