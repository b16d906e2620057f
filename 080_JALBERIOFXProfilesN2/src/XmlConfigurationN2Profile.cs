/*
 * Loads an XML profile configuration file into one process-wide instance and answers questions
 * about N2 devices from it. It reports whether a device type is listed, whether its firmware
 * supports COS, which regions an item's type may go into, how many points a region holds, the
 * export mode, and structured-item info. A device is named either by an IDevice argument (Name and
 * FWVersion) or by the name and firmware stored on the shared instance through GetInstance(string,
 * string). Most lookups walk Devices/Device[@Type]/Firmware[@Version] to a COS element. Its SNVTS
 * SequenceKey selects a Sequence under Sequences, whose Analog and Binary children hold
 * comma-separated Regions and SupportedSNVT lists.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Profiles.N2
{
    /// <summary>
    /// Provides the N2 profile configuration read from an XML configuration file
    /// </summary>
    public class XmlConfigurationN2Profile : IN2Configuration
    {
        /// <summary>
        /// XPath roots searched with descendant:: steps by the IDevice-based lookups.
        /// </summary>
        protected const string XML_CONFIGURATION_DEVICES = "//ProfileConfigure/Devices";
        protected const string XML_CONFIGURATION_SEQUENCES = "//ProfileConfigure/Sequences";
        /// <summary>
        /// Cache keyed by device name only, holding whether any Device element has that Type;
        /// firmware plays no part.
        /// </summary>
        private Dictionary<String, Boolean> m_oDictSupportingDevices = new Dictionary<String, Boolean>();
        /// <summary>
        /// Cache keyed by the device object itself, holding the COS answer computed by
        /// IsCosSupported, including false for unlisted devices.
        /// </summary>
        private Dictionary<IDevice, Boolean> m_oDictSupportingCos = new Dictionary<IDevice, Boolean>();
        /// <summary>
        /// Cache keyed by type numeric ID; only types that were found are stored, so a type missing
        /// from the file is searched again on every call.
        /// </summary>
        private Dictionary<Int32, IN2StructItemInfo> m_oDictN2StructItemInfo = new Dictionary<Int32, IN2StructItemInfo>();
        /// <summary>
        /// Default limit returned whenever COS is unsupported, the device or firmware is unknown to
        /// the name-based lookup, or no RegionLimits entry names the region.
        /// </summary>
        protected const int MAX_POINTS_INTO_REGION = 255;

        private bool m_bIsCustomPointsTabVisible = false;
        /// <summary>
        /// Set only by GetInstance(string, string) and read by pGetFirmwareNode; being on the
        /// shared instance, each such call replaces the device and firmware seen by every holder.
        /// </summary>
        private string m_strDeviceName = "";
        private string m_strFirmware = "";

        private XmlDocument m_oXmlDoc;

        private static IN2Configuration ms_oInstance;

        private XmlConfigurationN2Profile()
        {
            m_oXmlDoc = new XmlDocument();
            // A null resolver keeps Load from fetching external resources such as DTDs or external
            // entities.
            m_oXmlDoc.XmlResolver = null;
            // If loading throws, the exception leaves the constructor, ms_oInstance stays null and
            // the next GetInstance call tries again.
            m_oXmlDoc.Load(JALBERIO.Common.DBConnections.GetInstance().N2ConfigurationFileFile);

            // The UI/CustomPoints/@Visible attribute must exist, or Value is read on null;
            // Convert.ToBoolean accepts "True" or "False" in any case and throws on other text.
            m_bIsCustomPointsTabVisible = Convert.ToBoolean(m_oXmlDoc.SelectSingleNode("ProfileConfigure/UI/CustomPoints/@Visible").Value);
        }

        /// <summary>
        /// Creates the instance on the first call and returns that same object on every later call.
        /// </summary>
        internal static IN2Configuration GetInstance()
        {
            if (ms_oInstance == null)
            {
                ms_oInstance = new XmlConfigurationN2Profile();
            }

            return ms_oInstance;
        }

        /// <summary>
        /// Get the list of COS and SNVT that are supported in this device
        /// </summary>
        /// <param name="oDevice"></param>
        /// <returns></returns>
        private XmlNode pGetListCosVariable(IDevice oDevice)
        {
            XmlNode oXmlItemNode = m_oXmlDoc.SelectSingleNode(XML_CONFIGURATION_DEVICES);

            // The device Name and firmware version are spliced straight into the XPath predicates.
            XmlNode oXmlDeviceNode = oXmlItemNode.SelectSingleNode("descendant::Device[@Type='" + oDevice.Name + "']");
            if (oXmlDeviceNode != null)
            {
                XmlNode oXmlFirmwareNode = oXmlDeviceNode.SelectSingleNode("descendant::Firmware[@Version='" + oDevice.FWVersion + "']");
                if (oXmlFirmwareNode != null)
                {
                    // Reached only when both Device and Firmware exist; an unknown device throws
                    // DeviceNotSupported and an unknown firmware throws
                    // FirmwareVersionNotSupported.
                    return pGetCosSequence(oXmlFirmwareNode);
                }
                else
                {
                    throw new N2ProfileException(N2ProfileException.eN2ProfileExceptionType.FirmwareVersionNotSupported);
                }
            }
            else
            {
                throw new N2ProfileException(N2ProfileException.eN2ProfileExceptionType.DeviceNotSupported);
            }
        }

        private XmlNode pGetCosSequence(XmlNode oXmlFirmwareNode)
        {
            try
            {
                XmlNode oXmlCosNode = oXmlFirmwareNode.SelectSingleNode("COS");
                // ToUpper makes the Support check case-insensitive, so "yes" and "YES" both enable
                // the sequence lookup; anything else returns null.
                if (oXmlCosNode.Attributes["Support"].Value.ToUpper() == "YES")
                {
                    oXmlCosNode = oXmlFirmwareNode.SelectSingleNode("COS/SNVTS");
                    // The key links firmware to a shared Sequence: SequenceKey="A" leads to the
                    // first Sequence[@Key='A'] under Sequences, or null if none matches.
                    string sSequenceKey = oXmlCosNode.Attributes["SequenceKey"].Value;

                    oXmlCosNode = m_oXmlDoc.SelectSingleNode(XML_CONFIGURATION_SEQUENCES);
                    return oXmlCosNode.SelectSingleNode("descendant::Sequence[@Key='" + sSequenceKey + "']");
                }
                else
                {
                    return null;
                }


            }
            catch (XmlException)
            {
                return null;
            }
        }

        private string[] pGetRegionsSupportedByItem(INetworkItem item, XmlElement element)
        {
            // The element must have Regions/@List and SupportedSNVT/@List children.
            String sRegionList = element.SelectSingleNode("Regions").Attributes["List"].Value;
            String sSNVTList = element.SelectSingleNode("SupportedSNVT").Attributes["List"].Value;

            String[] sArrayRegions = sRegionList.Split(',');
            foreach (String sSNVTListItem in sSNVTList.Split(','))
            {
                // Each SNVT entry is parsed with Convert.ToInt32, so a non-numeric entry throws
                // FormatException. With List "3,5,22" and NumericID 5, the match on 5 returns the
                // whole region array.
                if (Convert.ToInt32(sSNVTListItem) == item.Type.NumericID)
                {
                    // The region entries are returned as split, without trimming.
                    return sArrayRegions;
                }
            }
            return null;
        }

        /// <summary>
        /// Gets a valu which indicates if the device supports COS Change Of State functionality
        /// </summary>
        /// <param name="oDevice"></param>
        /// <returns></returns>
        public bool IsCosSupported(IDevice oDevice)
        {
            bool bIsCosSupported = false;

            // A cached answer is returned without touching the XML.
            if (m_oDictSupportingCos.TryGetValue(oDevice, out bIsCosSupported))
            {
                return bIsCosSupported;
            }

            XmlElement oXmlCosNode =
                (XmlElement)m_oXmlDoc.SelectSingleNode("ProfileConfigure/Devices/Device[@Type='" + oDevice.Name + "']/Firmware[@Version='" + oDevice.FWVersion + "']/COS");

            if (oXmlCosNode != null)
            {
                // Only the exact text "Yes" counts here, while the other COS checks accept any
                // case.
                bIsCosSupported = oXmlCosNode.GetAttribute("Support") == "Yes";
            }

            // Add follows a failed TryGetValue, so the key is not yet present.
            m_oDictSupportingCos.Add(oDevice, bIsCosSupported);

            return bIsCosSupported;
        }

        /// <summary>
        /// Gets the list of regions associated with an object in an specific device
        /// </summary>
        /// <param name="oNetworkItem">Network item whose type is looked up in the supported SNVT lists</param>
        /// <param name="oDevice"></param>
        /// <returns></returns>
        public String[] GetRegionsSupportedByItem(INetworkItem oNetworkItem, IDevice oDevice)
        {
            if (m_oXmlDoc != null)
            {
                // Unlike GetRegionSupportedByItem, an unlisted device or firmware throws here
                // instead of returning null.
                XmlNode oXmlCosNode = pGetListCosVariable(oDevice);

                if (oXmlCosNode != null)
                {
                    // A null sequence, from COS being unsupported or an unmatched key, falls
                    // through to return null.
                    return pGetRegionsSupportedByItem(oNetworkItem, oXmlCosNode);
                }
            }

            return null;
        }

        private String[] pGetRegionsSupportedByItem(INetworkItem oNetworkItem, XmlNode oXmlCosNode)
        {
            XmlElement oXmlDefaultRange = (XmlElement)oXmlCosNode.SelectSingleNode("Analog");
            XmlElement oXmlBooleanRange = (XmlElement)oXmlCosNode.SelectSingleNode("Binary");

            // Because the argument is typed XmlElement, overload resolution picks the
            // list-matching method, not this one. Analog is tried first, so a type listed under
            // both Analog and Binary gets the Analog regions.
            String[] sArrayRegions = pGetRegionsSupportedByItem(oNetworkItem, oXmlDefaultRange);

            if (sArrayRegions == null)
            {
                return pGetRegionsSupportedByItem(oNetworkItem, oXmlBooleanRange);
            }
            else
            {
                return sArrayRegions;
            }
        }

        #region Device given by name and firmware

        /// <summary>
        /// The configuration for the device and firmware the N2 profile builders work on; the
        /// members below answer for it. A device or firmware the file does not list gets the
        /// defaults: no region besides the item's own, 255 points per region.
        /// </summary>
        public static XmlConfigurationN2Profile GetInstance(string strDeviceName, string strFirmware)
        {
            // The cast holds because the parameterless GetInstance only ever creates this class.
            XmlConfigurationN2Profile oConfiguration = (XmlConfigurationN2Profile)GetInstance();
            oConfiguration.m_strDeviceName = strDeviceName;
            oConfiguration.m_strFirmware = strFirmware;
            return oConfiguration;
        }

        private XmlNode pGetFirmwareNode()
        {
            // Returns null when the stored name or firmware matches no entry; the callers below
            // turn that into their defaults.
            return m_oXmlDoc.SelectSingleNode("ProfileConfigure/Devices/Device[@Type='" + m_strDeviceName + "']/Firmware[@Version='" + m_strFirmware + "']");
        }

        /// <summary>
        /// The StructuredItem node of the type with the given numeric ID, null when none.
        /// </summary>
        public XmlNode GetNodeStructuredItem(string strTypeID)
        {
            // The ID is compared as text against the Type attribute, the same match
            // GetN2StructItemInfo uses with NumericID.ToString().
            return m_oXmlDoc.SelectSingleNode("ProfileConfigure/StructuredItems/StructuredItem[@Type='" + strTypeID + "']");
        }

        public String[] GetRegionSupportedByItem(INetworkItem oNetworkItem)
        {
            XmlNode oXmlFirmwareNode = pGetFirmwareNode();
            if (oXmlFirmwareNode == null)
            {
                return null;
            }

            XmlNode oXmlCosNode = pGetCosSequence(oXmlFirmwareNode);
            // Goes through pGetCosSequence, so COS Support must be yes and the SequenceKey must
            // match a Sequence before Analog and Binary are searched.
            return oXmlCosNode != null ? pGetRegionsSupportedByItem(oNetworkItem, oXmlCosNode) : null;
        }

        public int GetMaxPointIntoRegion(string strRegionName)
        {
            XmlNode oXmlFirmwareNode = pGetFirmwareNode();
            if (oXmlFirmwareNode == null)
            {
                return MAX_POINTS_INTO_REGION;
            }

            XmlNode oXmlCosNode = oXmlFirmwareNode.SelectSingleNode("COS");
            // A missing COS element is checked here before its Support attribute is read.
            if (oXmlCosNode == null || oXmlCosNode.Attributes["Support"].Value.ToUpper() != "YES")
            {
                return MAX_POINTS_INTO_REGION;
            }

            // The descendant axis finds RegionLimits at any depth under the firmware;
            // MaxPoints="128" gives 128, and a missing match gives 255.
            XmlNode oXmlLimitsNode = oXmlFirmwareNode.SelectSingleNode("descendant::RegionLimits[@Name='" + strRegionName + "']");
            return oXmlLimitsNode != null ? System.Convert.ToInt32(oXmlLimitsNode.Attributes["MaxPoints"].Value) : MAX_POINTS_INTO_REGION;
        }

        #endregion


        /// <summary>
        /// Get the maximum number of points that can be inserted into this region
        /// </summary>
        /// <param name="oN2Region"></param>
        /// <param name="oDevice"></param>
        /// <returns></returns>
        public int GetMaxNumOfPointsInRegion(IN2Region oN2Region, IDevice oDevice)
        {
            // Same device and firmware walk as pGetListCosVariable, with the same two exceptions
            // for unlisted entries.
            XmlNode oXmlItemNode = m_oXmlDoc.SelectSingleNode(XML_CONFIGURATION_DEVICES);

            XmlNode oXmlDeviceNode = oXmlItemNode.SelectSingleNode("descendant::Device[@Type='" + oDevice.Name + "']");
            if (oXmlDeviceNode != null)
            {
                XmlNode oXmlFirmwareNode = oXmlDeviceNode.SelectSingleNode("descendant::Firmware[@Version='" + oDevice.FWVersion + "']");
                if (oXmlFirmwareNode != null)
                {
                    try
                    {
                        XmlNode oXmlCosNode = oXmlFirmwareNode.SelectSingleNode("COS");

                        if (oXmlCosNode.Attributes["Support"].Value.ToUpper() == "YES")
                        {
                            // The region is matched by IN2Region.Name; when COS is supported but
                            // no limit names it, the 255 default applies.
                            oXmlCosNode = oXmlFirmwareNode.SelectSingleNode("descendant::RegionLimits[@Name='" + oN2Region.Name + "']");
                            return oXmlCosNode != null ? System.Convert.ToInt32(oXmlCosNode.Attributes["MaxPoints"].Value) : MAX_POINTS_INTO_REGION;
                        }
                        else
                        {
                            return MAX_POINTS_INTO_REGION;
                        }
                    }
                    catch (XmlException)
                    {
                        return MAX_POINTS_INTO_REGION;
                    }
                }
                else
                {
                    throw new N2ProfileException(N2ProfileException.eN2ProfileExceptionType.FirmwareVersionNotSupported);
                }
            }
            else
            {
                throw new N2ProfileException(N2ProfileException.eN2ProfileExceptionType.DeviceNotSupported);
            }
        }

        public eCompileTableMode GetExportMode(IDevice oDevice)
        {
            XmlNode oXmlItemNode = m_oXmlDoc.SelectSingleNode(XML_CONFIGURATION_DEVICES);

            XmlNode oXmlDeviceNode = oXmlItemNode.SelectSingleNode("descendant::Device[@Type='" + oDevice.Name + "']");
            if (oXmlDeviceNode != null)
            {
                XmlNode oXmlFirmwareNode = oXmlDeviceNode.SelectSingleNode("descendant::Firmware[@Version='" + oDevice.FWVersion + "']");
                if (oXmlFirmwareNode != null)
                {
                    // The firmware must have an ExportMode element with a Mode attribute.
                    XmlElement oXmlExportMode = (XmlElement)oXmlFirmwareNode.SelectSingleNode("ExportMode");

                    // Mode values "1" to "4" map to Standard, Extended, ExtendedOptimized and
                    // Full; any other text gives Unknown.
                    switch (oXmlExportMode.Attributes["Mode"].Value)
                    {
                        case "1":
                            return eCompileTableMode.Standard;
                        case "2":
                            return eCompileTableMode.Extended;
                        case "3":
                            return eCompileTableMode.ExtendedOptimized;
                        case "4":
                            return eCompileTableMode.Full;
                        default:
                            return eCompileTableMode.Unknown;
                    }
                }
                else
                {
                    throw new N2ProfileException(N2ProfileException.eN2ProfileExceptionType.FirmwareVersionNotSupported);
                }
            }
            else
            {
                throw new N2ProfileException(N2ProfileException.eN2ProfileExceptionType.DeviceNotSupported);
            }
        }

        #region IDevicesN2API Members

        public bool IsDeviceSupported(IDevice oDevice)
        {
            bool bIsDeviceSupported = false;

            // A firmware-independent check: any Device with this Type counts, and the cached
            // answer is reused for every firmware of that name.
            if (m_oDictSupportingDevices.TryGetValue(oDevice.Name, out bIsDeviceSupported))
            {
                return bIsDeviceSupported;
            }

            XmlNodeList oXmlNodeList = m_oXmlDoc.SelectNodes("ProfileConfigure/Devices/Device[@Type='" + oDevice.Name + "']");
            bIsDeviceSupported = oXmlNodeList.Count > 0;

            m_oDictSupportingDevices.Add(oDevice.Name, bIsDeviceSupported);

            return bIsDeviceSupported;
        }

        public IN2StructItemInfo GetN2StructItemInfo(IType oType)
        {
            // Requires a struct type; the cache and the XML are both keyed only by its NumericID.
            Check.Assert(oType is IStructType,
                "The type passed as parameter nust be a IStructType");

            IN2StructItemInfo oN2StructItemInfo = null;
            // On a miss TryGetValue leaves the variable null, which the check below treats as not
            // cached.
            m_oDictN2StructItemInfo.TryGetValue(oType.NumericID, out oN2StructItemInfo);
            if (oN2StructItemInfo != null)
            {
                return oN2StructItemInfo;
            }

            XmlNode oXmlStructItemNode = m_oXmlDoc.SelectSingleNode(
                "ProfileConfigure/StructuredItems/StructuredItem[@Type='" +
                oType.NumericID.ToString() +
                "']");

            if (oXmlStructItemNode == null)
            {
                return null;
            }

            // The info object is built from the StructuredItem node and cached, so later calls for
            // the same NumericID return this same object.
            oN2StructItemInfo = new N2StructItemInfo(oXmlStructItemNode);
            m_oDictN2StructItemInfo.Add(oType.NumericID, oN2StructItemInfo);

            return oN2StructItemInfo;
        }

        #endregion

        #region IN2API Members

        public bool IsCustomPointsTabVisible
        {
            get
            {
                 // Value fixed when the file was loaded; later changes to the file are not seen.
                 return m_bIsCustomPointsTabVisible;
            }
        }

        #endregion
    }
}
