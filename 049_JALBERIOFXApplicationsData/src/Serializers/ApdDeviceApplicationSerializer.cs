/*
 * Turns one device application into XML. The base container serializer writes the header and the
 * AppObjects children. Device, Trends, Events and Displays sections are then appended in that
 * order, each built by its own protected virtual method. Those methods return null when there is
 * nothing to write. Displays are serialized to strings by a factory-supplied serializer, parsed,
 * and their top nodes copied into the output.
 */
using System.Collections.Generic;
using JALBERIO.Common.Application;
using System.Xml;
using JALBERIO.Utilities.Xml;
using JALBERIO.FX.Common;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Macro;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    /// <summary>
    /// The header override swaps in a device-application header serializer; subclasses can override
    /// any section method.
    /// </summary>
    public class ApdDeviceApplicationSerializer : ApdContainerElementSerializer
    {
        protected const string XML_ELEM_DEVICEAPPLICATION_DEFAULT = "DeviceApplication";

        public ApdDeviceApplicationSerializer(string defaultName, string defaultElementsNames) : base(defaultName, defaultElementsNames)
        { }

        /// <summary>
        /// The root element is DeviceApplication and its contained objects are grouped under
        /// AppObjects.
        /// </summary>
        public ApdDeviceApplicationSerializer() : this(XML_ELEM_DEVICEAPPLICATION_DEFAULT, "AppObjects")
        { }

        public XmlElement Serialize(XmlDocument destDoc, IDeviceApplication oDeviceApp)
        {
            //Header and AppObjects serialization (in base class)
            XmlElement xmlDevApp = base.Serialize(destDoc, oDeviceApp as IContainerElement);

            //Device
            XmlElement xmlDevice = this.InnerSerializeDevice(destDoc, oDeviceApp.Device);
            // Device is always written, with its name and firmware version, unlike the optional
            // sections after it.
            XmlUtility.AppendNode(destDoc, xmlDevApp, xmlDevice);

            //Trends
            XmlElement xmlTrends = this.InnerSerializeTrends(destDoc, oDeviceApp.TrendContainer);
            XmlUtility.AppendNode(destDoc, xmlDevApp, xmlTrends);
            
            // Events
            XmlElement xmlEvents = this.InnerSerializeEvents(destDoc, oDeviceApp.Events);
            XmlUtility.AppendNode(destDoc, xmlDevApp, xmlEvents);

            //Display
            XmlElement xmlDisplays = this.InnerSerializeDisplays(destDoc, oDeviceApp.Displays);
            XmlUtility.AppendNode(destDoc, xmlDevApp, xmlDisplays);

            return xmlDevApp;
        }

        protected virtual XmlElement InnerSerializeDisplays(XmlDocument destDoc, JALBERIO.Common.Displays.IDisplays displays)
        {
            // Without displays nothing is written, and no display plug-in is needed.
            if (displays.Locale == null && displays.Remote == null)
                return null;

            // The serializer is obtained from the factory repository, so the display format
            // depends on the registered display application factory.
            IDisplayApplicationFactory factoryDisplayApp = FactoryRepository.GetFactory<IDisplayApplicationFactory>();
            IDisplayAppSerializer serializerDisplay = factoryDisplayApp.CreateDisplayAppSerializer();
            IDisplayApplication display;
            
            string sLocale = "";
            XmlElement xmlDisplays = null;
            XmlNode nodeLocale = null;
            XmlNode nodeRemote = null;
            // One scratch document is reloaded for each display; only the first child node of each
            // parsed string is kept for appending.
            XmlDocument xmlDocLocale = new XmlDocument();

            if (displays.Locale != null)
            {
                display = displays.Locale;
                sLocale = serializerDisplay.Serialize(display);
                xmlDocLocale.LoadXml(sLocale);
                nodeLocale = xmlDocLocale.FirstChild;
            }

            if (displays.Remote != null)
            {
                display = displays.Remote;
                sLocale = serializerDisplay.Serialize(display);
                xmlDocLocale.LoadXml(sLocale);
                nodeRemote = xmlDocLocale.FirstChild;
            }

            //Only create the parent node if there is a child node for it though.
            if (nodeLocale != null || nodeRemote != null)
            {
                // Locale is appended before Remote when both exist.
                xmlDisplays = destDoc.CreateElement("Displays");
                XmlUtility.AppendNode(destDoc, xmlDisplays, nodeLocale);
                XmlUtility.AppendNode(destDoc, xmlDisplays, nodeRemote);
            }

            return xmlDisplays;
        }

        protected virtual XmlElement InnerSerializeDevice(XmlDocument destDoc,JALBERIO.Common.Devices.IDevice oDevice)
        {
            XmlElement xmlDevice = destDoc.CreateElement("Device");
            // SetAttribute writes both attributes under the names Name and FwVersion, whatever
            // values the device holds.
            xmlDevice.SetAttribute("Name", oDevice.Name);
            xmlDevice.SetAttribute("FwVersion", oDevice.FWVersion);

            return xmlDevice;
        }

        protected virtual XmlElement InnerSerializeTrends(XmlDocument destDoc,JALBERIO.Common.Trends.ITrendContainer trendContainer)
        {
            ApdTrendsSerializer trendSerializer = new ApdTrendsSerializer();

            // The container itself must not be null; only its Trends list may be null or empty,
            // and then no Trends element is produced.
            if ((trendContainer.Trends != null) && (trendContainer.Trends.Count > 0))
            {
                XmlElement xmlTrends = trendSerializer.Serialize(destDoc, trendContainer);
                return xmlTrends;
            }

            return null;
        }

        protected virtual XmlElement InnerSerializeEvents(XmlDocument destDoc, IList<JALBERIO.Common.Events.IEvent> events)
        {
            ApdEventsSerializer eventsSerializer = new ApdEventsSerializer();

            // An empty or null event list returns null, so no empty Events element appears.
            if ((events != null) && (events.Count > 0))
            {
                return eventsSerializer.Serialize(destDoc, events);
            }

            return null;
        }

        protected override XmlElement InnerSerializeHeader(XmlDocument destDoc, IApplicationElement oAppElement)
        {
            // Same element name as the base, but the header is built by the device-application
            // header serializer.
            ApdAppElementHeaderSerializer appHeadSerializer = new ApdDeviceApplicationHeaderSerializer(m_sAppElementName);
            return appHeadSerializer.Serialize(destDoc, oAppElement);
        } 
    }
}
