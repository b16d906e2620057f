/*
 * Converts LON profiles to and from XML, and can also generate a new profile from a network
 * profile's items. Build with an XmlElement reads the header, the functional blocks and the items
 * into a new LONProfile. It then attaches device capabilities when a device name was given, and
 * marks heartbeat outputs and change-of-value inputs from the CPs' linked items. Build without XML
 * creates a FastMap profile with two default functional blocks, adds the device's system NVs and
 * always-created system CPs, maps each network item to a CP or NV, and assigns resource indices.
 * Save writes the header, the items selected by the profile's mapping mode and the functional
 * blocks, or returns null when there is nothing to keep. The measure system and type builder given
 * at construction are passed to every item factory and device-capability lookup.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Network;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Types;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Profiles.LON
{
    public class LONProfileBuilder
    {
        /// <summary>
        /// XPath that locates LON profiles inside a configuration document; the remaining constants
        /// are element names relative to one profile element.
        /// </summary>
        public const string XML_LONPROFILE_FULL = @"//Configuration/NetworkProfiles/LONProfile";
        public const string XML_LONPROFILE = "LONProfile";
        public const string XML_LONHEADER = "Header";
        public const string XML_LONITEMS = "Items";
        public const string XML_LONITEM = "Item";
        public const string XML_LONFUNCIONALBLOCKS = "FuncBlocks";
        public const string XML_LONFUNCIONALBLOCK = "FuncBlock";

        protected const string PROFILE_FASTMAP_MODE = "FastMap";
        protected const string PROFILE_FIXEDMAP_MODE = "FixedMap";
        /// <summary>
        /// Header attribute names shared by Save and InnerBuild, so a header written by one can be
        /// read by the other.
        /// </summary>
        protected const string PROFILE_PLUGINMAPPINGMODE_ATTRIBUTE = "PlugInMappingMode";
        protected const string PROFILE_LOCATION_ATTRIBUTE = "Location";

        protected TypeBuilderEx _typeBuilder = null;
        protected string _deviceName = null;
        /// <summary>
        /// Stays SI unless the constructor is given a measure system.
        /// </summary>
        private MeasureSystem _measureSystem = MeasureSystem.SI;

        /// <summary>
        /// Only this constructor sets the device name. With the other two it stays null, and both
        /// Build overloads then skip device capabilities and system items.
        /// </summary>
        public LONProfileBuilder(TypeBuilderEx typeBuilder, MeasureSystem measureSystem, string deviceName)
        {
            _typeBuilder = typeBuilder;
            _measureSystem = measureSystem;
            _deviceName = deviceName;
        }

        public LONProfileBuilder(TypeBuilderEx typeBuilder, MeasureSystem measureSystem)
        {
            _typeBuilder = typeBuilder;
            _measureSystem = measureSystem;
        }

        public LONProfileBuilder(TypeBuilderEx typeBuilder)
        {
            _typeBuilder = typeBuilder;
        }

        public MeasureSystem MeasureSystem
        {
            get { return _measureSystem; }
        }

        /// <summary>
        /// Both arguments must be non-null, otherwise ArgumentNull is thrown. InnerBuild must run
        /// first, because PopulateHeartBeat and PopulateChangeOfValueSupport read the CPs' linked
        /// items and the NV directions that it loads.
        /// </summary>
        public ILONProfile Build(INetworkProfile networkProfile, XmlElement element)
        {
            LONProfile profile = new LONProfile();
            if ((element == null) || (networkProfile == null)) throw new LONProfileException(LONProfileException.eLONProfileExceptionType.ArgumentNull);
            InnerBuild(networkProfile, profile, element);
            // Device capabilities are created only after the items are loaded, and only when a
            // device name was supplied.
            if (!string.IsNullOrEmpty(_deviceName)) profile.DeviceCapabilities = LONDeviceCaps.CreateInstance(profile, _deviceName, _typeBuilder, _measureSystem);
            PopulateHeartBeat(profile);
            PopulateChangeOfValueSupport(profile);
            return profile;
        }

        /// <summary>
        /// Generates a fresh FastMap profile with an empty program ID instead of reading one from
        /// XML.
        /// </summary>
        public ILONProfile Build(INetworkProfile networkProfile)
        {
            if (networkProfile == null) throw new LONProfileException(LONProfileException.eLONProfileExceptionType.ArgumentNull);
            LONProfile profile = new LONProfile();
            profile.Type = eLONProfileType.FastMap;
            profile.ProgramID = new LONProgramID();
            // The default functional blocks are created before any item, so pFirstMap can attach
            // each new item to the profile's primary functional block.
            InnerBuildDefaultFunctionalBlock(profile);
            if (!string.IsNullOrEmpty(_deviceName))
            {
                LONDeviceCaps lonDeviceCaps = LONDeviceCaps.CreateInstance(profile, _deviceName, _typeBuilder, _measureSystem);
                profile.DeviceCapabilities = lonDeviceCaps;
                foreach (LONNetworkNV item in lonDeviceCaps.SystemNVs)
                {
                    // The index is recomputed after each Add. For example, if
                    // GetLonIndexMaxValueNVs returns 3, the next system NV gets 4, and the NV
                    // after it gets one past whatever the helper then returns.
                    item.LONIndex = Utility.GetLonIndexMaxValueNVs(profile) + 1;
                    profile.NVItems.Add(item);
                }
                foreach (LONNetworkTuningCP item in lonDeviceCaps.SystemCPs)
                {
                    // System CPs not flagged AlwaysCreate are left out of a generated profile.
                    if (!item.AlwaysCreate) continue;
                    item.LONIndex = Utility.GetLonIndexMaxValueCPs(profile) + 1;
                    profile.CPItems.Add(item);
                }
            }

            // Network items are mapped after the system items, so names computed by
            // CalculateLONNameUnique and the validator both see the system entries. Resource
            // indices are assigned once all items are present.
            pFirstMap(networkProfile, profile);
            Utility.AssignResourceIndex(profile);
            return profile;
        }

        /// <summary>
        /// Returns null for a null profile and for any profile whose Type is not one of the three
        /// handled modes. FastMap produces a node only when at least one item is on the network.
        /// FixedMap and BackwardCompatibility always produce one.
        /// </summary>
        public XmlNode Save(LONProfile profile)
        {
            if (profile == null) return null;
            XmlDocument xmlDocument = null;
            XmlNode xmlNodeProfile, xmlNodeSpecific = null;
            XmlAttribute attribute;
            bool includeData = false;
            xmlDocument = new XmlDocument();
            // The profile node belongs to a private XmlDocument and is never attached to it. A
            // caller inserting it into another document has to import it first.
            xmlNodeProfile = xmlDocument.CreateNode(XmlNodeType.Element, XML_LONPROFILE, "");
            XmlNode xmlNodeHeader = xmlNodeProfile.AppendChild(xmlDocument.CreateNode(XmlNodeType.Element, XML_LONHEADER, ""));
            attribute = xmlNodeHeader.Attributes.Append(xmlDocument.CreateAttribute("ProgramID"));
            attribute.Value = profile.ProgramID.ToString();
            attribute = xmlNodeHeader.Attributes.Append(xmlDocument.CreateAttribute(PROFILE_LOCATION_ATTRIBUTE));
            attribute.Value = profile.DeviceLocation;
            attribute = xmlNodeHeader.Attributes.Append(xmlDocument.CreateAttribute(PROFILE_PLUGINMAPPINGMODE_ATTRIBUTE));
            // InnerBuild reads this attribute back with Enum.Parse into profile.Type.
            attribute.Value = profile.PluginMode.ToString();
            attribute = xmlNodeHeader.Attributes.Append(xmlDocument.CreateAttribute("NodeSelfDocString"));
            attribute.Value = profile.DeviceSelfDoc;
            attribute = xmlNodeHeader.Attributes.Append(xmlDocument.CreateAttribute("UserCPFile"));
            // A null CPUserFile is written as an empty string.
            attribute.Value = profile.CPUserFile == null ? "" : profile.CPUserFile;
            switch (profile.Type) 
            {
                case eLONProfileType.FastMap:
                    xmlNodeSpecific = xmlNodeProfile.AppendChild(xmlDocument.CreateNode(XmlNodeType.Element, XML_LONITEMS, ""));
                    // pSaveFastMap returns true only if it wrote at least one item, and that
                    // result alone decides whether the FastMap profile is kept.
                    includeData |= pSaveFastMap(profile, xmlNodeSpecific, xmlDocument);
                    break;
                case eLONProfileType.FixedMap:
                    includeData = true;
                    xmlNodeSpecific = xmlNodeProfile.AppendChild(xmlDocument.CreateNode(XmlNodeType.Element, XML_LONITEMS, ""));
                    pSaveFixedMap(profile, xmlNodeSpecific, xmlDocument);
                    break;
                case eLONProfileType.BackwardCompatibility:
                    // BackwardCompatibility is kept regardless of how many items
                    // pSaveBackwardCompatibility writes, because its return value is not used.
                    includeData = true;
                    xmlNodeSpecific = xmlNodeProfile.AppendChild(xmlDocument.CreateNode(XmlNodeType.Element, XML_LONITEMS, ""));
                    pSaveBackwardCompatibility(profile, xmlNodeSpecific, xmlDocument);
                    break;
            }

            if (!includeData) return null;
            xmlNodeProfile.AppendChild(xmlNodeSpecific);
            // Functional blocks are written after the items, as a FuncBlocks sibling of Items.
            xmlNodeSpecific = xmlNodeProfile.AppendChild(xmlDocument.CreateNode(XmlNodeType.Element, XML_LONFUNCIONALBLOCKS, ""));
            pSaveFunctionalBlock(profile, xmlDocument, xmlNodeSpecific);
            xmlNodeProfile.AppendChild(xmlNodeSpecific);

            return xmlNodeProfile;
        }

        /// <summary>
        /// The Header element is optional. When it is present, ProgramID, Location,
        /// NodeSelfDocString, UserCPFile and PlugInMappingMode must all exist, because each is
        /// dereferenced directly. Functional blocks are read before items, so
        /// profile.FunctionalBlocks is already filled when the factory builds each item from the
        /// profile.
        /// </summary>
        protected virtual bool InnerBuild(INetworkProfile networkProfile, LONProfile profile, XmlElement element)
        {
            bool bSynchronized = false;
            string typeMapping = "";
            XmlNodeList nodeList;
            XmlElement elementHeader = (XmlElement)element.SelectSingleNode(XML_LONHEADER);
            if (elementHeader != null)
            {
                XmlAttributeCollection atts = elementHeader.Attributes;
                profile.ProgramID = new LONProgramID(atts["ProgramID"].Value);
                profile.DeviceLocation = atts[PROFILE_LOCATION_ATTRIBUTE].Value;
                profile.DeviceSelfDoc = atts["NodeSelfDocString"].Value;
                profile.CPUserFile = atts["UserCPFile"].Value;

                typeMapping = atts[PROFILE_PLUGINMAPPINGMODE_ATTRIBUTE].Value;
                try
                {
                    // Enum.Parse matches the enum member name. For example, "FixedMap" gives
                    // eLONProfileType.FixedMap, while an empty or unknown value throws and is
                    // rethrown as PlugInMappingModeNotSupported.
                    profile.Type = (eLONProfileType)Enum.Parse(typeof(eLONProfileType), typeMapping);
                }
                catch
                {
                    throw new LONProfileException(LONProfileException.eLONProfileExceptionType.PlugInMappingModeNotSupported);
                }
            }

            XmlNode nodeFB = element.SelectSingleNode(XML_LONFUNCIONALBLOCKS);
            if (nodeFB != null)
            {
                nodeList = nodeFB.SelectNodes(XML_LONFUNCIONALBLOCK);
                InnerBuildFunctionalBlock(profile, nodeList);
            }

            XmlNode node = element.SelectSingleNode(XML_LONITEMS);
            if (node != null)
            {
                nodeList = node.SelectNodes(XML_LONITEM);
                pInnerBuildItems(networkProfile, profile, nodeList, ref bSynchronized);
            }
            return bSynchronized;
        }

        /// <summary>
        /// Creates the two fixed blocks used by generated profiles: Key 0 named NodeObj and Key
        /// 20000 named PrimaryFB, added in that order.
        /// </summary>
        protected void InnerBuildDefaultFunctionalBlock(LONProfile profile)
        {
            LONFunctionalBlock fb1 = new LONFunctionalBlock();
            LONFunctionalBlock fb2 = new LONFunctionalBlock();

            fb1.Key = 0;
            fb1.Name = "NodeObj";

            fb2.Key = 20000;
            fb2.Name = "PrimaryFB";

            profile.FunctionalBlocks.Add(fb1);
            profile.FunctionalBlocks.Add(fb2);
        }

        /// <summary>
        /// Each FuncBlock element must carry Key and Name. Key is parsed with Convert.ToInt64, so a
        /// non-numeric value throws FormatException. Blocks are appended in document order, and
        /// duplicate keys are not checked.
        /// </summary>
        protected void InnerBuildFunctionalBlock(LONProfile profile, XmlNodeList nodeList)
        {
            if(nodeList == null) return;
            LONFunctionalBlock fb = null;
            XmlElement element = null;
            for (int i = 0; i < nodeList.Count; i++)
            {
                element = (XmlElement)nodeList.Item(i);
                fb = new LONFunctionalBlock();
                fb.Key = Convert.ToInt64(element.Attributes["Key"].Value);
                fb.Name = element.Attributes["Name"].Value;
                profile.FunctionalBlocks.Add(fb);
            }
        }

        /// <summary>
        /// Acts only when a receive-heartbeat CP exists and has linked items. In that case every
        /// NV's HasHeartBeat is first cleared. Then only output NVs whose Name exactly equals a
        /// linked item's name are set, so input NVs always end up false. Without such a CP,
        /// existing flags are left untouched.
        /// </summary>
        protected void PopulateHeartBeat(LONProfile profile)
        {
            LONNetworkTuningCP cp = profile.GetReceiveHeartBeatVariable();
            if ((cp != null) && (cp.LinkedItem.Count > 0))
            {
                for (int i = 0; i < profile.NVItems.Count; i++)
                {
                    LONNetworkNV nv = (LONNetworkNV)profile.NVItems[i];
                    nv.HasHeartBeat = false;
                    if (nv.Direction == eDirection.Output)
                    {
                        for (int j = 0; j < cp.LinkedItem.Count; j++)
                        {
                            if (nv.Name == cp.LinkedItem[j].Name) nv.HasHeartBeat = true;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Runs for every tuning CP that Utility.IsCOV accepts and that has links. Input NVs whose
        /// Name matches a linked item get HasCOV set to true. The flag is never cleared here, so
        /// several COV CPs simply accumulate matches.
        /// </summary>
        protected void PopulateChangeOfValueSupport(LONProfile profile)
        {   
            for(int i = 0; i < profile.CPItems.Count; i++)
            {
                if (profile.CPItems[i] is LONNetworkTuningCP)
                {
                    LONNetworkTuningCP cp = (LONNetworkTuningCP)profile.CPItems[i];
                    if((Utility.IsCOV(cp)) && (cp.LinkedItem.Count > 0))
                    {
                        for(int j = 0; j < profile.NVItems.Count; j++)
                        {
                            ILONNetworkItem nv = (ILONNetworkItem)profile.NVItems[j];
                            if(nv.Direction == eDirection.Input)
                            {
                                for(int k = 0; k < cp.LinkedItem.Count; k++)
                                {
                                    if(nv.Name == cp.LinkedItem[k].Name) ((LONNetworkNV)nv).HasCOV = true;                                   
                                }
                            }
                        }
                    }
                }
                
            }
        }

        /// <summary>
        /// The optional PointKey attribute names the network item to bind. Without it, or if
        /// RetrieveItem finds nothing, the item is still added but left unbound. The cast to
        /// NetworkProfile requires that concrete type.
        /// </summary>
        private void pInnerBuildItems(INetworkProfile networkProfile, LONProfile profile, XmlNodeList nodeList, ref bool bSynchronized)
        {
            INetworkItem item = null;
            LONNetworkItem networkItem;
            LONNetworkFactory networkFactory = new LONNetworkFactory(_measureSystem);
            string pointKey = "";

            if (nodeList == null) return;

            for (int i = 0; i < nodeList.Count; i++)
            {
                pointKey = "";
                if (nodeList[i].Attributes["PointKey"] != null) pointKey = nodeList[i].Attributes["PointKey"].Value;
                item = pointKey != "" ? ((NetworkProfile)networkProfile).RetrieveItem(pointKey) : null;
                // FixedMap binds only when both the type numeric ID and IsPermanent match the
                // network item. A mismatch leaves NetworkItem as the factory built it and does not
                // copy the value.
                if (profile.Type == eLONProfileType.FixedMap)
                {
                    networkItem = (LONNetworkItem)networkFactory.BuildLONNetworkItem(profile, (XmlElement)nodeList[i], _typeBuilder);
                    if ((item != null) && (networkItem.Type.NumericID == ((IItem)item).Type.NumericID) && (networkItem.IsPermanent == ((IApplicationItem)item).IsPermanent))
                    {
                        networkItem.NetworkItem = item;
                        networkItem.Value = ((IItem)item).Value;
                    }
                    // Every item read from XML is treated as present on the network, which is what
                    // the FastMap and BackwardCompatibility save filters test.
                    networkItem.OnTheNetwork = true;
                    // Anything that is not an NV is cast to LONNetworkCP, so a factory result of
                    // another type throws InvalidCastException.
                    if (networkItem is LONNetworkNV) profile.NVItems.Add((LONNetworkNV)networkItem);
                    else profile.CPItems.Add((LONNetworkCP)networkItem);
                }
                else
                {
                    networkItem = (LONNetworkItem)networkFactory.BuildLONNetworkItem(profile, (XmlElement)nodeList[i], _typeBuilder);
                    // For NVs that carry a member index, the FB index is recovered from their
                    // self-documentation string, because it is not read separately here.
                    if (Utility.HasMemberIndex(networkItem))
                    {
                        LONNetworkNV BCNV = (LONNetworkNV)networkItem;
                        BCNV.FBIndex = Utility.GetMemberIndexFromSelfDoc(BCNV.SelfDocumentation);
                    }
                    networkItem.OnTheNetwork = true;
                    if (item != null)
                    {
                        // In non-FixedMap modes only the type numeric ID must match. On a mismatch
                        // the binding is explicitly cleared to null.
                        if (networkItem.Type.NumericID == ((IItem)item).Type.NumericID)
                        {
                            networkItem.NetworkItem = item;
                            networkItem.Value = ((IItem)item).Value;
                        }
                        else
                        {
                            networkItem.NetworkItem = null;
                        }
                    }
                    if (networkItem is LONNetworkNV) profile.NVItems.Add((LONNetworkNV)networkItem);
                    else profile.CPItems.Add((LONNetworkCP)networkItem);
                }
            }
        }

        /// <summary>
        /// Writes one FuncBlock element per block, in list order, with Key as a decimal string,
        /// which is the form InnerBuildFunctionalBlock parses back with Convert.ToInt64.
        /// </summary>
        private void pSaveFunctionalBlock(LONProfile profile, XmlDocument xmlDocument, XmlNode itemsNode)
        {
            LONFunctionalBlock fb = null;
            XmlAttribute attribute;
            XmlNode xmlNode;
            for (int i = 0; i < profile.FunctionalBlocks.Count; i++)
            {
                fb = (LONFunctionalBlock)profile.FunctionalBlocks[i];
                xmlNode = itemsNode.AppendChild(xmlDocument.CreateNode(XmlNodeType.Element, XML_LONFUNCIONALBLOCK, ""));
                attribute = xmlNode.Attributes.Append(xmlDocument.CreateAttribute("Key"));
                attribute.Value = Convert.ToString(fb.Key);
                attribute = xmlNode.Attributes.Append(xmlDocument.CreateAttribute("Name"));
                attribute.Value = fb.Name;
            }
        }

        /// <summary>
        /// FixedMap writes every NV and then every CP, without checking OnTheNetwork.
        /// </summary>
        private void pSaveFixedMap(LONProfile profile, XmlNode itemsNode, XmlDocument xmlDocument)
        {
            LONNetworkFactory networkFactory = new LONNetworkFactory(_measureSystem);
            LONNetworkItem networkItem;

            for (int i = 0; i < profile.NVItems.Count; i++)
            {
                networkItem = (LONNetworkItem)profile.NVItems[i];
                itemsNode.AppendChild(networkFactory.SaveNetworkItem(networkItem, xmlDocument, profile));
            }
            for (int i = 0; i < profile.CPItems.Count; i++)
            {
                networkItem = (LONNetworkItem)profile.CPItems[i];
                itemsNode.AppendChild(networkFactory.SaveNetworkItem(networkItem, xmlDocument, profile));
            }
        }

        /// <summary>
        /// Writes only items marked OnTheNetwork, NVs before CPs, and returns true if at least one
        /// was written. The applicability pass runs before the CP loop so that the saved CPs carry
        /// the updated value.
        /// </summary>
        private bool pSaveFastMap(LONProfile profile, XmlNode itemsNode, XmlDocument xmlDocument)
        {
            bool bSave = false;
            LONNetworkFactory networkFactory = new LONNetworkFactory(_measureSystem);
            LONNetworkItem networkItem;

            for (int i = 0; i < profile.NVItems.Count; i++)
            {
                networkItem = (LONNetworkItem)profile.NVItems[i];
                if (networkItem.OnTheNetwork) 
                {
                    itemsNode.AppendChild(networkFactory.SaveNetworkItem(networkItem, xmlDocument, profile));
                    bSave = true;
                }
            }

            foreach (LONNetworkCP item in profile.CPItems)
            {
                if (item is LONNetworkTuningCP)
                {
                    LONNetworkTuningCP tuningCP = (LONNetworkTuningCP)item;
                    bool linkedOnTheNetwork = false;
                    // Each linked item is cast to LONNetworkNV. One on-network NV is enough to
                    // make the CP NetworkVariable. No links, or none on the network, gives Device.
                    foreach (LONNetworkNV nv in tuningCP.LinkedItem)
                    {
                        if (nv.OnTheNetwork)
                        {
                            linkedOnTheNetwork = true;
                            break;
                        }
                    }
                    if (linkedOnTheNetwork) item.Applicability = eLONApplicability.NetworkVariable;
                    else item.Applicability = eLONApplicability.Device;
                }
            }


            for (int i = 0; i < profile.CPItems.Count; i++)
            {
                networkItem = (LONNetworkItem)profile.CPItems[i];
                if (networkItem.OnTheNetwork)
                {
                    itemsNode.AppendChild(networkFactory.SaveNetworkItem(networkItem, xmlDocument, profile));
                    bSave = true;
                }
            }

            return bSave;
        }

        /// <summary>
        /// Maps every network item in list order. Permanent items become CPs with Planned
        /// applicability and UserSPID scope. Non-permanent items become NVs only when their type
        /// numeric ID is at most 255, and the rest are skipped. Each new item is added first and
        /// then the whole profile is validated, and the item is removed again if validation fails.
        /// </summary>
        private void pFirstMap(INetworkProfile networkProfile, LONProfile profile)
        {
            string memberType = "";
            int nvCountMO = 0;

            for (int i = 0; i < networkProfile.NetworkItems.Count; i++)
            {
                if (networkProfile.NetworkItems[i].IsPermanent)
                {
                    LONNetworkCP cp = new LONNetworkCP(eLONApplicability.Planned, eLONScopeCP.UserSPID);
                    cp.OnTheNetwork = true;
                    cp.Direction = networkProfile.NetworkItems[i].Direction;
                    cp.IsPermanent = networkProfile.NetworkItems[i].IsPermanent;
                    cp.IsSystemVariable = false;
                    cp.NetworkItem = networkProfile.NetworkItems[i];
                    // The unique name is computed while the CP is not yet in CPItems, after its
                    // direction, permanence and network item are set.
                    cp.Name = Utility.CalculateLONNameUnique(profile, cp);
                    cp.FunctionalBlock = profile.GetPrimaryFunctionalBlock();
                    // The index equals the count before the Add. For example, with 3 CPs already
                    // present, the new CP gets index 3.
                    cp.LONIndex = profile.CPItems.Count;
                    profile.CPItems.Add(cp);
                    LONProfileValidator validator = new LONProfileValidator(profile);
                    if (!validator.IsValid()) profile.CPItems.Remove(cp); 
                }
                else
                {
                    if (networkProfile.NetworkItems[i].Type.NumericID <= 255)
                    {
                        LONNetworkNV nv = new LONNetworkNV();
                        nv.OnTheNetwork = true;
                        nv.IsPermanent = networkProfile.NetworkItems[i].IsPermanent;
                        nv.Direction = networkProfile.NetworkItems[i].Direction;
                        nv.IsSystemVariable = false;
                        nv.NetworkItem = networkProfile.NetworkItems[i];
                        nv.Name = Utility.CalculateLONNameUnique(profile, nv);
                        nv.FunctionalBlock = profile.GetPrimaryFunctionalBlock();
                        nv.LONIndex = profile.NVItems.Count;
                        profile.NVItems.Add(nv);
                        if (Utility.HasMemberIndex(nv))
                        {
                            // nvCountMO numbers member-index NVs from 1 in mapping order. The
                            // self-documentation string is built after FBIndex is set, because it
                            // is computed from the NV.
                            nv.FBIndex = ++nvCountMO;
                            nv.SelfDocumentation = Utility.CalculateNVSelfDoc(nv, profile);
                        }

                        // Validation runs after the NV and its self-documentation are in place, so
                        // the whole profile, including this NV, is checked.
                        LONProfileValidator validator = new LONProfileValidator(profile);
                        if (!validator.IsValid()) 
                        {
                            profile.NVItems.Remove(nv);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Same on-network filter as FastMap, NVs before CPs, but without recomputing CP
        /// applicability.
        /// </summary>
        private bool pSaveBackwardCompatibility(LONProfile profile, XmlNode itemsNode, XmlDocument xmlDocument)
        {
            bool bSave = false;
            LONNetworkFactory networkFactory = new LONNetworkFactory(_measureSystem);
            LONNetworkItem networkItem;

            for (int i = 0; i < profile.NVItems.Count; i++)
            {
                networkItem = (LONNetworkItem)profile.NVItems[i];
                if (networkItem.OnTheNetwork)
                {
                    itemsNode.AppendChild(networkFactory.SaveNetworkItem(networkItem, xmlDocument, profile));
                    bSave = true;
                }
            }
            for (int i = 0; i < profile.CPItems.Count; i++)
            {
                networkItem = (LONNetworkItem)profile.CPItems[i];
                if (networkItem.OnTheNetwork)
                {
                    itemsNode.AppendChild(networkFactory.SaveNetworkItem(networkItem, xmlDocument, profile));
                    bSave = true;
                }
            }
            return bSave;
        }
    }
}
