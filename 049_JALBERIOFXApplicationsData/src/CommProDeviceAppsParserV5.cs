using System;
using System.Collections.Generic;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Macro;
using JALBERIO.FX.Common;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FX.Profiles;
using System.Xml.XPath;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Parser class for Device Apps in version 5 of the APx format
    /// This class is similar to the DeviceAssParserV5 except that is parses the application in a diffrent way.
    /// DeviceAssParserV5 parses devices and then there device applications (and any slaves). CommProDeviceAppsParserV5
    /// processes things in the order they are declared in the xml file (which is devices first, then applications).
    /// </summary>
    
    public class CommProDeviceAppsParserV5 : DeviceAppsParserV5
    {
        /// <summary>
        /// Path fragments for input, output and attribute references; the parse steps in this class
        /// never read them.
        /// </summary>
        private const string K_INPUT_PREFIX = @"\RIN\";
        private const string K_OUTPUT_PREFIX = @"\ROU\";
        private const string K_ATTRIBUTE_PREFIX = @"\ATT\";
        private const string K_SLASH_TOKEN = @"/";


        /// <summary>
        /// Parse device apps from the xml document object.
        /// </summary>
        /// <param name="oXPathDocument">The xml document being parsed</param>
        /// <param name="oUnknownBuilder">A builder object</param>
        /// <param name="oParseContext">A parsing context object</param>
        /// <param name="oParseEventHandler">An event handler for parsing events</param>

        public override void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // check we have a Device Apps Builder
            IDeviceAppsBuilder oDevAppsBuilder = oUnknownBuilder.QueryInterface<IDeviceAppsBuilder>();
            // Without a device apps builder there is nothing to build into, so the section is
            // skipped without any error.
            if (oDevAppsBuilder == null)
            {
                return;
            }

            // Links are collected here and created only after every device and connection is
            // parsed, so that both ends already exist.
            List<LinkInfo> oLinkInfoList = new List<LinkInfo>();

            // create a list that will hold all the macro attributes and their properties
            // so that they can be run later to verify that they are correct
            IList<MacroAttributeTemplate> oMacroAttributeList = new List<MacroAttributeTemplate>();

            // Create XPath Navigator and get required files

            XPathNavigator xmlNavigator = oXPathDocument.CreateNavigator();
            // The main device and its firmware version come from the root Configuration element;
            // slave devices carry their own values.
            XPathNavigator nodeConfiguration = xmlNavigator.SelectSingleNode("Configuration");
            string strDevice = Utility.GetXmlElementValue(nodeConfiguration, "Device");
            string strFwVersion = Utility.GetXmlElementValue(nodeConfiguration, "FWVersion");

            // main device is always 1

            int nDeviceAppID = 1;

            // parsed event for deviceApp 1
            if (oParseEventHandler != null)
            {
                // The main device app is reported as part 1, and each slave then raises the part
                // number by one.
                oParseEventHandler.HandleEvent(eParseEvent.CurrentPart, nDeviceAppID);
            }

            // parse the Device App profile
            XPathNavigator navigatorAppObject = xmlNavigator.SelectSingleNode("Configuration/AppObjects/O_Macro");

            string userName;
            GraphicPoint oGraphicPoint;
            ParseAppObjectHeader(navigatorAppObject, out userName, out oGraphicPoint);

            string strDescription = Utility.GetXmlElementValue(navigatorAppObject, "Description");

            // The main device always gets global key "D1" and device id 0; slave keys continue
            // from "D2" in document order.
            IHandle<IContainerElement> hMacroContainerApp = oDevAppsBuilder.AddDeviceApp("D1", userName, strDescription, strDevice, strFwVersion, 0, oGraphicPoint);

            // The profile is parsed before any slave so that the main device app holds the first
            // container and the first links.
            pParseDevAppProfile(navigatorAppObject, nDeviceAppID, hMacroContainerApp, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext);

            // get the apd version so that we know what labels we want to parse 
            Version oApdVersion = ApdManager.GetApdVersion(oXPathDocument);

            //
            // parse any slave devices
            //
            XPathNodeIterator iteratorSlaveDevice = xmlNavigator.Select("Configuration/SlaveConfigurations/Configuration");

            // Slaves are numbered in the order the document lists them, so reordering the XML
            // changes their global keys.
            while (iteratorSlaveDevice.MoveNext())
            {
                nDeviceAppID++;

                // parsed event
                if (oParseEventHandler != null)
                {
                    oParseEventHandler.HandleEvent(eParseEvent.CurrentPart, nDeviceAppID);
                }

                // parse
                pParseSlaveLight(iteratorSlaveDevice.Current, nDeviceAppID, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext, oApdVersion);
            }


            // Connections are parsed after every device app so that the keys they name can resolve
            // against all devices.
            XPathNodeIterator iteratorConnections = xmlNavigator.Select("Configuration/Connections/Item");

            while (iteratorConnections.MoveNext())
            {
                pParseConnections(iteratorConnections.Current, null, oDevAppsBuilder, oLinkInfoList, oParseContext);
            }

            // Create Links now, after all the appobjects have been done

            foreach (LinkInfo oLinkInfo in oLinkInfoList)
            {
                // Standard links join two global keys; any other mode is an index-based link
                // inside the link's container.
                if (oLinkInfo.Mode == LinkInfo.eMode.KeyBased)
                {
                    oDevAppsBuilder.AddLink(oLinkInfo.SourceKey, oLinkInfo.TargetKey, null);
                }
                else
                {
                    oDevAppsBuilder.AddIndexBaseLink(oLinkInfo.HandleContainer, oLinkInfo.SourceKey, oLinkInfo.TargetKey, null);
                }
                // Continuation links are added after the main link they extend, so the source and
                // target keys already exist.
                if (oLinkInfo.ContinuationMaster != null)
                {
                    oDevAppsBuilder.AddContinuationMasterLink(oLinkInfo.HandleContainer, oLinkInfo.ContinuationMaster, oLinkInfo.SourceKey);
                }
                if (oLinkInfo.ContinuationSlave != null)
                {
                    oDevAppsBuilder.AddContinuationSlaveLink(oLinkInfo.HandleContainer, oLinkInfo.ContinuationSlave, oLinkInfo.TargetKey, null);
                }
            }

            // Signals the builder once, after every device app and link has been added.
            oDevAppsBuilder.ParsingCompletedEventHandler();
        }

        /// <summary>
        /// This is a simplified parse for SlaveDevices, we are ignoring most things as we are only interested right now
        /// in adding CP items that are needed for SystemObjects
        /// </summary>
        /// <param name="oNavigatorSlave"></param>
        /// <param name="nDeviceAppID"></param>
        /// <param name="oDevAppsBuilder"></param>
        /// <param name="oLinkInfoList"></param>
        /// <param name="oMacroAttributeList"></param>
        /// <param name="oParseContext"></param>
        protected void pParseSlaveLight(XPathNavigator oNavigatorSlave, int nDeviceAppID, IDeviceAppsBuilder oDevAppsBuilder, List<LinkInfo> oLinkInfoList,
            IList<MacroAttributeTemplate> oMacroAttributeList, IParseContext oParseContext, Version oVersion)
        {
            // Slaves are parsed in reduced form: only the device, its profile items and its
            // labels; other sections are not read.
            string strDevice = Utility.GetXmlElementValue(oNavigatorSlave, "Device");
            string strFwVersion = Utility.GetXmlElementValue(oNavigatorSlave, "FWVersion");
            string strIDString = Utility.GetXmlElementValue(oNavigatorSlave, "N2Address");
            // N2Address must be a decimal integer; Convert.ToInt32 returns 0 for a null value and
            // throws on text that is not a number.
            int nDeviceId = Convert.ToInt32(strIDString);
            // parse device and the device app profile
            XPathNavigator navigatorAppObject = oNavigatorSlave.SelectSingleNode("AppObjects/O_Macro");

            string userName;
            GraphicPoint oGraphicPoint;
            ParseAppObjectHeader(navigatorAppObject, out userName, out oGraphicPoint);

            string strComments = Utility.GetXmlElementValue(navigatorAppObject, "Description");
            // The global key follows the running device number, e.g. the third Configuration
            // element parsed overall gets "D3".
            string strGlobalKey = "D" + nDeviceAppID.ToString();
            IHandle<IContainerElement> hMacroContainerApp = oDevAppsBuilder.AddDeviceApp(strGlobalKey, userName, strComments, strDevice, strFwVersion, nDeviceId, oGraphicPoint);

            pParseDevAppProfile(navigatorAppObject, nDeviceAppID, hMacroContainerApp, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext);

            // Add labels
            pParseLabels(navigatorAppObject, hMacroContainerApp, oDevAppsBuilder);
        }


        /// <summary>
        /// Reads the name and canvas position shared by every app object header.
        /// </summary>
        internal static void ParseAppObjectHeader(XPathNavigator oNavigatorAppObject, out string strUserName, out GraphicPoint oGraphicPoint)
        {
            strUserName = Utility.GetXmlElementValue(oNavigatorAppObject, "UserName");

            string xPos = Utility.GetXmlElementValue(oNavigatorAppObject, "X_Position");
            string yPos = Utility.GetXmlElementValue(oNavigatorAppObject, "Y_Position");
            // Joins the coordinates as "x;y", e.g. "120;45", the form GraphicPoint.Parse is given
            // here.
            string position = xPos + ";" + yPos;
            oGraphicPoint = GraphicPoint.Parse(position);
        }
    }
}
