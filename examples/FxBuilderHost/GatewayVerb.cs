using System.IO;
using System.Xml;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 068 GatewayInterop: Init with FX Builder's database, the unit system and the application's master device,
        /// converts an application with old gateway objects (ConvertAPD), then hands each gateway device of the
        /// application to LoadGatewayXml (the FX Builder XML of the device and its objects), opens the gateway window
        /// (088 frmGatewayPlugin) on that XML, takes its IFormGateway.Gateway on OK, and hands the XML back to
        /// SaveGatewayXml with the device's address (the device as the .apd keeps it). Writes the converted
        /// application and, per device, both XML.
        /// </summary>
        private static int Gateway(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            XmlDocument apd = new XmlDocument();
            apd.Load(args[0]);
            XmlElement root = apd.DocumentElement;
            XmlNode units = root.SelectSingleNode("UnitSystem");

            JALBERIO.FX.Interop.Gateway.GatewayInterop gateway = new JALBERIO.FX.Interop.Gateway.GatewayInterop();
            gateway.Init(DatabasePath(), units != null ? units.InnerText : "SI",
                root.SelectSingleNode("Device").InnerText, root.SelectSingleNode("FWVersion").InnerText);
            if (gateway.IsOldGatewayFormat(args[0]))
            {
                if (!gateway.ConvertAPD(args[0], args[1]))
                    return 1;
            }
            else
                File.Copy(args[0], args[1], true);

            apd.Load(args[1]);
            XmlDocument result = new XmlDocument();
            XmlElement gateways = result.CreateElement("Gateways");
            result.AppendChild(gateways);
            foreach (XmlElement device in apd.SelectNodes("Configuration/GatewayDevices/GwDev"))
            {
                string fxBuilderXml = gateway.LoadGatewayXml(device.OuterXml);
                using (JALBERIO.FX.UI.Gateway.frmGatewayPlugin form = new JALBERIO.FX.UI.Gateway.frmGatewayPlugin(fxBuilderXml, device.GetAttribute("Protocol"),
                    device.GetAttribute("Type"), device.GetAttribute("Key"), DatabasePath(), units != null ? units.InnerText : "SI",
                    root.SelectSingleNode("Device").InnerText, root.SelectSingleNode("FWVersion").InnerText))
                    if (form.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                        fxBuilderXml = ((JALBERIO.Common.Devices.Gateway.IFormGateway)form).Gateway;
                XmlDocumentFragment fragment = result.CreateDocumentFragment();
                fragment.InnerXml = fxBuilderXml + gateway.SaveGatewayXml(fxBuilderXml, int.Parse(device.GetAttribute("Address")));
                gateways.AppendChild(fragment);
            }
            result.Save(args[2]);
            return 0;
        }
    }
}
