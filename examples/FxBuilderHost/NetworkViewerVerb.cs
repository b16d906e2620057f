using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.Common.Application;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 071 NetworkViewerInterop: Init with FX Builder's root, RemoveAllRows (the viewer of the last application
        /// emptied), RefreshGrid with the application's network (its controller and the IOMs the application holds) or
        /// with a network file read by GetXmlFromFile, EnableDevice to disable the devices named, Show in FX Builder's
        /// window (none here) and SetBounds as FX Builder lays out its pane, then waits until the viewer is closed.
        /// The network handed over and every event the viewer raises are written to the output file, one line each.
        /// </summary>
        private static int NetworkViewer(string[] args)
        {
            if (args.Length < 2)
                return Usage();
            StreamWriter log = new StreamWriter(args[1]);
            JALBERIO.FX.Interop.NetworkViewer.NetworkViewerInterop viewer = new JALBERIO.FX.Interop.NetworkViewer.NetworkViewerInterop();
            viewer.DeviceAdded += delegate(string xml, ref bool cancel) { log.WriteLine("DeviceAdded " + xml); };
            viewer.DeviceChanged += delegate(string xml, ref bool cancel) { log.WriteLine("DeviceChanged " + xml); };
            viewer.DeviceAddressChanged += delegate(string xml, ref bool cancel) { log.WriteLine("DeviceAddressChanged " + xml); };
            viewer.DeviceRemoved += delegate(string key, ref bool cancel) { log.WriteLine("DeviceRemoved " + key); };

            viewer.Init(DatabasePath());
            viewer.SetMeasureSystem("SI");
            viewer.RemoveAllRows();
            string network = args[0].EndsWith(".xml", StringComparison.OrdinalIgnoreCase) ? viewer.GetXmlFromFile(args[0]) : NetworkDocument(args[0]).OuterXml;
            log.WriteLine("RefreshGrid " + network);
            viewer.RefreshGrid(network);
            for (int i = 2; i < args.Length; i++)
                viewer.EnableDevice(args[i], false);
            viewer.ExpandAllNodes(1);
            viewer.Show(IntPtr.Zero, 100, 100, 320, 240);
            viewer.SetBounds(100, 100, 480, 240);
            while (Application.OpenForms.Count > 0)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
            log.Close();
            return 0;
        }

        /// <summary>
        /// The network FX Builder shows for an application: Network/NetItem of the controller, with its N2 address
        /// and whether it takes gateways and IOMs as FX Builder's model of the application answers, and a NetItem for
        /// each IOM of the application (IomDevices/IomDev).
        /// </summary>
        public static XmlDocument NetworkDocument(string apdFile)
        {
            XmlDocument app = new XmlDocument();
            app.XmlResolver = null;
            app.Load(apdFile);
            XmlElement root = app.DocumentElement;
            IDeviceApplication controller = LoadApplication(app).DeviceApplications["D1"];

            XmlDocument doc = new XmlDocument();
            XmlElement device = (XmlElement)doc.AppendChild(doc.CreateElement("Network")).AppendChild(doc.CreateElement("NetItem"));
            device.SetAttribute("Type", "FXDEVICE");
            device.SetAttribute("SubType", root.SelectSingleNode("Device").InnerText);
            device.SetAttribute("Key", "D1");
            device.SetAttribute("Name", root.SelectSingleNode("Name").InnerText);
            device.SetAttribute("N2Address", controller.N2Address.ToString());
            device.SetAttribute("IsGatewaySupported", controller.Device.SupportsGateway.ToString());
            device.SetAttribute("IsIomSupported", (controller.Device.MaxNumberOfExternalIOChannels > 0).ToString());
            device.SetAttribute("FWVersion", root.SelectSingleNode("FWVersion").InnerText);
            foreach (XmlElement iomDev in root.SelectNodes("IomDevices/IomDev"))
            {
                XmlElement iom = (XmlElement)device.AppendChild(doc.CreateElement("NetItem"));
                iom.SetAttribute("Type", "IOM");
                iom.SetAttribute("SubType", iomDev.GetAttribute("SubType"));
                iom.SetAttribute("Key", iomDev.GetAttribute("Key"));
                iom.SetAttribute("Name", iomDev.GetAttribute("UserName"));
                iom.SetAttribute("N2Address", iomDev.GetAttribute("N2Address"));
                iom.SetAttribute("Device", iomDev.GetAttribute("SubType"));
                iom.SetAttribute("Enable", "true");
            }
            return doc;
        }
    }
}
