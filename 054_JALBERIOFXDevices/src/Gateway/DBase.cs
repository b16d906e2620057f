/*
 * Answers read-only questions about gateway devices from XML description files kept in a subfolder
 * of the database root. A general info file (bindings, mappings, device/firmware classes, limits)
 * is loaded when the single instance is created, while the N2 region file and the two Sys91
 * subtype files load on first use through lazy properties. Most lookups build an XPath from caller
 * strings, select one node and read an attribute from it. Some lookups guard a missing node with
 * Check.Assert; in the rest, the member access that follows throws. The instance also caches
 * resolved master device classes, so results persist for the life of the process.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Utilities.DesignByContract;
using System.IO;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Devices.Gateway
{
    /// <summary>
    /// Implements IGatewayDBase over the XML files. It is created only through GetInstance, because
    /// the constructor is private.
    /// </summary>
    class DBase : IGatewayDBase
    {
        /// <summary>
        /// Sys91 "DX" description; null until XmlDocDX first loads it.
        /// </summary>
        private XmlDocument m_oXmlDocDX;
        /// <summary>
        /// Sys91 "TC" description; null until XmlDocTC first loads it.
        /// </summary>
        private XmlDocument m_oXmlDocTC;
        /// <summary>
        /// N2 region and attribute description; null until XmlDocN2 first loads it.
        /// </summary>
        private XmlDocument m_oXmlDocN2;
        /// <summary>
        /// General gateway info document, loaded in the constructor and read directly by many
        /// lookups without a lazy property.
        /// </summary>
        private XmlDocument m_oXmlDocGwInfo;
        private string m_strXmlDB;
        /// <summary>
        /// Cache for GetMasterDeviceClass, keyed as upper-cased "DEVICEID|FWVER" and mapped to the
        /// DevFwType ID found for that pair.
        /// </summary>
        private Dictionary<string, string> m_oDictDeviceFwTypeIDs;
        private static DBase ms_oInstance;

        /// <summary>
        /// Creates the instance on the first call and hands out the same one afterwards. That first
        /// call reads GatewayInfo.xml, so it throws if the file or its GatewayConfig node is
        /// missing.
        /// </summary>
        internal static DBase GetInstance()
        {
            if (ms_oInstance == null)
            {
                ms_oInstance = new DBase();
            }

            return ms_oInstance;
        }

        /// <summary>
        /// The -1 values are replaced in the constructor, which either parses all three limits or
        /// throws, so callers never see -1 through the properties.
        /// </summary>
        int m_nInputLimit = -1;
        int m_nOutputLimit = -1;
        int m_nAttributeLimit = -1;

        /// <summary>
        /// The root path must be configured in DBConnections before this runs, because the info
        /// file path is built from it. The GatewayConfig element must carry InputLimit, OutputLimit
        /// and AttributeLimit as integers; Int32.Parse throws on text that is not numeric.
        /// </summary>
        private DBase()
        {
            m_oDictDeviceFwTypeIDs = new Dictionary<string, string>();

            m_strXmlDB = DBConnections.GetInstance().DBRootPath;

            m_oXmlDocGwInfo = new XmlDocument();
            m_oXmlDocGwInfo.Load(pGetFullFileName("GatewayInfo.xml"));

            XmlNode oXmlNodeGwConfig = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/GatewayConfig");
            m_nInputLimit = Int32.Parse(oXmlNodeGwConfig.Attributes["InputLimit"].Value);
            m_nOutputLimit = Int32.Parse(oXmlNodeGwConfig.Attributes["OutputLimit"].Value);
            m_nAttributeLimit = Int32.Parse(oXmlNodeGwConfig.Attributes["AttributeLimit"].Value);
        }

        /// <summary>
        /// Returns every Module element of the Sys91 file for the subtype; pGetSys91XmlDoc asserts
        /// that the subtype is "DX" or "TC".
        /// </summary>
        internal XmlNodeList GetSys91Modules(string strSubType)
        {
            XmlDocument oXmlDoc = pGetSys91XmlDoc(strSubType);
            return oXmlDoc.SelectNodes("Device/Modules/Module");
        }

        /// <summary>
        /// Looks up in two steps: the module whose BaseAddress matches, then its TypeId, then the
        /// ModuleType with that Id. It returns all child nodes of that ModuleType, not only
        /// Attribute elements. For example, a module with BaseAddress "10" and TypeId "AI" yields
        /// the children of ModuleType Id="AI".
        /// </summary>
        internal XmlNodeList GetSys91Attributes(string strSubType, string strModuleAddress)
        {
            XmlDocument oXmlDoc = pGetSys91XmlDoc(strSubType);
            XmlNode oXmlNodeModule = oXmlDoc.SelectSingleNode("Device/Modules/Module[@BaseAddress=\"" + strModuleAddress + "\"]");
            string strTypeId = oXmlNodeModule.Attributes["TypeId"].Value;
            XmlNode oXmlNodeModuleType = oXmlDoc.SelectSingleNode("Device/ModuleTypes/ModuleType[@Id=\"" + strTypeId + "\"]");
            return oXmlNodeModuleType.ChildNodes;
        }


        /// <summary>
        /// Returns the BindType children of the Binding with the given ID; an unknown ID makes the
        /// second select throw.
        /// </summary>
        internal XmlNodeList GetBindings(string strBindingID)
        {
            XmlNode oXmlNodeBinding = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/Bindings/Binding[@ID=\"" + strBindingID + "\"]");
            return oXmlNodeBinding.SelectNodes("BindType");
        }

        /// <summary>
        /// Returns the Attribute elements under the N2 region with the given ID, and loads the N2
        /// file on first use.
        /// </summary>
        internal XmlNodeList GetN2Attributes(string strRegionID)
        {
            XmlNode oXmlNodeRegion = XmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
            return oXmlNodeRegion.SelectNodes("Attributes/Attribute");
        }

        /// <summary>
        /// Each of these properties runs its query again on every access instead of keeping the
        /// result.
        /// </summary>
        internal XmlNodeList XmlN2Cmds { get { return m_oXmlDocGwInfo.SelectNodes("GatewayInfo/N2Cmds/N2Cmd"); } }
        internal XmlNodeList XmlReadModes { get { return m_oXmlDocGwInfo.SelectNodes("GatewayInfo/ReadModes/ReadMode"); } }
        internal XmlNodeList XmlWriteModes { get { return m_oXmlDocGwInfo.SelectNodes("GatewayInfo/WriteModes/WriteMode"); } }

        #region IGatewayDBase Impementation

        /// <summary>
        /// For N2Open devices the answer is always false. For Sys91 devices the attribute's own
        /// name is cut out of its ShortName and looked up under the point's module, and the answer
        /// is true only when that attribute's ItemType is exactly "DW". Any other gateway type
        /// keeps the initial false.
        /// </summary>
        public bool IsDisplayWritable(IGatewayDevAttribute oGwAttribute)
        {
            bool bRetVal = false;

            IGatewayDevice oGwDevice = oGwAttribute.GwPoint.GwDevice;
            switch (oGwDevice.GatewayType)
            {
                case eGwDeviceType.N2Open:
                    bRetVal = false;
                    break;

                case eGwDeviceType.Sys91:
                    // Drops the point's ShortName plus one separator character. For example, point
                    // "AI1" and attribute "AI1.VAL" give Substring(4) = "VAL". The point's
                    // ShortName then serves as the module short name in the lookup.
                    string strSys91Attr = oGwAttribute.ShortName.Substring(oGwAttribute.GwPoint.ShortName.Length + 1);
                    XmlNode oXmlNodeSys91Attr =
                            pGetXmlNodeSys91Attribute(oGwDevice.GatewaySubType, oGwAttribute.GwPoint.ShortName, strSys91Attr);
                    bRetVal = oXmlNodeSys91Attr.Attributes["ItemType"].Value == "DW";
                    break;
            }
            return bRetVal;
        }



        /// <summary>
        /// Sys91 attributes are never reported as disabled. For N2 attributes, the region ID and
        /// attribute number select the XML node, and only a Disabled value of exactly "1" gives
        /// true; an absent Disabled attribute or any other value gives false.
        /// </summary>
        public bool IsAttributeDisabled(IGatewayDevAttribute oGwAttribute)
        {
            bool bRetVal = false;

            if (oGwAttribute.GwPoint.GwDevice.GatewayType == eGwDeviceType.Sys91)
            {
                return false;
            }

            string strRegionID = oGwAttribute.GwPoint.Region;
            string strAttributeID = oGwAttribute.AttributeNumber;

            XmlNode oXmlNodeRegion = XmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
            XmlNode oXmlNodeAttribute = oXmlNodeRegion.SelectSingleNode("Attributes/Attribute[@ID=\"" + strAttributeID + "\"]");

            if (oXmlNodeAttribute.Attributes["Disabled"] != null)
            {
                bRetVal = oXmlNodeAttribute.Attributes["Disabled"].Value == "1";
            }

            return bRetVal;
        }

        /// <summary>
        /// Uses the same region and attribute lookup as IsAttributeDisabled, but reads
        /// CosReadingSupported. Sys91 attributes and any value other than "1" give false.
        /// </summary>
        public bool IsCosReadingSupported(IGatewayDevAttribute oGwAttribute)
        {
            bool bRetVal = false;

            if (oGwAttribute.GwPoint.GwDevice.GatewayType == eGwDeviceType.Sys91)
            {
                return false;
            }

            string strRegionID = oGwAttribute.GwPoint.Region;
            string strAttributeNumber = oGwAttribute.AttributeNumber;

            XmlNode oXmlNodeRegion = XmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
            XmlNode oXmlNodeAttribute = oXmlNodeRegion.SelectSingleNode("Attributes/Attribute[@ID=\"" + strAttributeNumber + "\"]");

            if (oXmlNodeAttribute.Attributes["CosReadingSupported"] != null)
            {
                bRetVal = (oXmlNodeAttribute.Attributes["CosReadingSupported"].Value == "1");
            }

            return bRetVal;

        }

        /// <summary>
        /// When the Binding has DefaultDrivenByPRN="1", the result is just "PRN" and its children
        /// are ignored. Otherwise it lists the ID of each child marked Default="1", in document
        /// order. For example, children IN (Default="1"), OUT and ATT (Default="1") give ["IN",
        /// "ATT"].
        /// </summary>
        public IEnumerable<string> GetDefaultBindings(string strBindingID)
        {
            List<string> oListBindType = new List<string>();
            XmlNode oXmlNodeBinding = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/Bindings/Binding[@ID=\"" + strBindingID + "\"]");

            if ((oXmlNodeBinding.Attributes["DefaultDrivenByPRN"] != null) && (oXmlNodeBinding.Attributes["DefaultDrivenByPRN"].Value == "1"))
            {
                oListBindType.Add("PRN");
            }
            else
            {
                foreach (XmlNode oXmlNodeBindType in oXmlNodeBinding.ChildNodes)
                {
                    if ((oXmlNodeBindType.Attributes["Default"] != null) && (oXmlNodeBindType.Attributes["Default"].Value == "1"))
                    {
                        oListBindType.Add(oXmlNodeBindType.Attributes["ID"].Value);
                    }
                }
            }
            return oListBindType;
        }


        /// <summary>
        /// Reads the SNVTType of the Mapping with the given ID, after asserting that the mapping
        /// exists.
        /// </summary>
        public string GetSNVTType(string strMappingID)
        {
            XmlNode oXmlNodeMapping = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/Mappings/Mapping[@ID=\"" + strMappingID + "\"]");
            Check.Assert(oXmlNodeMapping != null, "DBase.GetSNVTType() - MappingID \"" + strMappingID + "\" not found");
            return oXmlNodeMapping.Attributes["SNVTType"].Value;
        }

        /// <summary>
        /// Returns the SNVTCompatibilityList text as stored, without splitting it.
        /// </summary>
        public string GetSNVTCompatibleList(string strMappingID)
        {
            XmlNode oXmlNodeMapping = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/Mappings/Mapping[@ID=\"" + strMappingID + "\"]");
            Check.Assert(oXmlNodeMapping != null, "DBase.GetSNVTCompatibleList() - MappingID \"" + strMappingID + "\" not found");
            return oXmlNodeMapping.Attributes["SNVTCompatibilityList"].Value;
        }

        /// <summary>
        /// Resolves a master device and firmware version to a DevFwType ID. It scans the DevFwType
        /// elements in document order and takes the first one that lists the device with either a
        /// "*" firmware entry or the exact version. Each result is cached, so later calls for the
        /// same pair skip the XML scan.
        /// </summary>
        public string GetMasterDeviceClass(string strMasterDeviceID, string strMasterDeviceFwVer)
        {
            string strRetVal = null;

            // The cache key is upper-cased, but the XPath match below uses the strings as given,
            // which is case-sensitive. For example, "abc"/"v1" and "ABC"/"V1" share the key
            // "ABC|V1", and whichever is resolved first fixes the cached result.
            string strSearchKey = strMasterDeviceID.ToUpper() + "|" + strMasterDeviceFwVer.ToUpper();

            // look for the value in cache
            if (m_oDictDeviceFwTypeIDs.ContainsKey(strSearchKey))
            {
                return m_oDictDeviceFwTypeIDs[strSearchKey];
            }

            XmlNodeList oXmlNodeList_DevFwTypes = m_oXmlDocGwInfo.SelectNodes("GatewayInfo/DevFwTypes/DevFwType");

            foreach (XmlNode oXmlNode_DevFwType in oXmlNodeList_DevFwTypes)
            {
                string strDevFwTypeID = oXmlNode_DevFwType.Attributes["ID"].Value;

                XmlNode oXmlNode_Device = oXmlNode_DevFwType.SelectSingleNode("Device[@ID=\"" + strMasterDeviceID + "\"]");
                if (oXmlNode_Device != null)
                {
                    // Within one DevFwType the wildcard is tested before the exact version, and
                    // the first matching DevFwType in document order wins. For example, if type
                    // "A" lists the device with version "2.0" and a later type "B" lists it with
                    // "*", version "2.0" resolves to "A".
                    if (oXmlNode_Device.SelectSingleNode("FwVers/FwVer[@ID=\"*\"]") != null)
                    {
                        strRetVal = strDevFwTypeID;
                        break;
                    }
                    else if (oXmlNode_Device.SelectSingleNode("FwVers/FwVer[@ID=\"" + strMasterDeviceFwVer + "\"]") != null)
                    {
                        strRetVal = strDevFwTypeID;
                        break;
                    }
                }
            }
            Check.Assert(strRetVal != null, "DBase.GetMasterDeviceFwType() - Cannot find \"" + strMasterDeviceID + "\",\"" + strMasterDeviceFwVer + "\"");

            // store the value in cache
            m_oDictDeviceFwTypeIDs.Add(strSearchKey, strRetVal);

            return strRetVal;
        }


        /// <summary>
        /// Resolves the module by short name, then its attribute by short name, and returns the
        /// Offset value as text.
        /// </summary>
        public string GetSys91AttributeOffset(string strDeviceSubType, string strModuleAddress, string strAttribShortName)
        {
            XmlNode oXmlNodeAttrSys91 = pGetXmlNodeSys91Attribute(strDeviceSubType, strModuleAddress, strAttribShortName);
            return oXmlNodeAttrSys91.Attributes.GetNamedItem("Offset").Value;
        }

        /// <summary>
        /// Removes every "&amp;" before matching the module ShortName, so "A&amp;B" matches a
        /// module named "AB".
        /// </summary>
        public string GetSys91ModuleAddress(string strDeviceSubType, string strModuleShortName)
        {
            strModuleShortName = strModuleShortName.Replace("&", "");
            XmlNode oXmlNodeSys91Module = pGetXmlNodeSys91Module(strDeviceSubType, strModuleShortName);
            return oXmlNodeSys91Module.Attributes["BaseAddress"].Value;
        }

        /// <summary>
        /// Uses the same "&amp;" stripping and module lookup as GetSys91ModuleAddress, but reads
        /// Description.
        /// </summary>
        public string GetSys91ModuleDescription(string strDeviceSubType, string strModuleShortName)
        {
            strModuleShortName = strModuleShortName.Replace("&", "");
            XmlNode oXmlNodeSys91Module = pGetXmlNodeSys91Module(strDeviceSubType, strModuleShortName);
            return oXmlNodeSys91Module.Attributes["Description"].Value;
        }

        /// <summary>
        /// Wraps each WriteCmd of the N2 attribute in an N2CmdExtendedInfo built from the shared
        /// N2Commands table, in document order. A DevFwTypeDipendent attribute of any value adds
        /// each listed DevFwType ID as a dependency. A sole command is always the default;
        /// otherwise only commands carrying a Default attribute (any value) are flagged.
        /// </summary>
        public IList<IN2CmdExtendedInfo> GetSupportedWriteCommands(string strRegionID, string strAttributeNumber)
        {
            IList<IN2CmdExtendedInfo> oListRetVal = new List<IN2CmdExtendedInfo>();

            XmlNode oXmlNodeRegion = XmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
            XmlNode oXmlNodeAttribute = oXmlNodeRegion.SelectSingleNode("Attributes/Attribute[@ID=\"" + strAttributeNumber + "\"]");

            XmlNodeList oXmlNodeList_Commands = oXmlNodeAttribute.SelectNodes("WriteCmds/WriteCmd");
            foreach (XmlNode oXmlNodeCommand in oXmlNodeList_Commands)
            {
                string strCommandID = oXmlNodeCommand.Attributes["ID"].Value;
                IN2ProtocolCommand oProtocolCommand = N2Commands.Instance[strCommandID];

                N2CmdExtendedInfo oN2CmdInfoEx = new N2CmdExtendedInfo(oProtocolCommand);
                oListRetVal.Add(oN2CmdInfoEx);

                // This test only checks that the attribute exists, whereas GetDefaultWriteCommand
                // also requires its value to be "1"; the two methods can treat the same command
                // differently.
                if (oXmlNodeCommand.Attributes["DevFwTypeDipendent"] != null)
                {
                    XmlNodeList m_XmlNodeList_DevFwTypes = oXmlNodeCommand.SelectNodes("DevFwTypes/DevFwType");
                    foreach (XmlNode oXmlNode_DevFwType in m_XmlNodeList_DevFwTypes)
                    {
                        oN2CmdInfoEx.AddMasterDeviceClassDipendency(oXmlNode_DevFwType.Attributes["ID"].Value);
                    }
                }

                if (oXmlNodeList_Commands.Count == 1)
                {
                    // there is only one command: so, this one is default
                    oN2CmdInfoEx.IsDefault = true;
                }
                else if (oXmlNodeCommand.Attributes["Default"] != null)
                {
                    oN2CmdInfoEx.IsDefault = true;
                }
            }

            return oListRetVal;
        }

        /// <summary>
        /// Accepts only N2Open bindings that are not OUT (both asserted), then delegates to the
        /// region/attribute overload.
        /// </summary>
        public IList<IN2CmdExtendedInfo> GetSupportedWriteCommands(IGatewayDevAttribBinding oBinding)
        {
            Check.Assert(oBinding.GwAttribute.GwPoint.GwDevice.GatewayType == eGwDeviceType.N2Open,
                "DBase.GetSupportedN2CmdForInputBinding() - This method is valid only for N2Open Gateway Devices");
            Check.Assert(oBinding.BindingType != eBindingType.OUT,
                "DBase.GetSupportedWriteCommands() - Binding passed as parameter is an \"Output\"");

            string strRegionID = oBinding.GwAttribute.GwPoint.Region;
            string strAttributeNumber = oBinding.GwAttribute.AttributeNumber;

            return GetSupportedWriteCommands(strRegionID, strAttributeNumber);

        }

        /// <summary>
        /// First resolves the master device class, then walks the attribute's WriteCmds. A command
        /// counts as eligible when it is not firmware-dependent, or when its DevFwTypes list that
        /// class. The first eligible command carrying Default is returned at once. Otherwise
        /// exactly one eligible command must exist. For example, commands A (independent) and B
        /// (dependent on class X, Default) give B for class X and A for any other class.
        /// </summary>
        public string GetDefaultWriteCommand(string strRegionID, string strAttributeNumber, string strMasterDeviceName, string MasterDeviceFwVersion)
        {
            // Collects eligible command IDs in order, for the single-candidate fallback when no
            // eligible command is marked Default.
            List<string> oListRetVal = new List<string>();
            string strDefaultCommand = null;

            string strDevFwTypeID = GetMasterDeviceClass(strMasterDeviceName, MasterDeviceFwVersion);

            XmlNode oXmlNodeRegion = XmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
            XmlNode oXmlNodeAttribute = oXmlNodeRegion.SelectSingleNode("Attributes/Attribute[@ID=\"" + strAttributeNumber + "\"]");

            XmlNodeList oXmlNodeList_Commands = oXmlNodeAttribute.SelectNodes("WriteCmds/WriteCmd");
            foreach (XmlNode oXmlNodeCommand in oXmlNodeList_Commands)
            {
                string strCommandID = oXmlNodeCommand.Attributes["ID"].Value;

                if ((oXmlNodeCommand.Attributes["DevFwTypeDipendent"] != null) &&
                    (oXmlNodeCommand.Attributes["DevFwTypeDipendent"].Value == "1"))
                {
                    if (oXmlNodeCommand.SelectSingleNode("DevFwTypes/DevFwType[@ID=\"" + strDevFwTypeID + "\"]") != null)
                    {
                        oListRetVal.Add(strCommandID);
                        if (oXmlNodeCommand.Attributes["Default"] != null)
                        {
                            strDefaultCommand = strCommandID;
                            break;
                        }
                    }
                }
                else
                {
                    oListRetVal.Add(strCommandID);

                    if (oXmlNodeCommand.Attributes["Default"] != null)
                    {
                        strDefaultCommand = strCommandID;
                        break;
                    }
                }

            }

            if (strDefaultCommand != null)
            {
                return strDefaultCommand;
            }

            // Two or more eligible commands without a default, or none at all, fail this
            // assertion.
            Check.Assert(oListRetVal.Count == 1, "DBase.GetDefaultWriteCommand() - Can't determine the default Write Command");

            return oListRetVal[0];
        }

        /// <summary>
        /// A null or empty ID gives null without touching the table; any other ID goes straight to
        /// the shared command table.
        /// </summary>
        public IN2ProtocolCommand GetN2Command(string strN2CmdID)
        {
            if (String.IsNullOrEmpty(strN2CmdID))
                return null;

            return N2Commands.Instance[strN2CmdID];
        }

        /// <summary>
        /// Same null-or-empty rule as GetN2Command, applied to the read-mode table.
        /// </summary>
        public IN2InOutMode GetN2ReadMode(string strReadModeID)
        {
            if (String.IsNullOrEmpty(strReadModeID))
                return null;

            return ReadModes.Instance[strReadModeID];
        }

        public IN2InOutMode GetN2WriteMode(string strWriteModeID)
        {
            if (String.IsNullOrEmpty(strWriteModeID))
                return null;

            return WriteModes.Instance[strWriteModeID];
        }

        /// <summary>
        /// Returns the shared write-mode table itself, not a copy.
        /// </summary>
        public IEnumerable<IN2InOutMode> GetWriteModes()
        {
            return WriteModes.Instance;
        }

        public IEnumerable<IN2InOutMode> GetReadModes()
        {
            return ReadModes.Instance;
        }

        /// <summary>
        /// These limits come from GatewayConfig and are fixed once the instance exists.
        /// </summary>
        public int InputLimit { get { return m_nInputLimit; } }

        public int OutputLimit { get { return m_nOutputLimit; } }

        public int AttributeLimit { get { return m_nAttributeLimit; } }

#endregion


        /// <summary>
        /// Asserts the subtype before choosing a file, so only "DX" maps to the DX document and
        /// "TC" to the TC one.
        /// </summary>
        private XmlDocument pGetSys91XmlDoc(string strSubType)
        {
            Check.Assert(strSubType == "DX" || strSubType == "TC", "DBase.pGetSys91XmlDoc() - Unexcpected value for parameter \"strSubType\"");
            return (strSubType == "DX") ? XmlDocDX : XmlDocTC;
        }

        /// <summary>
        /// Every description file sits in the same subfolder under the database root, so only the
        /// file name varies between callers.
        /// </summary>
        private string pGetFullFileName(string strXmlFileName)
        {
            string strPath = Path.Combine(DBConnections.GetInstance().DBRootPath, "Objects\\O_gateway_id");
            string strFileName = Path.Combine(strPath, strXmlFileName);
            return strFileName;
        }

        /// <summary>
        /// Resolves the module, then finds its ModuleType by TypeId, then the Attribute with the
        /// matching ShortName. It asserts the attribute was found, but not the module or module
        /// type.
        /// </summary>
        private XmlNode pGetXmlNodeSys91Attribute(string strDeviceSubType, string strModuleShortName, string strAttribShortName)
        {
            XmlNode oXmlNodeSys91Module = pGetXmlNodeSys91Module(strDeviceSubType, strModuleShortName);
            string strTypeId = oXmlNodeSys91Module.Attributes.GetNamedItem("TypeId").Value.ToString();

            // Taking the owner document keeps the ModuleType lookup in the same subtype file the
            // module came from.
            XmlDocument oXmlDocTmp = oXmlNodeSys91Module.OwnerDocument;
            XmlNode oXmlNodeModuleType = oXmlDocTmp.SelectSingleNode("Device/ModuleTypes/ModuleType[@Id=\"" + strTypeId + "\"]");
            XmlNode oXmlNodeSys91Attr = oXmlNodeModuleType.SelectSingleNode("Attribute[@ShortName=\"" + strAttribShortName + "\"]");
            Check.Assert(oXmlNodeSys91Attr != null, "pGetXmlNodeSys91Attribute() - Sys91 Attribute not found");
            return oXmlNodeSys91Attr;
        }

        /// <summary>
        /// Unlike pGetSys91XmlDoc there is no assertion here: any subtype other than "DX" selects
        /// the TC document.
        /// </summary>
        private XmlNode pGetXmlNodeSys91Module(string strDeviceSubType, string strModuleShortName)
        {
            XmlDocument oXmlDocSys91 = (strDeviceSubType == "DX") ? XmlDocDX : XmlDocTC;
            return oXmlDocSys91.SelectSingleNode("Device/Modules/Module[@ShortName=\"" + strModuleShortName + "\"]");
        }

        /// <summary>
        /// Loads N2Open.xml on first access and reuses it afterwards; a failed load leaves the
        /// field null, so the next access retries.
        /// </summary>
        private XmlDocument XmlDocN2
        {
            get
            {
                if (m_oXmlDocN2 == null)
                {
                    m_oXmlDocN2 = new XmlDocument();
                    m_oXmlDocN2.Load(pGetFullFileName("N2Open.xml"));
                }

                return m_oXmlDocN2;
            }
        }

        private XmlDocument XmlDocTC
        {
            get
            {
                if (m_oXmlDocTC == null)
                {
                    m_oXmlDocTC = new XmlDocument();
                    m_oXmlDocTC.Load(pGetFullFileName("TC-9100.xml"));
                }

                return m_oXmlDocTC;
            }
        }

        private XmlDocument XmlDocDX
        {
            get
            {
                if (m_oXmlDocDX == null)
                {
                    m_oXmlDocDX = new XmlDocument();
                    m_oXmlDocDX.Load(pGetFullFileName("DX-9100.xml"));
                }

                return m_oXmlDocDX;
            }

        }


    }
}
