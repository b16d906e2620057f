/*
 * Turns a device's XML description into device objects: the device with its ports, channels,
 * limits and slaves, a lighter template for listings, and its services, hardware resources,
 * notification tags, trend settings and event settings. Parse first walks the root's direct
 * children for scalar values and channel elements. It then reads the FWVersion/<version> node for
 * objects, limits and configuration, builds a Device or MasterDevice, and fills in slaves, SNVTs,
 * events, trends and displays. Small helpers split channel text of the form number:type;type for
 * both the channel builder and the port builder. The display hooks pick the Local or Remote
 * displays node and turn its children into display templates.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Xml;
using JALBERIO.FX.Common;
using JALBERIO.FX.Devices.ExternalDevices;
using JALBERIO.FX.Devices.Factories;
using JALBERIO.FX.Devices.Services;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Services;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Types;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.Devices.Parsers
{
    /// <summary>
    /// Reads device definition documents whose firmware-specific data sits under
    /// FWVersion/&lt;version&gt;. Each public method reads one area and returns new objects; the
    /// class holds only constants, so no state carries from one call to the next.
    /// </summary>
    public class DeviceParser5 : DeviceParser
    {
        #region Member Variables

        // HardWare File (Top Element, Children)
        protected const string XML_ELEM_DEV_DLL_NAME = "DLLName";
        protected const string XML_ELEM_DEV_FAMILY_ID = "FamilyID";
        protected const string XML_ELEM_DEV_CATEGORY = "Category";
        protected const string XML_ELEM_DEV_DESCRIPTION = "Description";
        // HardWare File/FW Version Specific (Top Element, Children)
        protected const string XML_ELEM_DEV_OBJECTS = "Objects/Library";
        /// <summary>
        /// ConfigurableMethod and IOMConfig are elements under the version node; IsTargetDevice and
        /// PhysicalChannels are read as attributes on them, despite the ELEM prefix.
        /// </summary>
        protected const string XML_ELEM_CFM = "ConfigurableMethod";
        protected const string XML_ELEM_CFM_ISTARGET = "IsTargetDevice";
        protected const string XML_ELEM_IOM = "IOMConfig";
        protected const string XML_ELEM_IOM_PHYSICALCHANNELS = "PhysicalChannels";
        protected const string XML_ELEM_DEV_MAX_NUM_OBJECTS = "Objects/MaxNumObjects";
        protected const string XML_ELEM_DEV_FW_VERSION = "FWVersion";
        protected const string XML_ELEM_DEV_APP_DIMENSION = "ApplicationDimension";
        protected const string XML_ELEM_DEV_RAM_DIMENSION = "RamDimension";
        protected const string XML_ELEM_DEV_BACKUP_DIMENSION = "BackupDimension";
        protected const string XML_ELEM_DEV_LON_MAX_NUM_NV = "LONMaxNumNV";
        protected const string XML_ELEM_DEV_LON_MAX_NUM_CP = "LONMaxNumCP";
        protected const string XML_ELEM_DEV_MAX_NUM_NV = "MaxNumNV";
        protected const string XML_ELEM_DEV_MAX_NUM_CP = "MaxNumCP";
        protected const string XML_ELEM_DEV_MAX_SLAVES = "MaxSlaves";
        /// <summary>
        /// The four channel elements are read twice from the same children: pBuildChannels turns
        /// them into IChannel objects, and the Parse switch turns them into HWPort objects.
        /// </summary>
        protected const string XML_ELEM_DEV_AI_CHANNEL = "AIChannel";
        protected const string XML_ELEM_DEV_AO_CHANNEL = "AOChannel";
        protected const string XML_ELEM_DEV_DI_CHANNEL = "DIChannel";
        protected const string XML_ELEM_DEV_DO_CHANNEL = "DOChannel";
        /// <summary>
        /// Setup elements hold external device type IDs; only the analog kinds use one, because
        /// pBuildChannels passes an empty setup name for the digital kinds.
        /// </summary>
        protected const string XML_ELEM_DEV_AI_SETUP = "AISetup";
        protected const string XML_ELEM_DEV_AI_FAN_SETUP = "AIFanSetup";
        protected const string XML_ELEM_DEV_AO_SETUP = "AOSetup";
        protected const string XML_ELEM_DEV_SUPP_REFRIGERANT = "SupportedRefrigerant";
        protected const string XML_ELEM_DEV_SUPP_SNVT = "SupportedSNVTs";
        protected const string XML_ELEM_DEV_SUPP_SLAVES = "SupportedDevices";
        protected const string XML_ELEM_NOTIFICATIONTAG = "NotificationTags";
        protected const string XML_ELEM_SERVICES = "Services";
        protected const string XML_ELEM_TREATMENTS = "Treatments";
        protected const string XML_ELEM_TREATS_NAME = "Name";
        protected const string XML_ELEM_TREATS_HAS_DESTINATIONS = "HasDestinations";
        protected const string XML_ELEM_TREATS_DEFAULT_PRIORITY = "DefaultPriority";
        protected const string XML_ELEM_TREATS_DEFAULT_MESSAGE = "DefaultMessage";
        protected const string XML_ELEM_HW_RESOURCES = "HWResources";
        protected const string XML_ELEM_HW_RESOURCES_NAME = "Name";
        protected const string XML_ELEM_PARAMETERS = "Parameters";
        protected const string XML_ELEM_EVENTS_CONFIG = "EventsConfig";
        protected const string XML_ELEM_TRENDS_CONFIG = "TrendsConfig";
        protected const string XML_ELEM_TREND_STATES = "States";
        protected const string XML_ELEM_CONVERSION_IDs = "ConversionIDs";
        protected const string XML_ELEM_CONV_ID_NAME = "Name";
        protected const string XML_ELEM_CONV_ID_UNIT = "Unit";
        protected const string XML_ATT_DEV_USER_NAME = "UserName";
        protected const string XML_ATT_DEV_PIN_NUMBER = "PinNumber";

        /// <summary>
        /// Paths relative to the FWVersion/&lt;version&gt; node; pGetDisplaysNode chooses between
        /// them by display mode.
        /// </summary>
        protected const string XML_ELEM_DISPLAYS_LOCAL = "Displays/Local";
        protected const string XML_ELEM_DISPLAYS_REMOTE = "Displays/Remote";

        /// <summary>
        /// A channel's text is a number, an optional colon, and signal type IDs separated by
        /// semicolons, e.g. "2:A;B". Without a colon, the whole text is the number and the channel
        /// has no signal types.
        /// </summary>
        protected const char NUM_CHANNEL_DELIM = ':';
        protected const char SIGNAL_TYPE_DELIM = ';';
        protected const string DIGITAL_ID = "Binary";
        protected const string DIGITAL_ON = "On";
        protected const string DIGITAL_OFF = "Off";
        protected const string XML_MAX_EVENT = "MaxDisplayEvents";

        // Tags on FW document:
        protected const string XML_ELEM_NOTIFICATION_TAGS = "NotificationTags";
        protected const string XML_ELEM_TAG_FW_NAME = "FW_Name";
        protected const string XML_ELEM_TAG_TOOL_NAME = "Tool_Name";
        protected const string XML_ELEM_TAG_DESCRIPTION = "Description";
        #endregion Member Variables

        #region Constructor
        /// <summary>
        /// Only forwards the builder to the base; this parser adds no instance state of its own.
        /// </summary>
        public DeviceParser5(DeviceBuilder builder) : base(builder) { }
        #endregion Constructor


        #region INSTANCE METHODS

        #region DeviceParser3 Overrides

        /// <override></override>
        public override Device Parse(String sDeviceName, String sFWVersion, XmlDocument hWDoc, XmlDocument fWDoc)
        {

            // HW File
            XmlDocument oHW_FW_Doc = new XmlDocument();
            // Parse builds the device in three steps. First it reads scalar values and ports from
            // the root's direct children. Next it reads firmware-specific values from the
            // FWVersion/<version> node. Finally it sets slaves, SNVTs, events, trends and displays
            // on the built object. An expected element that is missing surfaces as a
            // NullReferenceException from FirstChild or from the result of SelectSingleNode.
            Device oHWDevice;
            XmlElement oRootEl, oPortEl;
            String sDllName = null;
            String sCategory = null;
            String sDescription = null;
            // Required: parsed from Objects/MaxNumObjects under the version node, and Int16.Parse
            // throws OverflowException for values outside -32768..32767.
            Int16 sMaxNumObjs;
            String sFamilyID = null;
            IFwDimension oFwDimension;
            // The three sizes default to 0 when their element is absent and are combined into one
            // FwDimension after the loop.
            Int32 iAppFWDimension = 0;
            Int32 iRamFWDimension = 0;
            Int32 iBckpFWDimension = 0;
            // These limits default to 0 when absent; a number above 32767 in the XML throws
            // OverflowException from Int16.Parse.
            Int16 iMaxNumNV = 0;
            Int16 iMaxNumCP = 0;
            Int16 iMaxSlaves = 0;
            List<HWPort> oHWPorts = new List<HWPort>();
            XmlNode oNode, oFWNode, oEventsConfigNode, oTrendsConfigNode, oObjectsNode;


            // Channels
            oRootEl = hWDoc.DocumentElement;
            // Channels are built before the loop and from the same root, so each AI/AO/DI/DO
            // element yields IChannel objects here and HWPort objects in the switch below.
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oChannels = pBuildChannels(oRootEl);

            // Getting HW File information
            foreach (XmlNode oChildNd in oRootEl.ChildNodes)
            {
                // Text, comment and whitespace nodes are skipped. Each element's value is its
                // first child's text, so an empty element such as <Category/> throws because
                // FirstChild is null.
                if (oChildNd.NodeType == XmlNodeType.Element)
                {
                    switch (oChildNd.Name)
                    {
                        // If a scalar element appears twice, the later value wins; a repeated
                        // channel element appends more ports instead.
                        case XML_ELEM_DEV_DLL_NAME:
                            sDllName = oChildNd.FirstChild.Value;
                            break;
                        case XML_ELEM_DEV_FAMILY_ID:
                            sFamilyID = oChildNd.FirstChild.Value;
                            break;
                        case XML_ELEM_DEV_CATEGORY:
                            sCategory = oChildNd.FirstChild.Value;
                            break;
                        case XML_ELEM_DEV_DESCRIPTION:
                            sDescription = oChildNd.FirstChild.Value;
                            break;
                        case XML_ELEM_DEV_APP_DIMENSION:
                            iAppFWDimension = Int32.Parse(oChildNd.FirstChild.Value);
                            break;
                        case XML_ELEM_DEV_RAM_DIMENSION:
                            iRamFWDimension = Int32.Parse(oChildNd.FirstChild.Value);
                            break;
                        case XML_ELEM_DEV_BACKUP_DIMENSION:
                            iBckpFWDimension = Int32.Parse(oChildNd.FirstChild.Value);
                            break;
                        case XML_ELEM_DEV_LON_MAX_NUM_NV:
                            Int16.Parse(oChildNd.FirstChild.Value);
                            break;
                        case XML_ELEM_DEV_LON_MAX_NUM_CP:
                            Int16.Parse(oChildNd.FirstChild.Value);
                            break;
                        case XML_ELEM_DEV_MAX_NUM_NV:
                            iMaxNumNV = Int16.Parse(oChildNd.FirstChild.Value);
                            break;
                        case XML_ELEM_DEV_MAX_NUM_CP:
                            iMaxNumCP = Int16.Parse(oChildNd.FirstChild.Value);
                            break;
                        case XML_ELEM_DEV_MAX_SLAVES:
                            iMaxSlaves = Int16.Parse(oChildNd.FirstChild.Value);
                            break;
                        case XML_ELEM_DEV_AI_CHANNEL:
                            // The cast cannot fail, because the NodeType check above admits only
                            // elements to the switch.
                            oPortEl = (XmlElement) oChildNd;
                            pBuildPorts(oHWPorts, oPortEl, eChannelType.Analog, eDirection.Input);
                            break;
                        case XML_ELEM_DEV_AO_CHANNEL:
                            oPortEl = (XmlElement) oChildNd;
                            pBuildPorts(oHWPorts, oPortEl, eChannelType.Analog, eDirection.Output);
                            break;
                        case XML_ELEM_DEV_DI_CHANNEL:
                            oPortEl = (XmlElement) oChildNd;
                            pBuildPorts(oHWPorts, oPortEl, eChannelType.Digital, eDirection.Input);
                            break;
                        case XML_ELEM_DEV_DO_CHANNEL:
                            oPortEl = (XmlElement) oChildNd;
                            pBuildPorts(oHWPorts, oPortEl, eChannelType.Digital, eDirection.Output);
                            break;
                    }
                }
            }

            // For example, AppDimension 65536, RamDimension 4096 and no BackupDimension give
            // FwDimension(65536, 4096, 0).
            oFwDimension = new FwDimension(iAppFWDimension, iRamFWDimension, iBckpFWDimension);

            // Getting FW File information
            oFWNode = hWDoc.DocumentElement;

            // <FWVersion key="1.1">
            oNode = oFWNode.SelectSingleNode(string.Format("{0}/{1}", XML_ELEM_DEV_FW_VERSION, sFWVersion));

            // <Objects>            
            sMaxNumObjs = Int16.Parse(oNode.SelectSingleNode(XML_ELEM_DEV_MAX_NUM_OBJECTS).FirstChild.Value);

            // Loading Supported Objects
            List<string> oObjects = new List<string>();

            // Every non-comment child of Objects/Library counts as a supported object by its
            // element name alone, upper-cased, so <Pid/> and <PID/> both add "PID".
            oObjectsNode = oNode.SelectSingleNode(XML_ELEM_DEV_OBJECTS);
            foreach (XmlNode objNode in oObjectsNode.ChildNodes)
                if (objNode.NodeType != XmlNodeType.Comment)
                    oObjects.Add(objNode.Name.ToUpper());

            // ConfigurableMethod is optional. When present, only an IsTargetDevice attribute
            // exactly equal to "1" marks the device as a target, so "true" or "01" leave the flag
            // false.
            XmlElement oCmfConfig = (XmlElement)oNode.SelectSingleNode(XML_ELEM_CFM);
            bool bIsTargetCfm = false;
            if (oCmfConfig != null)
            {
                bIsTargetCfm = oCmfConfig.GetAttribute(XML_ELEM_CFM_ISTARGET) == "1";
            }

            // IOMConfig is optional, and its absence leaves 0 physical channels. When present, its
            // PhysicalChannels attribute must hold an integer: GetAttribute returns an empty
            // string for a missing attribute, and int.Parse rejects that.
            XmlElement oIomConfig = (XmlElement)oNode.SelectSingleNode(XML_ELEM_IOM);
            int iPhysicalChannels = 0;
            if (oIomConfig != null)
            {
                iPhysicalChannels = int.Parse(oIomConfig.GetAttribute(XML_ELEM_IOM_PHYSICALCHANNELS));
            }
            // The device type and the IOM and virtual flags come from the device name, not from
            // the XML.
            eDeviceType eType = pRetriveDeviceType(sDeviceName);
            bool bIsIOMDevice = pIsIOMDevice(sDeviceName);
            bool bVirtual = pIsVirtualDevice(sDeviceName);
            
            // --------------------------------------------------
            // Device building
            // --------------------------------------------------
            if (eType == eDeviceType.MASTER)
            {
                // Master devices get the same values minus the device type and the IOM flag, plus
                // four trailing zero arguments. Every other type, IOM ones included, becomes a
                // plain Device.
                oHWDevice = new MasterDevice(sDeviceName, sFWVersion, sCategory, bVirtual,
                    oFwDimension, null, sDescription, sFamilyID, sMaxNumObjs, oHWPorts, iMaxNumNV, iMaxNumCP,
                    oObjects, iPhysicalChannels, oChannels, bIsTargetCfm, 0, 0, 0, 0);
            }
            else
            {
                oHWDevice = new Device(sDeviceName, sFWVersion, eType, sCategory, bIsIOMDevice, bVirtual,
                   oFwDimension, null, sDescription, sFamilyID, sMaxNumObjs, oHWPorts, iMaxNumNV, iMaxNumCP,
                   oObjects, iPhysicalChannels, oChannels, bIsTargetCfm);
            }
            // Set after construction, so the slave limit applies whether or not a SupportedDevices
            // element exists.
            oHWDevice.SetMaxSlaves(iMaxSlaves);

            // Slaves
            XmlNode slavesNode = hWDoc.DocumentElement.SelectSingleNode(XML_ELEM_DEV_SUPP_SLAVES);
            {
                // Without SupportedDevices, no slave list is set on the device. Each listed device
                // adds one template, duplicate family IDs included, and List.Sort orders the
                // templates with their default comparer before the list is stored read-only.
                if (slavesNode != null)
                {
                    var slaves = new List<IDeviceTemplate>();
                    foreach (XmlNode devNode in slavesNode.ChildNodes)
                    {
                        // Each supported device's first child holds the family ID used to build
                        // its template. Comment children are skipped.
                        if (devNode.NodeType == XmlNodeType.Comment)
                            continue;
                        // InnerText gathers all text below the first child, e.g.
                        // <Dev><ID>ABC</ID></Dev> gives "ABC" as the family ID.
                        String devFamilyID = devNode.FirstChild.InnerText;
                        IDeviceTemplate template = m_DeviceBuilder.BuildTemplate(devFamilyID);
                        slaves.Add(template);
                    }
                    slaves.Sort();
                    oHWDevice.SetSlavesList(new ReadOnlyList<IDeviceTemplate>(slaves));
                }
            }

            // Looks up the same FWVersion/<version> path as before and replaces the root held in
            // oFWNode; SNVTs, events, trends and displays below all read from this node.
            oFWNode = hWDoc.DocumentElement.SelectSingleNode(
                String.Format(@"{0}{1}{2}", XML_ELEM_DEV_FW_VERSION, @"/", sFWVersion));

            // Either config node may be null and is passed on after the cast. SupportedSNVTs,
            // however, must exist and hold text, or the SetSupportedSNVTs line throws.
            oEventsConfigNode = oFWNode.SelectSingleNode(XML_ELEM_EVENTS_CONFIG);
            oTrendsConfigNode = oFWNode.SelectSingleNode(XML_ELEM_TRENDS_CONFIG);

            // Supported SNVTs
            oHWDevice.SetSupportedSNVTs(oFWNode.SelectSingleNode(XML_ELEM_DEV_SUPP_SNVT).FirstChild.Value);
            // Event Configuration
            oHWDevice.SetEventSettings((XmlElement)oEventsConfigNode);
            // Trends 
            oHWDevice.SetTrendSettings((XmlElement)oTrendsConfigNode);

            // Add Displays
            this.AddDisplaysToDevice(oFWNode, oHWDevice);


            return oHWDevice;
        }

        /// <override></override>
        public override DeviceTemplate ParseTemplate(String DeviceName, XmlDocument hWDoc, XmlDocument fWDoc)
        {
            // ParseTemplate reads only the root's direct children and does not enter any single
            // firmware version. It gathers the category, the description, the list of version
            // names and a short channel summary.
            XmlElement hWRootEl; // FW File
            DeviceTemplate DevTemplate = null;


            // Empty strings, not null, are kept when Category or Description is missing.
            String sCategory = "";
            String sDescriptiion = "";
            List<IFwVersion> oSupportedFWVersions;
            List<String> oSupportedChannels = new List<String>();
            List<String> oSupporteProtocols = new List<String>();
            
            // HW File
            oSupportedFWVersions = new List<IFwVersion>();
            hWRootEl = hWDoc.DocumentElement;

            // Getting HW File information
            foreach (XmlNode oChildNd in hWRootEl.ChildNodes)
            {
                if (oChildNd.NodeType == XmlNodeType.Element)
                {
                    // Each child element of FWVersion becomes an FwVersion named after the
                    // element, with "Unknown" as its second value; children <V1/> and <V2/> give
                    // two versions.
                    switch (oChildNd.Name)
                    {
                        // Supported Versions
                        case XML_ELEM_DEV_FW_VERSION:
                            // Every child element of FWVersion is taken as a version.
                            foreach (XmlNode oFWNode in oChildNd.ChildNodes)
                                if (oFWNode.NodeType == XmlNodeType.Element)
                                    oSupportedFWVersions.Add(new FwVersion(oFWNode.Name, "Unknown"));
                            break;
                        case XML_ELEM_DEV_CATEGORY:
                            sCategory = oChildNd.FirstChild.Value;
                            break;
                        case XML_ELEM_DEV_DESCRIPTION:
                            sDescriptiion = oChildNd.FirstChild.Value;
                            break;
                        // Each channel element adds its child node count followed by its kind,
                        // e.g. three pin children under AIChannel give "3 AI".
                        case XML_ELEM_DEV_AI_CHANNEL:
                            if (oChildNd.ChildNodes != null)
                                oSupportedChannels.Add(oChildNd.ChildNodes.Count + " AI");
                            break;
                        case XML_ELEM_DEV_AO_CHANNEL:
                            if (oChildNd.ChildNodes != null)
                                oSupportedChannels.Add(oChildNd.ChildNodes.Count + " AO");
                            break;
                        case XML_ELEM_DEV_DI_CHANNEL:
                            if (oChildNd.ChildNodes != null)
                                oSupportedChannels.Add(oChildNd.ChildNodes.Count + " DI");
                            break;
                        case XML_ELEM_DEV_DO_CHANNEL:
                            if (oChildNd.ChildNodes != null)
                                oSupportedChannels.Add(oChildNd.ChildNodes.Count + " DO");
                            break;

                    }
                }
            } // Everything from HW File Read

            // Protocols are not read from the XML; the template gets the single entry "Unknown".
            oSupporteProtocols.Add("Unknown");
            // Create DeviceTemplate Object
            DevTemplate = new DeviceTemplate(DeviceName, sCategory, sDescriptiion, oSupportedFWVersions, oSupportedChannels, oSupporteProtocols);
        
            return DevTemplate;
        }

        /// <override></override>
        public override IServices ParseServices(ITypeBuilder typeBuilder, String DeviceName, String sFWVersion, XmlDocument doc)
        {
            // ParseServices reads the children of FWVersion/<version>/Treatments/Services. Each
            // non-comment child is one service: its element name picks the kind, and its own
            // children supply the settings.
            XmlElement hWRootEl;
            XmlNode oTypeNd;
            IService oServiceObj = null;
            List<IService> oServiceLst = null;
            String sName = null;
            // These fields are reset for each service. A service missing an element, such as
            // Parameters, gets the default value.
            Int16 iDefPriority = 0;
            Boolean hasDestinations = false;
            String sDefMessage = null;

            IParameters parameters = null;

            hWRootEl = (XmlElement)doc.DocumentElement;
            oTypeNd = hWRootEl.SelectSingleNode(
                String.Format(@"{0}{1}{2}{3}{4}{5}{6}", XML_ELEM_DEV_FW_VERSION, @"/", sFWVersion, @"/", XML_ELEM_TREATMENTS, @"/", XML_ELEM_SERVICES));

            // When the Services element is missing, the list stays null and is passed to the
            // Services constructor as null rather than as an empty list.
            if (oTypeNd != null)
            {
                oServiceLst = new List<IService>();

                foreach (XmlNode oNd in oTypeNd)
                {
                    oServiceObj = null;
                    iDefPriority = 0;
                    hasDestinations = false;
                    sDefMessage = null;
                    parameters = null;

                    if (oNd.NodeType != XmlNodeType.Comment)
                    {
                        // Child names outside the switch are ignored. A known element that is
                        // present but empty throws, since its FirstChild is null.
                        foreach (XmlNode oChldNd in oNd.ChildNodes)
                        {
                            switch (oChldNd.Name)
                            {
                                case XML_ELEM_TREATS_NAME:
                                    sName = oChldNd.FirstChild.Value;
                                    break;
                                case XML_ELEM_TREATS_HAS_DESTINATIONS:
                                    hasDestinations = BaseConverter.StringToBool(oChldNd.FirstChild.Value);
                                    break;
                                case XML_ELEM_TREATS_DEFAULT_PRIORITY:
                                    // DefaultPriority must parse as an Int16, e.g. "3" gives 3;
                                    // text such as "high" throws FormatException.
                                    iDefPriority = Int16.Parse(oChldNd.FirstChild.Value);
                                    break;
                                case XML_ELEM_TREATS_DEFAULT_MESSAGE:
                                    sDefMessage = oChldNd.FirstChild.Value;
                                    break;
                                case XML_ELEM_PARAMETERS:
                                    // A new ParameterBuilder is made for each Parameters element,
                                    // with true as the second argument, as everywhere else in this
                                    // class.
                                    var builder = new ParameterBuilder();
                                    parameters = builder.BuildParameters(oChldNd, true);
                                    break;
                            }
                        }

                        // Create Service
                        switch (Converter.GetServiceType(oNd.Name))
                        {
                            // Converter.GetServiceType maps the element name to one of five
                            // service classes, all built from the same five collected values.
                            case eServiceType.Sms:
                                oServiceObj = new SmsService(sName, iDefPriority, hasDestinations, sDefMessage, parameters);
                                break;
                            case eServiceType.Email:
                                oServiceObj = new MailService(sName, iDefPriority, hasDestinations, sDefMessage, parameters);
                                break;
                            case eServiceType.Fax:
                                oServiceObj = new FaxService(sName, iDefPriority, hasDestinations, sDefMessage, parameters);
                                break;
                            case eServiceType.Printer:
                                oServiceObj = new PrintService(sName, iDefPriority, hasDestinations, sDefMessage, parameters);
                                break;
                            case eServiceType.Web:
                                oServiceObj = new WebService(sName, iDefPriority, hasDestinations, sDefMessage, parameters);
                                break;
                        }

                        // Add To The Array
                        oServiceLst.Add(oServiceObj);
                    }
                }
            }
            return new Services.Services(oServiceLst);
        }

        /// <override></override>
        public override HWResources ParseHWResources(ITypeBuilder typeBuilder, String DeviceName, String sFWVersion, XmlDocument doc)
        {
            // ParseHWResources follows the ParseServices pattern under
            // FWVersion/<version>/HWResources, but each resource carries only a Name and
            // Parameters.
            XmlElement hWRootEl; // FW File
            XmlNode oTypeNd;
            HwResource oResourceObj = null;
            List<IHWResource> oResourceLst = null;
            String sName = null;

            ParameterBuilder builder;
            IParameters parameters = null;

            hWRootEl = (XmlElement)doc.DocumentElement;
            oTypeNd = hWRootEl.SelectSingleNode(
                String.Format(@"{0}{1}{2}{3}{4}", XML_ELEM_DEV_FW_VERSION, @"/", sFWVersion, @"/", XML_ELEM_HW_RESOURCES));

            // A missing HWResources element gives an HWResources built with a null list.
            if (oTypeNd != null)
            {
                oResourceLst = new List<IHWResource>();

                foreach (XmlNode oNd in oTypeNd)
                {
                    // Reset for each resource, so a resource without Name or Parameters gets null
                    // instead of the previous resource's value.
                    oResourceObj = null;
                    sName = null;
                    parameters = null;
                    if (oNd.NodeType != XmlNodeType.Comment)
                    {
                        foreach (XmlNode oChldNd in oNd.ChildNodes)
                        {
                            switch (oChldNd.Name)
                            {
                                case XML_ELEM_HW_RESOURCES_NAME:
                                    sName = oChldNd.FirstChild.Value;
                                    break;
                                case XML_ELEM_PARAMETERS:
                                    builder = new ParameterBuilder();
                                    parameters = builder.BuildParameters(oChldNd, true);
                                    break;
                            }
                        }

                        // Create Resource
                        switch (Converter.GetResourceType(oNd.Name))
                        {
                            // Only Modem and RS232 are built. Any other element name matches no
                            // case, and the null check below leaves it out of the list.
                            case eResourceType.Modem:
                                oResourceObj = new ModemResource(sName, parameters);
                                break;
                            case eResourceType.RS232:
                                oResourceObj = new RS232Resource(sName, parameters);
                                break;
                        }

                        // Add To The Array
                        if (oResourceObj != null)
                            oResourceLst.Add(oResourceObj);
                    }
                }
            }
            return new HWResources(oResourceLst);
        }

        /// <override></override>
        public override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INotificationTag> ParseNotificationTags(String sDeviceName, String sFWVersion, XmlDocument oFwDoc)
        {
            // Returns null, not an empty list, when
            // Device/FWVersion/<version>/Treatments/NotificationTags is absent. This path starts
            // at a root element named Device, while ParseServices and ParseHWResources search from
            // the document element.
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INotificationTag> oNotificationTags = null;
            XmlNode oFWNode = oFwDoc.SelectSingleNode(
                String.Format(@"{0}{1}{2}{3}{4}{5}{6}{7}{8}", @"Device", @"/", XML_ELEM_DEV_FW_VERSION, @"/", sFWVersion,
                              @"/", XML_ELEM_TREATMENTS, @"/", XML_ELEM_NOTIFICATIONTAG));

            if (oFWNode != null)
            {
                // Load Event Notificators
                oNotificationTags = new ReadOnlyList<INotificationTag>(
                    pParseEventNotificationTags(oFWNode as XmlElement));
            }

            return oNotificationTags;
        }

        /// <override></override>
        public override ITrendsConfig ParseTrendsConfig(String strDeviceName, String strFWVersion, XmlDocument oXmlDocument)
        {
            // Returns null when the version has no TrendsConfig. Otherwise each flag is true only
            // when its element's value equals "1", and "0" is passed to GetElementValue as the
            // fallback for a missing element.
            XmlElement oNode = oXmlDocument.SelectSingleNode(
                 @"Device/FWVersion/" + strFWVersion + "/TrendsConfig") as XmlElement;
            
            if (oNode == null)
                return null;
            
            // MaxNum must parse as an int, e.g. "32" gives 32 trends.
            int iMaxNumTrends = int.Parse(XmlUtility.GetElementValue(oNode, "MaxNum", "0"));
            bool circularBuffer = XmlUtility.GetElementValue(oNode, "CircularBuffer", "0") == "1";
            bool conditionsSupport = XmlUtility.GetElementValue(oNode, "ConditionsSupport", "0") == "1";
            bool sharedSamplePeriod = XmlUtility.GetElementValue(oNode, "SharedSamplePeriod", "0") == "1";
            
            // 
            // Parameters
            //
            var oParmBuilder = new ParameterBuilder();
            // TrendParameters may be absent; the possibly null node is still handed to
            // BuildParameters.
            XmlNode oParmNd = oNode.SelectSingleNode("TrendParameters");
            IParameters parameters = oParmBuilder.BuildParameters(oParmNd, true);

            // 
            // Event
            //
            var eventFactory = FactoryRepository.GetFactory<IEventFactory>();

            // TrendEvent is optional. When present, each States/State becomes one event state in
            // document order, built from its Name, its integer Value and its Parameters.
            XmlNode trendEventNode = oNode.SelectSingleNode("TrendEvent");
            ITrendEvent trendEvent = null;
            if (trendEventNode != null)
            {
                trendEvent = eventFactory.CreateTrendEvent();

                XmlNodeList xnList = trendEventNode.SelectNodes("States/State");
                foreach (XmlElement xn in xnList)
                {
                    // Each State must have Name and Value children; Convert.ToInt32 throws
                    // FormatException on non-numeric text such as "On".
                    string stateName = xn.SelectSingleNode("Name").InnerText;
                    string sValue = xn.SelectSingleNode("Value").InnerText;
                    int value = Convert.ToInt32(sValue);

                    oParmNd = xn.SelectSingleNode(XML_ELEM_PARAMETERS);
                    IParameters eventParameters = oParmBuilder.BuildParameters(oParmNd, true);
                    ITrendEventState eventState = eventFactory.CreateTrendEventState(value, stateName, eventParameters);
                    // If the trend event does not implement ILogicEventStatesManipulator, the
                    // as-cast yields null and AddState throws; the state cast throws
                    // InvalidCastException if the state is not an ILogicEventState.
                    ILogicEventStatesManipulator oStaMan = trendEvent as ILogicEventStatesManipulator;
                    oStaMan.AddState((ILogicEventState)eventState);
                }
            }

            // Create Trends Config and Return it
            return new TrendsConfig(iMaxNumTrends, circularBuffer, conditionsSupport, sharedSamplePeriod, parameters, trendEvent);
        }

        /// <override></override>
        public override IEventsConfig ParseEventsConfig(String strDeviceName, String strFWVersion, XmlDocument oXmlDocument)
        {
            // The EventsConfig node for the version, and its MaxNum and AckManagement children,
            // must exist, because they are dereferenced directly.
            XmlNode oNode = oXmlDocument.SelectSingleNode(
                String.Format(@"{0}{1}{2}{3}{4}{5}{6}", @"Device", @"/", XML_ELEM_DEV_FW_VERSION, @"/", strFWVersion, @"/", XML_ELEM_EVENTS_CONFIG));

            // MaxNum is read from InnerXml, so the element must contain only digits, e.g. "50"
            // gives 50.
            int iMaxNumEvents = Convert.ToInt32(oNode.SelectSingleNode("MaxNum").InnerXml);
            int iMaxNumEventsForDisplay  = 0;
            // MaxNumForDisplay is optional and leaves 0 when absent.
            if (oNode.SelectSingleNode("MaxNumForDisplay") != null)
            {
                iMaxNumEventsForDisplay = Convert.ToInt32(oNode.SelectSingleNode("MaxNumForDisplay").InnerXml);
            }
            // InnerXml is compared as-is, so only the exact text 1 enables acknowledgement; " 1 "
            // with spaces leaves it false.
            Boolean hasAck = oNode.SelectSingleNode("AckManagement").InnerXml == "1";

            var eventFactory = FactoryRepository.GetFactory<IEventFactory>();

            // Only the first SystemEvents/Event is read. Its states are built from Name and
            // integer Value, like the trend states but without parameters.
            XmlNode systemEventNode = oNode.SelectSingleNode("SystemEvents/Event");
            ILogicEvent systemEvent = null;

            if (systemEventNode != null)
            {
                systemEvent = eventFactory.CreateSystemEvent(null, false, true);

                XmlNodeList xnList = systemEventNode.SelectNodes("States/State");
                foreach (XmlElement xn in xnList)
                {
                    string stateName = xn.SelectSingleNode("Name").InnerText;
                    string sValue = xn.SelectSingleNode("Value").InnerText;
                    int value = Convert.ToInt32(sValue);
                    ILogicEventState oState = eventFactory.CreateLogicEventState(value, stateName);
                    ILogicEventStatesManipulator oStaMan = systemEvent as ILogicEventStatesManipulator;
                    oStaMan.AddState(oState);
                }
            }
            return new EventsConfig(iMaxNumEvents, iMaxNumEventsForDisplay, hasAck, systemEvent);
        }
        #endregion DeviceParser3 Overrides

        #endregion INSTANCE METHODS

        #region UTILITY METHODS
        #region DisplayParser overrides

        /// <override></override>
        protected override XmlNode pGetDisplaysNode(XmlNode oFwVersionNode, eFXDisplayMode eDisplayMode)
        {
            // Returns null for any display mode other than Local or Remote, and also when the
            // chosen Displays element is absent.
            XmlNode oNode = null;
            switch (eDisplayMode)
            {
                case eFXDisplayMode.Local:
                    oNode = oFwVersionNode.SelectSingleNode(XML_ELEM_DISPLAYS_LOCAL);
                    break;
                case eFXDisplayMode.Remote:
                    oNode = oFwVersionNode.SelectSingleNode(XML_ELEM_DISPLAYS_REMOTE);
                    break;
            }
            return oNode;
        }

        /// <override></override>
        protected override void pAddDisplayToDevice(XmlNode oListNode, IList<IDisplayTemplate> oDispList, eFXDisplayMode mode)
        {
            // Each child of the list names a display, and one DisplayTemplate is added per
            // FwVersions child. A display listing two firmware versions therefore adds two
            // templates that share name, EE size, DB version and mandatory flag.
            if (oListNode != null)
            {
                // DB version
                string dbVersion = ((XmlElement)oListNode).GetAttribute("DBVersion");

                // DBVersion is read once from the list element, as an empty string when missing,
                // and shared by every template below. The foreach casts each child to XmlElement,
                // so every child must be an element.
                foreach (XmlElement xe in oListNode.ChildNodes)
                {
                    // Display name
                    string name = xe.Name;

                    // Check for rules node (rules applied)
                    bool mandatory = false;
                    // Presence alone counts: Mandatory="false" still sets mandatory to true.
                    if (xe.HasAttribute("Mandatory"))
                    {
                        mandatory = true;
                    }

                    // EE Size
                    XmlNode overrideNode = xe.SelectSingleNode("Override/Layout");
                    // eeSize stays Int32.MaxValue unless Override/Layout/EESize exists; for
                    // example, <EESize>512</EESize> gives 512.
                    int eeSize = Int32.MaxValue;
                    if (overrideNode != null)
                    {
                        XmlNode eeSizeNode = overrideNode.SelectSingleNode("EESize");
                        if (eeSizeNode != null)
                        {
                            eeSize = Int32.Parse(eeSizeNode.InnerText);
                        }
                    }

                    // ALL fw versions for device
                    XmlNode fwVerNode = xe.SelectSingleNode("FwVersions");
                    // Each display must contain FwVersions. Each child's Id attribute becomes the
                    // template's version id, empty when the attribute is absent.
                    foreach (XmlElement xeFwVer in fwVerNode.ChildNodes)
                    {
                        // FW version Id
                        string id = xeFwVer.GetAttribute("Id");

                        // Event history support
                        bool eventHistorySupport = true;
                        // As with Mandatory, the mere presence of DisableEventHistory or
                        // DisableModemSupport turns that support off, whatever the attribute
                        // value.
                        if (xeFwVer.HasAttribute("DisableEventHistory"))
                        {
                            eventHistorySupport = false;
                        }

                        // Modem support
                        bool modemSupport = true;
                        if (xeFwVer.HasAttribute("DisableModemSupport"))
                        {
                            modemSupport = false;
                        }

                        // New Display Template
                        var dispTemplate = new DisplayTemplate(name, id, mode, eventHistorySupport, modemSupport, eeSize, dbVersion, mandatory);
                        oDispList.Add(dispTemplate);

                    }
                }
            }
        }

        #endregion DisplayParser overrides
        // Channels
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> pBuildChannels(XmlElement oRootEl)
        {
            // The list holds analog inputs, then analog outputs, digital inputs and digital
            // outputs, each kind in document order.
            var oChannels = new List<IChannel>();

            pAddChannels(oRootEl, oChannels, eChannelDirection.Input, eChannelType.Analog, XML_ELEM_DEV_AI_CHANNEL, XML_ELEM_DEV_AI_SETUP);
            pAddChannels(oRootEl, oChannels, eChannelDirection.Output, eChannelType.Analog, XML_ELEM_DEV_AO_CHANNEL, XML_ELEM_DEV_AO_SETUP);
            // The digital kinds pass an empty setup name, so their channels get an empty external
            // device list.
            pAddChannels(oRootEl, oChannels, eChannelDirection.Input, eChannelType.Digital, XML_ELEM_DEV_DI_CHANNEL, string.Empty);
            pAddChannels(oRootEl, oChannels, eChannelDirection.Output, eChannelType.Digital, XML_ELEM_DEV_DO_CHANNEL, string.Empty);

            return new ReadOnlyList<IChannel>(oChannels);
        }

        // Channels
        private void pAddChannels(XmlElement oRootEl, List<IChannel> oChannels, eChannelDirection oDirection,
            eChannelType oChannelType, string channelNodeName, string setupNodeName)
        {
            // settings
            String strGroup;
            // pAddChannels first collects external device types from the setup element. It then
            // creates one Channel for each element child of the channel element, and every one of
            // them receives the same external device list.
            Int16 iNum;
            // An element without a PinNumber attribute gets pin 0.
            Int16 iPinNumber = 0;
            IExternalDeviceType oDevice;
            List<IExternalDeviceType> oExternalDevices = new List<IExternalDeviceType>();
            // The platform repository is cast to ExternalDeviceRepository, so it must be that
            // concrete type or the cast throws InvalidCastException.
            var oDevicesRepository = FXPlatform.GetInstance().ExternalDeviceRepository;

            // channels
            Channel oChannel;

            // node to parse for setups
            XmlNode oSetupsNd = null;

            // Load the activated external devices for inputs ////////////////////////////////////////////
            {
                if (!string.IsNullOrEmpty(setupNodeName))
                    oSetupsNd = oRootEl.SelectSingleNode(setupNodeName);
					
                if (oSetupsNd != null)
                {
                    foreach (XmlNode oChildNd in oSetupsNd.ChildNodes)
                        if (oChildNd.NodeType == XmlNodeType.Element)
                        {
                            // Each setup child's first-child text is an integer type ID, looked up
                            // for this channel direction. IDs with no match are dropped without
                            // error.
                            Int32 iTypeID = Convert.ToInt32(oChildNd.FirstChild.Value);
                            oDevice = ((ExternalDeviceRepository)oDevicesRepository).GetExternalDeviceTypeByFwId(oDirection, iTypeID);
                            if (oDevice != null)
                                oExternalDevices.Add(oDevice);
                        }
                }
            }

            XmlNode oTypeNd = oRootEl.SelectSingleNode(channelNodeName);

            // A missing channel element adds no channels; the setup lookup above has already run
            // by then.
            if (oTypeNd == null)
                return;


            foreach (XmlNode oNd in oTypeNd.ChildNodes)
            {
                if (oNd.NodeType == XmlNodeType.Element)
                {
                    // get infomration from XML
                    strGroup = oNd.Name;
                    // Reset for each element, so an element without PinNumber gets 0, not the
                    // previous channel's pin.
                    iPinNumber = 0;

                    // For "4:A;B" the channel number is 4; channels use only the part before the
                    // colon and ignore the signal types.
                    iNum = pGetNumChannel(oNd.FirstChild.Value);

                    foreach (XmlAttribute oAtt in oNd.Attributes)
                    {
                        switch (oAtt.Name)
                        {
                            case XML_ATT_DEV_PIN_NUMBER:
                                iPinNumber = Int16.Parse(oAtt.Value);
                                break;
                        }
                    }
                    // Every channel gets 0 as its first value and eCircuitType.RESERVED. All
                    // channels of this kind receive the same oExternalDevices list instance.
                    oChannel = new Channel(0, strGroup, oDirection, iNum, oChannelType,
                                           eCircuitType.RESERVED, iPinNumber,oExternalDevices);
                    oChannels.Add(oChannel);
                }
            }
        }

        // Load Ports Information
        private void pBuildPorts(List<HWPort> oHWPorts, XmlElement oPortEl, eChannelType ePortType, eDirection eDirection)
        {
            // pBuildPorts turns each element child of one channel element into an HWPort with the
            // given kind and direction, appending to the caller's list.
            Int16 iNum = 0;
            String strGrp;
            // As in pAddChannels, a child without a PinNumber attribute gets pin 0.
            Int16 iPinNumber = 0;
            IEnumerable<String> oSignalTypes = null;
            HWPort oPort;

            foreach (XmlNode oChildNd in oPortEl.ChildNodes)
            {
                if (oChildNd.NodeType == XmlNodeType.Element)
                {

                    // Get Channel Name & Number , Loading Types
                    strGrp = oChildNd.Name;
                    iPinNumber = 0;
                    iNum = pGetNumChannel(oChildNd.FirstChild.Value);
                    // For "4:A;B" the port gets number 4 and signal types "A" and "B". For "4" no
                    // colon is found, so Right is asked for zero characters.
                    oSignalTypes = pGetSignalTypeIDs(oChildNd.FirstChild.Value);

                    foreach (XmlAttribute oAtt in oChildNd.Attributes)
                    {
                        switch (oAtt.Name)
                        {
                            case XML_ATT_DEV_USER_NAME:
                                break;
                            case XML_ATT_DEV_PIN_NUMBER:
                                // PinNumber must parse as an Int16, and an element without it
                                // keeps pin 0.
                                iPinNumber = Int16.Parse(oAtt.Value);
                                break;
                        }
                    }

                    // Create HW Port
                    oPort = new HWPort(strGrp, eDirection, iNum, iPinNumber, ePortType, oSignalTypes);
                    oHWPorts.Add(oPort);
                }
            }
        }

        // Load Tags
        internal List<INotificationTag> pParseEventNotificationTags(XmlElement notificationTags)
        {
            // Notificator
            XmlNode oNd;
            // pParseEventNotificationTags makes each non-comment child of the NotificationTags
            // element into one tag, built from its FW_Name, Tool_Name and Description children.
            var oTag = default(INotificationTag);
            var tags = new List<INotificationTag>();
            var tagFwName = default(String);
            var tagToolName = default(String);
            var tagDescription = default(String);

            // Channel Array Walkthrough
            oNd = notificationTags;
            // A null element gives an empty list, not null.
            if (oNd != null)
            {
                foreach (XmlNode oNd1 in oNd)
                {
                    if (oNd1.NodeType != XmlNodeType.Comment)
                    {
                        foreach (XmlNode oNd2 in oNd1.ChildNodes)
                        {
                            switch (oNd2.Name)
                            {
                                case XML_ELEM_TAG_FW_NAME:
                                    // An empty FW_Name yields an empty string, while an empty
                                    // Tool_Name or Description throws because FirstChild is null.
                                    tagFwName = "";
                                    if (oNd2.FirstChild == null) break;
                                    tagFwName = oNd2.FirstChild.Value;
                                    break;
                                case XML_ELEM_TAG_TOOL_NAME:
                                    tagToolName = oNd2.FirstChild.Value;
                                    break;
                                case XML_ELEM_TAG_DESCRIPTION:
                                    tagDescription = oNd2.FirstChild.Value;
                                    break;
                            }
                        }

                        // --------------------------------------------------
                        // Factory
                        // --------------------------------------------------
                        var eventFactory = FactoryRepository.GetFactory<IEventFactory>();
                        // The factory is fetched from FactoryRepository for each tag, and the tag
                        // takes the three values held in the variables at this point.
                        oTag = eventFactory.CreateNotificationTag(tagFwName, tagToolName, tagDescription);

                        // Adding Channel
                        tags.Add(oTag);
                    }
                }
            }
            return tags;
        }

        private IEnumerable<String> pGetSignalTypeIDs(String sChannelValue)
        {
            List<String> oSignalTypeIDs = new List<String>();

            oSignalTypeIDs = new List<String>();
            // Takes the part after the number and colon. For "4:A;B", pGetChannelLen gives 2, and
            // with a length of 6, Right is asked for the last 4 characters.
            String sSignal = StringConverter.Right(sChannelValue, sChannelValue.Length - pGetChannelLen(sChannelValue));

            if (sSignal.Length > 0)
            {
                // Split keeps empty entries, so "4:A;;B" yields "A", "" and "B", and a trailing
                // semicolon yields a final empty ID.
                String[] sArray = sSignal.Split(';');
                for (int i = 0; i <= sArray.GetUpperBound(0); i++)
                {
                    oSignalTypeIDs.Add(sArray[i]);
                }
            }

            return oSignalTypeIDs;
        }

        private Int16 pGetNumChannel(String sChannelValue)
        {
            int iPos;
            // The colon counts only after index 0. For "12:A", iPos is 2 and LSet gets the length
            // of "12". Text starting with a colon, such as ":A", falls to the else branch, where
            // Int16.Parse throws FormatException.
            iPos = sChannelValue.IndexOf(NUM_CHANNEL_DELIM);
            if (iPos > 0)
                return Int16.Parse(StringConverter.LSet(sChannelValue, iPos));
            else
                return Int16.Parse(sChannelValue);
        }

        private int pGetChannelLen(String sChannelValue)
        {
            // Returns the length of the number plus the colon, e.g. 3 for "12:A". Without a colon
            // after index 0 it returns the whole length, which leaves no remainder for signal
            // types.
            if (sChannelValue.IndexOf(NUM_CHANNEL_DELIM) > 0)
                return sChannelValue.IndexOf(NUM_CHANNEL_DELIM) + 1;

            return sChannelValue.Length;
        }
        #endregion UTILITY METHODS
    }
}
