/*
 * Reads the GatewayDevices section into a gateway devices builder. Parse initialises the builder
 * with the Device and FWVersion values under Configuration, then adds each GwDev element as a
 * device. The device's protocol decides how its contents are read. N2Open devices have their
 * GwPoint children read by ptParseN2GatewayPoints; Sys91 devices hand their whole element, rebuilt
 * as an XmlNode, to the builder. The handle returned when a device is added is what ties its
 * points or Sys91 data to that device.
 */
using System;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Devices.Gateway;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Class that parses the GatewayDevices section of an XML file.
    /// </summary>
    public class GatewayDevicesParserV5 : ISectionParser
    {
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.GatewayDevices; }
        }

        public Version FromVersion
        {
            get { return new Version(5, 0, 0); }
        }

        public Version ToVersion
        {
            get { return new Version(Int32.MaxValue, Int32.MaxValue, Int32.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // If the builder does not expose IGatewayDevicesBuilder, the section is skipped
            // without an error.
            IGatewayDevicesBuilder oGwDevicesBuilder = oUnknownBuilder.QueryInterface<IGatewayDevicesBuilder>();
            if (oGwDevicesBuilder == null)
            {
                return;
            }

            if (oParseEventHandler != null)
            {
                oParseEventHandler.HandleEvent(eParseEvent.PARSING_GATEWAY_DEVICES, 0);
            }

            XPathNavigator oXPathNavigator = oXPathDocument.CreateNavigator();

            XPathNavigator oNavigatorConfiguration = oXPathNavigator.SelectSingleNode("Configuration");

            String strDeviceID = Utility.GetXmlElementValue(oNavigatorConfiguration, "Device");
            String strFWVersion = Utility.GetXmlElementValue(oNavigatorConfiguration, "FWVersion");

            // Initialize runs once, before any device is added.
            oGwDevicesBuilder.Initialize(strDeviceID, strFWVersion);


            // Loop through all GwDevices
            XPathNodeIterator oIteratorGwDevice = oNavigatorConfiguration.Select("GatewayDevices/GwDev");
            while (oIteratorGwDevice.MoveNext())
            {
                String strName = oIteratorGwDevice.Current.GetAttribute("Name", "");
                String strProtocol = oIteratorGwDevice.Current.GetAttribute("Protocol", "");
                String strAddress = oIteratorGwDevice.Current.GetAttribute("Address", "");
                // Address must be an integer string. A missing attribute arrives as an empty
                // string and makes Convert.ToInt32 throw FormatException.
                int iAddress = Convert.ToInt32(strAddress);
                String strType = oIteratorGwDevice.Current.GetAttribute("Type", "");
                String strKey = oIteratorGwDevice.Current.GetAttribute("Key", "");

                // The protocol is resolved before the device is added, so an unknown protocol
                // throws before anything for this GwDev reaches the builder.
                eGwDeviceType eGwType = ptGetGatewayTypeFromString(strProtocol);

                IHandle<IGatewayDevice> oHandleGwDevice = oGwDevicesBuilder.AddGatewayDevice(eGwType, strType, strKey, strName, iAddress);

                switch (eGwType)
                {
                    case eGwDeviceType.N2Open:
                        ptParseN2GatewayPoints(oIteratorGwDevice.Current, oHandleGwDevice, oGwDevicesBuilder);

                        break;
                    case eGwDeviceType.Sys91:
                        // OuterXml keeps the GwDev element itself together with its attributes and
                        // children, so the builder receives the full device markup.
                        String strXmlStream = oIteratorGwDevice.Current.OuterXml;
                        System.Xml.XmlNode oNode = Utility.BuildXmlNodeFromXmlStream(strXmlStream);
                        oGwDevicesBuilder.UpdateSys91GatewayDevice(oHandleGwDevice, oNode);

                        break;
                }
            }

        }


        /// <summary>
        /// Adds every GwPoint under GwPoints for one N2Open device. ItemNum and Region are passed
        /// on as strings without conversion, and the GwAtts element is optional.
        /// </summary>
        protected void ptParseN2GatewayPoints(XPathNavigator oNavigatorGwDevice, IHandle<IGatewayDevice> oHandleGwDevice, IGatewayDevicesBuilder oGwDevicesBuilder)
        {
            XPathNodeIterator oIteratorGwPoint = oNavigatorGwDevice.Select("GwPoints/GwPoint");
            while (oIteratorGwPoint.MoveNext())
            {
                String strName = oIteratorGwPoint.Current.GetAttribute("Name", "");
                String strDescription = oIteratorGwPoint.Current.GetAttribute("Description", "");
                String strItemNum = oIteratorGwPoint.Current.GetAttribute("ItemNum", "");
                String strRegion = oIteratorGwPoint.Current.GetAttribute("Region", "");


                IHandle<IGatewayDevPoint> oHandleGwPoint = oGwDevicesBuilder.AddGatewayPoint(oHandleGwDevice, strName, strDescription, strItemNum, strRegion);

                // Add the GwAttributes
                XPathNavigator oNavigatorGwAttributes = oIteratorGwPoint.Current.SelectSingleNode("GwAtts");
                // A point without a GwAtts element is added without any attribute update.
                if (oNavigatorGwAttributes != null)
                {
                    String oGwAttStream = oNavigatorGwAttributes.OuterXml;
                    System.Xml.XmlNode oNode = Utility.BuildXmlNodeFromXmlStream(oGwAttStream);

                    oGwDevicesBuilder.UpdateN2GatewayAttributes(oHandleGwPoint, oNode);
                }
            }
        }


        /// <summary>
        /// String.Compare is called with ignoreCase set to true, so 'sys91' or 'N2OPEN' are
        /// accepted. Any other text, including an empty Protocol attribute, throws a general
        /// Exception.
        /// </summary>
        protected eGwDeviceType ptGetGatewayTypeFromString(String strGatewayType)
        {
            // It is the equivalent of the "Microsoft.VisualBasic.Strings.StrComp(strGatewayType, "Sys91", CompareMethod.Text)" function call
            if (String.Compare(strGatewayType, "Sys91", true) == 0)
            {
                return eGwDeviceType.Sys91;
            }
            else if (String.Compare(strGatewayType, "N2Open", true) == 0)
            {
                return eGwDeviceType.N2Open;
            }
            else
            {
                throw new Exception("GatewayDevicesParserV5.pGetGatewayTypeFromString() - Unknown Gateway Type");
            }
        }

    }
}
