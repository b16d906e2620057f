using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using System.Xml;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 071 NetworkViewerInterop: Init with FX Builder's root, RefreshGrid with the application's network (its
        /// controller and the IOMs the application holds), Show in FX Builder's window (none here), then waits until
        /// the viewer is closed. Every event the viewer raises is written to the output file, one line each.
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
            viewer.RefreshGrid(NetworkDocument(args[0]).OuterXml);
            viewer.ExpandAllNodes(1);
            viewer.Show(IntPtr.Zero, 100, 100, 320, 240);
            while (Application.OpenForms.Count > 0)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
            log.Close();
            return 0;
        }

        /// <summary>
        /// The network FX Builder shows for an application: Network/NetItem of the controller, with a NetItem for each
        /// IOM of the application (IomDevices/IomDev).
        /// </summary>
        public static XmlDocument NetworkDocument(string apdFile)
        {
            XmlDocument app = new XmlDocument();
            app.XmlResolver = null;
            app.Load(apdFile);
            XmlElement root = app.DocumentElement;

            XmlDocument doc = new XmlDocument();
            XmlElement device = (XmlElement)doc.AppendChild(doc.CreateElement("Network")).AppendChild(doc.CreateElement("NetItem"));
            device.SetAttribute("Type", "FXDEVICE");
            device.SetAttribute("SubType", root.SelectSingleNode("Device").InnerText);
            device.SetAttribute("Key", "D1");
            device.SetAttribute("Name", root.SelectSingleNode("Name").InnerText);
            device.SetAttribute("N2Address", "1");
            device.SetAttribute("IsGatewaySupported", "True");
            device.SetAttribute("IsIomSupported", "True");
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
