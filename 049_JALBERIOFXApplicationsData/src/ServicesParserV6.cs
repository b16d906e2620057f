/*
 * Handles the services section for format 6.0.0 and later. It only registers the device name and
 * firmware version with the services builder, and reads no per-service messages or parameters as
 * ServicesParserV5 does. Both values come from attributes of the Device element in the D1 device
 * application.
 */
using System.Xml.XPath;

using JALBERIO.Utilities.Generics;

using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Services;


namespace JALBERIO.FX.Applications.Data
{
    public class ServicesParserV6 : ISectionParser
    {
        #region ISectionParser Members
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.Services; }
        }

        public System.Version FromVersion
        {
            get { return new System.Version(6, 0, 0); }
        }

        public System.Version ToVersion
        {
            // int.MaxValue in every component leaves the range open above 6.0.0.
            get { return new System.Version(int.MaxValue, int.MaxValue, int.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            IServicesBuilder oServicesBuilder = oUnknownBuilder.QueryInterface<IServicesBuilder>();
            if (oServicesBuilder == null)
                return;

            if (oParseEventHandler != null)
                oParseEventHandler.HandleEvent(eParseEvent.ServicesBegin, 0);

            XPathNavigator xNav = oXPathDocument.CreateNavigator();

            // Services do not have a valid Device Application key, we assume that ther is always Device Application with key="D1"
            XPathNavigator oDeviceApplicationNavigator = xNav.SelectSingleNode("Configuration/DeviceApplications/DeviceApplication[@Key=\"D1\"]");
            // Requires both the D1 application and its Device child to be present in the document.
            XPathNavigator oDeviceNavigator = oDeviceApplicationNavigator.SelectSingleNode("Device");

            string strDeviceQualifier = oDeviceNavigator.GetAttribute("Name", "");
            // Here the device data are the Name and FwVersion attributes, not the Device and
            // FWVersion elements that the format 5 parser reads.
            string strFwVersion = oDeviceNavigator.GetAttribute("FwVersion", "");
            oServicesBuilder.AddServices(strDeviceQualifier, strFwVersion);
        }
        #endregion
    }
}
