/*
 * Reads only the device identity for the hardware resources section of documents from version
 * 6.0.0 on. It takes the Name and FwVersion attributes of the Device element inside the
 * DeviceApplication keyed D1 and registers hardware resources for them, without reading any
 * resource parameters.
 */
using System;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Class that parses the hardware resources section of an XML file.
    /// </summary>
    public class HwResourcesParserV6 : ISectionParser
    {
        #region ISectionParser Members

        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.HwResources; }
        }

        public Version FromVersion
        {
            get { return new Version(6, 0, 0); }
        }

        public Version ToVersion
        {
            get { return new Version(Int32.MaxValue, Int32.MaxValue, Int32.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            IHwResourcesBuilder oHwResourcesBuilder = oUnknownBuilder.QueryInterface<IHwResourcesBuilder>();
            if (oHwResourcesBuilder == null)
            {
                return;
            }

            if (oParseEventHandler != null)
            {
                oParseEventHandler.HandleEvent(eParseEvent.PARSING_HW_RESOURCES, 0);
            }

            XPathNavigator oXPathNavigator = oXPathDocument.CreateNavigator();

            // Version 6 documents keep the device under DeviceApplications, selected here by the
            // Key value D1. The version 5 parser instead reads Device and FWVersion elements
            // directly under Configuration.
            XPathNavigator oNavigatorDeviceApplicationD1 = oXPathNavigator.SelectSingleNode("Configuration/DeviceApplications/DeviceApplication[@Key=\"D1\"]");
            XPathNavigator oNavigatorDevice = oNavigatorDeviceApplicationD1.SelectSingleNode("Device");

            String strDeviceID = oNavigatorDevice.GetAttribute("Name", "");
            // The attribute name here is FwVersion, with a lowercase w.
            String strFWVersion = oNavigatorDevice.GetAttribute("FwVersion", "");

            oHwResourcesBuilder.AddHwResources(strDeviceID, strFWVersion);
        }

        #endregion
    }
}
