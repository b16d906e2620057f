/*
 * Builds device objects and device templates from two XML documents. The hardware document's root
 * carries family attributes, Products and ProgrammableFWVersions, and the firmware document holds
 * ProgrammableFWVersion elements keyed by ID. Parse finds the firmware version node first, because
 * each hardware channel is matched by its ID against FWChannel entries in that node to resolve its
 * external device types through the repository. ParseTemplate instead walks each programmable
 * firmware version listed in the hardware file and sums the channels into readable resource
 * strings. Display templates are read from the firmware version node for each display mode, and
 * the service, hardware-resource, notification, trend and event parsers return null.
 */
using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using JALBERIO.FX.Devices.Services;
using JALBERIO.FX.Devices.Factories;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Types;
using JALBERIO.Common.Services;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Resources;
using JALBERIO.FX.Devices;
using JALBERIO.FX.Devices.ExternalDevices;
using JALBERIO.Common.Events;
using JALBERIO.Common.Trends;

namespace JALBERIO.FX.Devices.Parsers
{
    using JALBERIO.Utilities.Collections.Generics;

    /// <summary>
    /// Parser for one hardware/firmware XML layout; the protected display hooks below override
    /// base-class members that select and read the display nodes of a firmware version.
    /// </summary>
    public class DeviceParser6 : DeviceParser
    {

        #region Constants

        // device
        private const string XML_FAMILY = "Family";
        // device
        private const string XML_FAMILYID = "FamilyID";
        // device
        private const string XML_MODEL = "Model";
        // device
        private const string XML_OLDMODEL = "OldModel";

        // product node
        private const string XML_PRODUCTS_NODE = "Products";
        // product node
        private const string XML_PRODUCT_NODE = "Product";
        // product node attribute
        private const string XML_PRODUCT_CODE = "Code";

        // product channels node
        private const string XML_PRODUCT_CHANNELS = "Channels";
        // product channel node
        private const string XML_PRODUCT_CHANNEL = "Channel";
        // Channel node data attributes
        private const string XML_PRODUCT_CHANNEL_ID = "ID";
        private const string XML_PRODUCT_CHANNEL_NUM = "ChannelNum";
        private const string XML_PRODUCT_CHANNEL_DESCRIPTION = "Description";
        private const string XML_PRODUCT_CHANNEL_DIRECTION = "Direction";
        private const string XML_PRODUCT_CHANNEL_TYPE = "Type";
        private const string XML_PRODUCT_CHANNEL_PIN = "PinNumber";
        /// <summary>
        /// CircuitType may hold a comma-separated list such as "R,HPR"; ParseTemplate splits it,
        /// while ParseChannels passes the raw string to Channel.GetCircuitType.
        /// </summary>
        private const string XML_PRODUCT_CHANNEL_CIRCUIT = "CircuitType";

        // programmable fw  node
        private const string XML_PROGVERSIONS_NODE = "ProgrammableFWVersions";
        // programmable fw  node
        private const string XML_PROGVERSION_NODE = "ProgrammableFWVersion";
        // programmable fw  node attribute
        private const string XML_PROGVERSION_ID = "ID";

        // major fw node
        private const string XML_FW_MAJORVERSIONS = "MajorFWVersions";
        // major fw node
        private const string XML_FW_MAJORVERSION = "MajorFWVersion";
        // major fw  node attribute
        private const string XML_FW_MAJORVERSION_ID = "ID";

        // channels node
        private const string XML_FW_CHANNELS = "FWChannels";
        // channel node
        private const string XML_FW_CHANNEL = "FWChannel";
        // channel node attribute
        private const string XML_FW_CHANNEL_ID = "ID";

        // external device types nodes
        private const string XML_FW_EXTERNALDEVICETYPES = "SupportedExternalDeviceTypes";
        // external device types nodes
        private const string XML_FW_EXTERNALDEVICETYPE = "ExternalDeviceTypes";
        // external device types node attribute
        private const string XML_FW_EXTERNALDEVICETYPE_TYPE = "Type";
        // external device types node attribute
        private const string XML_FW_EXTERNALDEVICETYPE_DIRECTION = "Direction";
        // external device ids node attribute
        private const string XML_FW_EXTERNALDEVICETYPE_IDs = "ExternalDeviceTypesIDs";
        #endregion


        public DeviceParser6(DeviceBuilder builder)
            : base(builder)
        {
        }

        #region "Device"

        /// <summary>
        /// Produces a single device for the firmware version sFWVersion, where the firmware
        /// document must contain a ProgrammableFWVersion whose ID equals sFWVersion.
        /// </summary>
        public override Device Parse(string sDeviceName, string sFWVersion,
                                      XmlDocument hWDoc, XmlDocument fWDoc)
        {
            Device oDevice;
            XmlElement hwElem = hWDoc.DocumentElement;
            // Looked up before the channels are parsed, because each channel's external device
            // types come from FWChannel entries under this node.
            XmlNode fwNode = pGetFirmwareNode(fWDoc, sFWVersion);

            string familyId = hwElem.GetAttribute(XML_FAMILYID);
            string familyName = hwElem.GetAttribute(XML_FAMILY);
            hwElem.GetAttribute(XML_MODEL);
            hwElem.GetAttribute(XML_OLDMODEL);
            // Channels live under Products/Channels of the hardware root, so Product elements and
            // their codes play no part in building a device.
            XmlNode channelsNode = hwElem.SelectSingleNode("Products/Channels");
            IReadOnlyList<IChannel> channels = ParseChannels(channelsNode, fWDoc, fwNode);

            // The device type and the IOM and virtual flags are all derived from the device name
            // alone, not from the XML.
            eDeviceType deviceType = pRetriveDeviceType(sDeviceName);
            bool isIOMDevice = pIsIOMDevice(sDeviceName);
            bool isVirtualDevice = pIsVirtualDevice(sDeviceName);

            // A master device gets its own class with extra constructor arguments, all zeroed or
            // null here; any other type becomes a plain Device that also carries the IOM flag.
            if (deviceType == eDeviceType.MasterDevice)
            {
                oDevice = new MasterDevice(sDeviceName, sFWVersion, familyName, isVirtualDevice, null, null, "", familyId, 0, null, 0, 0, null, 0, channels, false, 0,0,0,0);
            }
            else
            {
                oDevice = new Device(sDeviceName, sFWVersion, deviceType,
                                        familyName, isIOMDevice, isVirtualDevice, null, null, "", 
                                        familyId, 0, null, 0, 0, null, 0, channels, false);
            }
            // Displays are attached after construction because the call receives the finished
            // device together with the firmware version node.
            AddDisplaysToDevice(fwNode, oDevice);

            return oDevice;
        }

        #endregion



        #region "Devicetemplate"

        /// <summary>
        /// Describes a device across every firmware version the hardware file lists, with product
        /// codes, firmware/major-version pairs and readable channel-resource strings, instead of
        /// building channel objects.
        /// </summary>
        public override DeviceTemplate ParseTemplate(string sDeviceName, XmlDocument hWDoc, XmlDocument fWDoc)
        {
            DeviceTemplate oDevTempl;
            List<string> partNumberList = new List<string>();
            List<string> resourceList = new List<string>();
            XmlElement hwElem = hWDoc.DocumentElement;

            hwElem.GetAttribute(XML_FAMILYID);
            string familyName = hwElem.GetAttribute(XML_FAMILY);
            hwElem.GetAttribute(XML_MODEL);
            hwElem.GetAttribute(XML_OLDMODEL);

            XmlNode channelsNode = hwElem.SelectSingleNode("Products");

            // Only children named Product contribute a Code attribute; the collected codes become
            // the template's part numbers in document order.
            foreach (XmlElement node in channelsNode.ChildNodes)
            {       // <Product>
                if (node.Name == "Product")
                {   // <Code>
                    string code = node.GetAttribute("Code");
                    partNumberList.Add(code);
                }
            }

            // Create FW list
            List<IFwVersion> fwVerList = new List<IFwVersion>();
            XmlNode protFwVersionNode = hwElem.SelectSingleNode(XML_PROGVERSIONS_NODE);
            // Each programmable firmware ID in the hardware file must also exist in the firmware
            // document, since its node is queried directly for MajorFWVersions.
            foreach (XmlNode fwVerItem in protFwVersionNode.ChildNodes)
            {
                if (fwVerItem.NodeType == XmlNodeType.Comment) continue;
                XmlElement fwVerNode = (XmlElement)fwVerItem;

                string fwVer = fwVerNode.GetAttribute("ID");
                XmlNode fwNode = pGetFirmwareNode(fWDoc, fwVer);
                XmlNode majorFwListNode = fwNode.SelectSingleNode(XML_FW_MAJORVERSIONS);
                string sMajorFwList = "";
                foreach (XmlElement majorFwNode in majorFwListNode.ChildNodes)
                {
                    // Major version IDs are joined with a trailing space after each, so majors 1
                    // and 2 give "1 2 ".
                    sMajorFwList += majorFwNode.GetAttribute(XML_FW_MAJORVERSION_ID) + " ";
                }
                fwVerList.Add(new FwVersion(fwVer, sMajorFwList));
            }

            // Channels for the template are the Channels child of Products, the same elements
            // Parse reads through the path Products/Channels.
            XmlNode chansNode = channelsNode.SelectSingleNode(XML_PRODUCT_CHANNELS);

            int aiCount = 0;
            int aoCount = 0;
            int diCount = 0;
            int doCount = 0;
            int switchesCount = 0;
            int countersCount = 0;
            int triacsCount = 0;
            int relaysCount = 0;
            int hpRelaysCount = 0;
            int irRelaysCount = 0;
            int fsRelaysCount = 0;
            foreach (XmlNode o_Item in chansNode.ChildNodes)
            {
                if (o_Item.NodeType == XmlNodeType.Comment) continue;
                XmlElement chanNode = (XmlElement)o_Item;
                string sChDir = chanNode.GetAttribute("Direction");
                string sChType = chanNode.GetAttribute("Type");
                string sChCircuitType = chanNode.GetAttribute(XML_PRODUCT_CHANNEL_CIRCUIT);

                // Type "A" counts as analog, and any other type, including an empty one, counts as
                // digital; direction "I" is input and any other value is output.
                if (sChType == "A")
                {
                    if (sChDir == "I")
                    {
                        aiCount++;
                    }
                    else
                    {
                        aoCount++;
                    }
                }
                else
                {
                    // Check the Circuit Type for the Digital channels template
                    if (!string.IsNullOrEmpty(sChCircuitType))
                    {
                        // A digital channel adds one to each circuit kind it names, so "R,HPR"
                        // raises both the relay and high-priority relay tallies yet only one DI or
                        // DO count; names not listed in the switch are ignored.
                        string[] circuitTypes = sChCircuitType.Split(',');
                        foreach (string circuitType in circuitTypes)
                        {
                            switch (circuitType)
                            {
                                case "Switch":
                                    switchesCount++;
                                    break;
                                case "Counter":
                                    countersCount++;
                                    break;
                                case "T":
                                    triacsCount++;
                                    break;
                                case "R":
                                    relaysCount++;
                                    break;
                                case "HPR":
                                    hpRelaysCount++;
                                    break;
                                case "IR":
                                    irRelaysCount++;
                                    break;
                                case "FSR":
                                    fsRelaysCount++;
                                    break;
                            }
                        }
                    }

                    if (sChDir == "I")
                    {
                        diCount++;
                    }
                    else
                    {
                        doCount++;
                    }
                }
            }

            // Each of the four totals is appended, including when it is zero, so a board with no
            // analog inputs still lists "0 AI".
            if (aiCount >= 0)
            {
                resourceList.Add(aiCount + " AI");
            }
            if (aoCount >= 0)
            {
                resourceList.Add(aoCount + " AO");
            }
            if (diCount >= 0)
            {
                // Counter and switch tallies are appended inside brackets when non-zero; 2 inputs
                // with 1 counter give "2 DI (  Counters: 1 )", and with neither the result is "0
                // DI ( )".
                string strResName = diCount + " DI ( ";
                if (countersCount > 0)
                {
                    strResName = strResName + " Counters: " + countersCount + " ";
                }
                if (switchesCount > 0)
                {
                    strResName = strResName + " Switches:" + switchesCount + " ";
                }
                strResName = strResName + ")";
                resourceList.Add(strResName);
            }
            if (doCount >= 0)
            {
                // Output sub-tallies follow the fixed order triacs, relays, high-priority,
                // interlocked, fail-safe, each added only when above zero.
                string strResName = doCount + " DO ( ";
                if (triacsCount > 0)
                {
                    strResName = strResName + " Triacs: " + triacsCount + " ";
                }
                if (relaysCount > 0)
                {
                    strResName = strResName + " Relays:" + relaysCount + " ";
                }
                if (hpRelaysCount > 0)
                {
                    strResName = strResName + " High Priority Relays:" + hpRelaysCount + " ";
                }
                if (irRelaysCount > 0)
                {
                    strResName = strResName + " Interlocked Relays:" + irRelaysCount + " ";
                }
                if (fsRelaysCount > 0)
                {
                    strResName = strResName + " Fail Safe Relays:" + fsRelaysCount + " ";
                }
                strResName = strResName + ")";
                resourceList.Add(strResName);
            }

            // The template's third argument is always an empty string here.
            oDevTempl = new DeviceTemplate(sDeviceName, familyName, "", fwVerList, resourceList, partNumberList);

            return oDevTempl;
        }



        #endregion


        /// <summary>
        /// Parse all the services and their descpritions for a device
        /// </summary>
        /// <param name="typeBuilder">The TypeBuilder</param>
        /// <param name="DeviceName">The device name</param>
        /// <param name="sFWVersion">Device firmware version</param>
        /// <param name="doc">Xml document</param>
        /// <returns>An array with parsed sevices</returns>
        public override IServices ParseServices(ITypeBuilder typeBuilder, string DeviceName, string sFWVersion, XmlDocument doc)
        {
            // Returns null, so callers get no service list from this parser.
            return null;
        }


        public override HWResources ParseHWResources(ITypeBuilder typeBuilder, string DeviceName, string sFWVersion, XmlDocument doc)
        {
            return null;
        }

        public override IReadOnlyList<INotificationTag> ParseNotificationTags(string sDeviceName, string sFWVersion, XmlDocument oFwDoc)
        {
            return null;
        }

        #region "ParseChannel"
        /// <summary>
        /// Turns each non-comment child of the Channels node into a Channel, keeping document
        /// order; ID and ChannelNum must parse as integers.
        /// </summary>
        private IReadOnlyList<IChannel> ParseChannels(XmlNode oChannelsNode, XmlDocument oFwDoc, XmlNode oFwNode)
        {
            List<IChannel> oChannelsList = new List<IChannel>();
            foreach (XmlNode o_Item in oChannelsNode.ChildNodes)
            {
                if (o_Item.NodeType == XmlNodeType.Comment) continue;
                XmlElement oChannelNode = (XmlElement)o_Item;
                int id = int.Parse(oChannelNode.GetAttribute(XML_PRODUCT_CHANNEL_ID));
                int num = int.Parse(oChannelNode.GetAttribute(XML_PRODUCT_CHANNEL_NUM));
                // PinNumber is passed to XmlUtility.GetDefaultValue with "0" as the default before
                // it is parsed.
                int pin = int.Parse(XmlUtility.GetDefaultValue(oChannelNode.GetAttribute(XML_PRODUCT_CHANNEL_PIN), "0"));
                string dirStr = oChannelNode.GetAttribute(XML_PRODUCT_CHANNEL_DIRECTION);
                string description = oChannelNode.GetAttribute(XML_PRODUCT_CHANNEL_DESCRIPTION);
                string typeStr = oChannelNode.GetAttribute(XML_PRODUCT_CHANNEL_TYPE);
                string circuitStr = oChannelNode.GetAttribute(XML_PRODUCT_CHANNEL_CIRCUIT);

                eChannelDirection dir = Channel.GetChannelDirection(dirStr);
                eChannelType type = Channel.GetChannelType(typeStr);
                eCircuitType circuit = Channel.GetCircuitType(circuitStr);
                // The channel ID is the key that links this hardware channel to its FWChannel
                // entry in the firmware version node.
                IReadOnlyList<IExternalDeviceType> externalDevices = pGetExternalDeviceTypes(dir, type, id, oFwDoc, oFwNode);

                oChannelsList.Add(new Channel(id, description, dir, num, type, circuit, pin, externalDevices));
            }
            // The list is wrapped read-only so the device's channels cannot be added to through
            // the returned interface.
            return new ReadOnlyList<IChannel>(oChannelsList);
        }
        #endregion


        private XmlNode pGetFirmwareNode(XmlDocument fWDoc, string sCode)
        {
            // The query ProgrammableFWVersions/ProgrammableFWVersion[@ID='code'] runs from the
            // document node, so ProgrammableFWVersions must be the firmware document's root; with
            // no match the result is null.
            string query = XML_PROGVERSIONS_NODE + "/" + XML_PROGVERSION_NODE + "[@ID='" + sCode + "']";
            XmlNode node = fWDoc.SelectSingleNode(query);
            return node;
        }

        /// <summary>
        /// Resolves the external device types allowed on one channel: a per-channel ID list takes
        /// priority, else a list shared by every channel with the same type and direction.
        /// </summary>
        private IReadOnlyList<IExternalDeviceType> pGetExternalDeviceTypes(eChannelDirection oDirection
            , eChannelType oType, int chId, XmlDocument oFwDoc, XmlNode oFwNode)
        {
            List<IExternalDeviceType> list = new List<IExternalDeviceType>();

            // Direction and type are turned back into the single letters used in the firmware XML;
            // an unmatched direction becomes "U" and an unmatched type an empty string.
            string strDirection = "U";
            if (oDirection == eChannelDirection.Input)
                strDirection = "I";
            else if (oDirection == eChannelDirection.Output)
                strDirection = "O";

            string strType = "";
            if (oType == eChannelType.Analog)
                strType = "A";
            else if (oType == eChannelType.Digital)
                strType = "D";

            // The per-channel entry is FWChannels/FWChannel with ID equal to the channel's ID,
            // searched inside the chosen firmware version node.
            string sQuery = XML_FW_CHANNELS + "/" + XML_FW_CHANNEL + "[@" + XML_FW_CHANNEL_ID + "='" + chId + "']";
            XmlElement chans = (XmlElement)oFwNode.SelectSingleNode(sQuery);

            string ids = chans.GetAttribute(XML_FW_EXTERNALDEVICETYPE_IDs);
            // When the channel has no ExternalDeviceTypesIDs value, the shared
            // SupportedExternalDeviceTypes list under the firmware document root is matched on
            // type and direction, e.g. Type='D' and Direction='O' for a digital output.
            if (string.IsNullOrEmpty(ids))
            {
                sQuery = XML_PROGVERSIONS_NODE + "/" + XML_FW_EXTERNALDEVICETYPES + "/" + XML_FW_EXTERNALDEVICETYPE +
                                         "[@" + XML_FW_EXTERNALDEVICETYPE_TYPE + "='" + strType +
                                         "' and @" + XML_FW_EXTERNALDEVICETYPE_DIRECTION + "='" + strDirection + "']";
                chans = (XmlElement)oFwDoc.SelectSingleNode(sQuery);
                ids = chans.GetAttribute(XML_FW_EXTERNALDEVICETYPE_IDs);
            }

            // IDs are comma-separated integers, so "3,7" yields two entries, resolved in that
            // order through the ExternalDeviceRepository instance.
            string[] idsArray = ids.Split(',');
            IExternalDeviceRepository rep = ExternalDeviceRepository.GetInstance();

            foreach (string id in idsArray)
            {
                list.Add(rep.GetExternalDeviceType(int.Parse(id)));
            }

            return new ReadOnlyList<IExternalDeviceType>(list);
        }

        #region "Displays"

        /// <summary>
        /// Get the appropriate node from a FW version node given the disaply mode
        /// </summary>
        /// <param name="oFwVersionNode">The node to get the display node from</param>
        /// <param name="eDisplayMode">The display mode type (local or remote)</param>
        protected override XmlNode pGetDisplaysNode(XmlNode oFwVersionNode, eFXDisplayMode eDisplayMode)
        {
            XmlNode oListNode = null;
            // Only Local and Remote select a node; any other mode leaves the result null.
            switch (eDisplayMode)
            {
                case eFXDisplayMode.Local:
                    oListNode = (XmlNode)oFwVersionNode.SelectSingleNode("Displays/Display[@Type='Local']");
                    break;
                case eFXDisplayMode.Remote:
                    oListNode = (XmlNode)oFwVersionNode.SelectSingleNode("Displays/Display[@Type='Remote']");
                    break;
            }
            return oListNode;
        }

        /// <summary>
        /// Add a device display to the display list
        /// </summary>
        /// <param name="oListNode">The longText node</param>
        /// <param name="oDispList">the display list </param>
        /// <param name="mode">the display mode (local or remote)</param>
        protected override void pAddDisplayToDevice(XmlNode oListNode, IList<IDisplayTemplate> oDispList, eFXDisplayMode mode)
        {
            // Loop all displays
            if (oListNode != null)
            {
                // DBVersion is read once from the Display node and shared by every template built
                // from its children.
                string dBVersion = ((XmlElement)oListNode).GetAttribute("DBVersion");

                foreach (XmlElement oListItem in oListNode.ChildNodes)
                {
                    // Each child element is one display, and its element name is used as the
                    // display type.
                    string strDispType = oListItem.Name;
                    bool bYesNo = false;
                    // Mandatory is true whenever the attribute is present, whatever its value.
                    if (oListItem.HasAttribute("Mandatory"))
                    {
                        bYesNo = true;
                    }

                    // When the EESize is not present then 
                    // the display is not saved in ee.
                    // If present is taken.
                    XmlNode oExtraNode = oListItem.SelectSingleNode("Override/Layout");
                    // int.MaxValue stands for no EESize limit; only Override/Layout/EESize
                    // replaces it, and its text must parse as an integer.
                    int iMaxByteToSave = int.MaxValue;
                    if (oExtraNode != null)
                    {
                        XmlNode oNode = oExtraNode.SelectSingleNode("EESize");
                        if (oNode != null)
                        {
                            iMaxByteToSave = int.Parse(oNode.InnerText);
                        }
                    }
                    // FW versions where the disaply is present
                    XmlNode oVersionsNode = oListItem.SelectSingleNode("FwVersions");

                    // So we go true all the FW displays versions
                    foreach (XmlElement oVersionsListItem in oVersionsNode.ChildNodes)
                    {
                        string strId = oVersionsListItem.GetAttribute("Id");
                        bool bEventHistoryEnabled = true;
                        // Event history and modem support both default to enabled and are disabled
                        // by the mere presence of their Disable attributes, even with a value like
                        // "false".
                        if (oVersionsListItem.HasAttribute("DisableEventHistory"))
                        {
                            bEventHistoryEnabled = false;
                        }

                        bool bModemSupported = true;
                        if (oVersionsListItem.HasAttribute("DisableModemSupport"))
                        {
                            bModemSupported = false;
                        }

                        IDisplayTemplate oTemplate = new DisplayTemplate(strDispType, strId, mode, bEventHistoryEnabled, bModemSupported, iMaxByteToSave, dBVersion, bYesNo);
                        oDispList.Add(oTemplate);
                    }
                }
            }
        }


        #endregion


        public override ITrendsConfig ParseTrendsConfig(string strDeviceName, string strFWVersion, XmlDocument oXmlDocument)
        {
            // Returns null, so no trend configuration is produced by this parser.
            return null;
        }

        /// <summary>
        /// Returns null, so no event configuration is produced by this parser.
        /// </summary>
        public override IEventsConfig ParseEventsConfig(string strDeviceName, string strFWVersion, XmlDocument oXmlDocument)
        {
            return null;
        }
    }


}
