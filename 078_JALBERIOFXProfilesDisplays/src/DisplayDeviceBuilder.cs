using System.IO;
using System.Linq;
using System.Xml;
using JALBERIO.FX.Types;
using JALBERIO.FX.Devices;
using JALBERIO.FX.Objects;
using JALBERIO.FX.Applications;
using JALBERIO.FX.Trends;
using JALBERIO.FX.Events;
using JALBERIO.FX.AddressBooks;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Profiles.Displays
{
    /// <summary>
    /// Reads one device description from "&lt;path&gt;/&lt;devName&gt;/&lt;devName&gt;.xml", where
    /// each firmware version has its own node under FWVersion.
    /// </summary>
    public class DisplayDeviceBuilder : XmlDeviceBuilder
    {
        /// <summary>
        /// Kept here as well as in the base because Build combines it with the device name.
        /// </summary>
        private string _path;

        public DisplayDeviceBuilder(string path)
            : base(path)
        {
            _path = path;
        }

        /// <summary>
        /// The firmware version is used as an XPath element name, so it must be a valid XML name.
        /// If no matching node exists, root is null and the next lookup throws.
        /// </summary>
        public override Device Build(string devName, string fwVersion)
        {
            //get the device.
            Device device = new Device(devName, fwVersion);
            //get the device folder path
            string folder = Path.Combine(_path, devName);
            //get teh xml file path
            string xmlPath = Path.Combine(folder, devName + ".xml");
            //load xml document
            XmlDocument doc = new XmlDocument();
            doc.Load(xmlPath);

            //get root node
            XmlNode root = doc.DocumentElement.SelectSingleNode("FWVersion/" + fwVersion);
            //load trends configuration from xml
            XmlNode trendNode = root.SelectSingleNode("TrendsConfig");
            //set trend settings
            device.SetTrendSettings(trendNode as XmlElement);

            //load event configuration from xml
            XmlNode eventNode = root.SelectSingleNode("EventsConfig");
            //event/trigger settings
            device.SetEventSettings(eventNode as XmlElement);

            //load SNVTs
            XmlNode snvts = root.SelectSingleNode("SupportedSNVTs");
            // SupportedSNVTs must exist. Unlike the trend and event nodes, its absence throws here
            // instead of passing null on.
            device.SetSupportedSNVTs(snvts.InnerText);

            // Load display names into device
            base.AddDisplaysToDevice(root, device);

            //return device.
            return device;
        }

        /// <summary>
        /// The final true is passed straight to the base builder. Its meaning is decided there.
        /// </summary>
        public override Devices.Services.Services BuildServices(TypeBuilderEx typeBuilder, string deviceName, string fwVersion)
        {
            //call the base generate services description
            return base.pBuildServices(typeBuilder, deviceName, fwVersion, true);
        }
    }
}
