/*
 * Reads the hardware resources section of documents up to version 5 into a hardware resources
 * builder. Parse registers resources for the Device and FWVersion values under Configuration, then
 * walks each child of Services_Area. The child's element name selects a resource type, and
 * ptParseParameters copies the non-empty values of its Parameters children into that resource.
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
    public class HwResourcesParserV5 : ISectionParser
    {
        #region ISectionParser Members

        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.HwResources; }
        }

        public Version FromVersion
        {
            get { return new Version(0, 0, 0); }
        }

        public Version ToVersion
        {
            // The upper bound covers major version 5 with any minor and build number; from 6.0.0
            // on, HwResourcesParserV6 declares the range.
            get { return new Version(5, Int32.MaxValue, Int32.MaxValue); }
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

            XPathNavigator oNavigatorConfiguration = oXPathNavigator.SelectSingleNode("Configuration");

            String strDeviceID = Utility.GetXmlElementValue(oNavigatorConfiguration, "Device");
            String strFWVersion = Utility.GetXmlElementValue(oNavigatorConfiguration, "FWVersion");

            // Called even when Services_Area is missing or empty, so the device gets a resource
            // entry whenever the builder supports this section.
            oHwResourcesBuilder.AddHwResources(strDeviceID, strFWVersion);

            // Loop through all the resources defined in the Services_Area
            XPathNavigator oNavigatorServicesArea = oNavigatorConfiguration.SelectSingleNode("Services_Area");
            // The navigator returned by SelectSingleNode is itself moved onto the children of
            // Services_Area. When the area is absent or has no children, the loop is skipped.
            if ((oNavigatorServicesArea != null) && oNavigatorServicesArea.MoveToFirstChild())
            {
                do
                {
                    eResourceType eResourceType = eResourceType.RESERVED;
                    eResourceType = Converter.GetResourceType(oNavigatorServicesArea.Name);
                    // Element names that Converter maps to RESERVED are skipped together with
                    // their parameters.
                    if (eResourceType != eResourceType.RESERVED)
                    {
                        XPathNavigator oNavigatorParameters = oNavigatorServicesArea.SelectSingleNode("Parameters");
                        ptParseParameters(eResourceType, oNavigatorParameters, oHwResourcesBuilder);
                    }
                } while (oNavigatorServicesArea.MoveToNext());
            }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// A missing Parameters element leaves the resource without any parameter values set.
        /// </summary>
        protected void ptParseParameters(eResourceType ResourceType, XPathNavigator oNavigatorParameters, IHwResourcesBuilder oHwResourcesBuilder)
        {
            if (oNavigatorParameters == null)
            {
                return;
            }

            // Each child of Parameters is one parameter, and its key is the element name without
            // its first character; for example, '_Baud' gives the key 'Baud'.
            if (oNavigatorParameters.MoveToFirstChild())
            {
                do
                {
                    // Parameter name must be trimmed ('_' added)
                    String strResourceParamKey = oNavigatorParameters.Name.Substring(1);

                    String strValue = Utility.GetXmlElementValue(oNavigatorParameters, "Value");

                    // Parameters whose Value is empty or missing are not passed to the builder.
                    if (!String.IsNullOrEmpty(strValue))
                    {
                        oHwResourcesBuilder.SetHwResourceParameterValue(ResourceType, strResourceParamKey, strValue);
                    }
                } while (oNavigatorParameters.MoveToNext());
            }
        }

        #endregion
    }
}
