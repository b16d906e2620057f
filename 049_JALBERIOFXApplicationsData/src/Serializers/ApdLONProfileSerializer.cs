/*
 * Turns an ILONProfile into a detached LONProfile element with a Header, an Items list and a
 * FuncBlocks list. It also holds the Profile serializers that write an application element's
 * inputs, outputs and attributes. Serialize picks an item routine from the profile's PluginMode,
 * and each routine appends Item elements built by pSerializeLONNetworkItem. In FastMap mode that
 * builder also composes self-documentation strings, and before writing CPs the FastMap routine
 * rewrites the Applicability of tuning CPs, so serializing changes the profile it reads. The
 * ApdProfileSerializer family builds Inputs, Outputs and Attributes groups through an overridable
 * per-item hook and drops any group that is null or empty.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers
{

    /// <summary>
    /// Writes one LON profile as XML in one of the three plugin modes, with each item's attributes
    /// depending on that mode.
    /// </summary>
    public class ApdLONProfileSerializer
    {
        /// <summary>
        /// The returned root is never added to the XmlDocument created here, so callers get a node
        /// owned by that document and must import it before inserting it into another. Returns null
        /// for a null profile, for a PluginMode outside the three cases below, or when FastMap
        /// finds no item on the network.
        /// </summary>
        public XmlNode Serialize(ILONProfile profile)
        {
            if (profile == null)
                return null;

            XmlDocument oXmlDoc = null;

            XmlNode oRootNode, oHeaderNode;
            XmlNode oItemsNode = null;

            XmlAttribute oAttribute;
            bool bhasItems = false;
            
            oXmlDoc = new XmlDocument();
            oRootNode = oXmlDoc.CreateNode(XmlNodeType.Element, "LONProfile", "");
            oHeaderNode = oRootNode.AppendChild(oXmlDoc.CreateNode(XmlNodeType.Element, "Header", ""));

            oAttribute = oHeaderNode.Attributes.Append(oXmlDoc.CreateAttribute("ProgramID"));
            oAttribute.Value = profile.ProgramID.ToString();
            oAttribute = oHeaderNode.Attributes.Append(oXmlDoc.CreateAttribute("Location"));
            oAttribute.Value = profile.DeviceLocation;
            oAttribute = oHeaderNode.Attributes.Append(oXmlDoc.CreateAttribute("PlugInMappingMode"));
            oAttribute.Value = profile.PluginMode.ToString();
            oAttribute = oHeaderNode.Attributes.Append(oXmlDoc.CreateAttribute("NodeSelfDocString"));
            oAttribute.Value = profile.DeviceSelfDoc;
            oAttribute = oHeaderNode.Attributes.Append(oXmlDoc.CreateAttribute("UserCPFile"));
            // A null user CP file name is written as an empty attribute rather than being left
            // out.
            oAttribute.Value = profile.CPUserFile != null ? profile.CPUserFile : "";

            switch (profile.PluginMode)
            {
                case eLONPluginMode.FastMap:
                    oItemsNode = oRootNode.AppendChild(oXmlDoc.CreateNode(XmlNodeType.Element, "Items", ""));
                    // FastMap is the only mode whose flag depends on content: it stays false
                    // unless at least one NV or CP is on the network.
                    bhasItems |= pSerializeFastMap(profile, oItemsNode, oXmlDoc);
                    break;
                case eLONPluginMode.FixedMap:
                    // The flag is set before anything is written, so FixedMap always returns a
                    // profile, even one with no items.
                    bhasItems = true;
                    oItemsNode = oRootNode.AppendChild(oXmlDoc.CreateNode(XmlNodeType.Element, "Items", ""));
                    pSerializeFixedMap(profile, oItemsNode, oXmlDoc);
                    break;
                case eLONPluginMode.BackwardCompatibility:
                    // As with FixedMap, the flag is set unconditionally and the routine's own
                    // result is ignored, so an empty profile still produces XML.
                    bhasItems = true;
                    oItemsNode = oRootNode.AppendChild(oXmlDoc.CreateNode(XmlNodeType.Element, "Items", ""));
                    pSerializeBackwardCompatibility(profile, oItemsNode, oXmlDoc);
                    break;
            }

            // Items has already been appended, so returning here simply drops the whole partly
            // built tree.
            if (!bhasItems)
                return null;

            oRootNode.AppendChild(oItemsNode);

            // FuncBlocks comes after Items so that each block's Key can be matched against the
            // FuncBlockKey attributes on the items.
            oItemsNode = oRootNode.AppendChild(oXmlDoc.CreateNode(XmlNodeType.Element, "FuncBlocks", ""));
            pSerializeFunctionalBlock(profile, oXmlDoc, oItemsNode);
            oRootNode.AppendChild(oItemsNode);

            return oRootNode;
        }

        /// <summary>
        /// Writes only the items that are on the network, all NVs first and then all CPs, and
        /// returns true if at least one was written.
        /// </summary>
        private bool pSerializeBackwardCompatibility(ILONProfile profile, XmlNode itemsNode, XmlDocument xmlDocument)
        {
            bool bhasItems = false;
            ILONNetworkItem oLONNetworkItem;

            for (int i = 0; i < profile.NVItems.Count; i++)
            {
                oLONNetworkItem = profile.NVItems[i];

                if (oLONNetworkItem.OnTheNetwork)
                {
                    itemsNode.AppendChild(pSerializeLONNetworkItem(oLONNetworkItem, xmlDocument, profile));
                    bhasItems = true;
                }
            }

            for (int i = 0; i < profile.CPItems.Count; i++)
            {
                oLONNetworkItem = profile.CPItems[i];

                if (oLONNetworkItem.OnTheNetwork)
                {
                    itemsNode.AppendChild(pSerializeLONNetworkItem(oLONNetworkItem, xmlDocument, profile));
                    bhasItems = true;
                }
            }
            return bhasItems;
        }

        /// <summary>
        /// Walks the NVs and CPs like the backward-compatible routine, with an Applicability pass
        /// over the CPs placed between the two loops.
        /// </summary>
        private bool pSerializeFastMap(ILONProfile profile, XmlNode itemsNode, XmlDocument xmlDocument)
        {
            bool bhasItems = false;
            ILONNetworkItem oLONNetworkItem;

            for (int i = 0; i < profile.NVItems.Count; i++)
            {
                oLONNetworkItem = profile.NVItems[i];

                if (oLONNetworkItem.OnTheNetwork)
                {
                    itemsNode.AppendChild(pSerializeLONNetworkItem(oLONNetworkItem, xmlDocument, profile));
                    bhasItems = true;
                }
            }

            // The CP self-documentation built in FastMap reads Applicability, so this pass must
            // finish before the CP loop below. A tuning CP becomes OnlyResource if any of its
            // linked NVs is on the network and AnyContainer otherwise. CPs that are not tuning CPs
            // keep their current value.
            foreach (ILONNetworkCP item in profile.CPItems)
            {
                if (item is ILONTuningCP)
                {
                    ILONTuningCP oTuning = (ILONTuningCP)item;
                    bool onNetwork = false;
                    foreach(ILONNetworkNV nv in oTuning.LinkedItems)
                    {
                        if (nv.OnTheNetwork)
                        {
                            onNetwork = true;
                            break;
                        }
                    }
                    if(onNetwork)
                        item.Applicability = eLONApplicability.OnlyResource;
                    else
                        item.Applicability = eLONApplicability.AnyContainer;
                }
                
            }   

            for (int i = 0; i < profile.CPItems.Count; i++)
            {
                oLONNetworkItem = profile.CPItems[i];

                if (oLONNetworkItem.OnTheNetwork)
                {
                    itemsNode.AppendChild(pSerializeLONNetworkItem(oLONNetworkItem, xmlDocument, profile));
                    bhasItems = true;
                }
            }
            return bhasItems;
        }

        /// <summary>
        /// Writes every NV and then every CP, whether or not it is on the network.
        /// </summary>
        private void pSerializeFixedMap(ILONProfile profile, XmlNode itemsNode, XmlDocument xmlDocument)
        {
            ILONNetworkItem oLONNetworkItem;

            for (int i = 0; i < profile.NVItems.Count; i++)
            {
                oLONNetworkItem = profile.NVItems[i];
                itemsNode.AppendChild(pSerializeLONNetworkItem(oLONNetworkItem, xmlDocument, profile));                
            }

            for (int i = 0; i < profile.CPItems.Count; i++)
            {
                oLONNetworkItem = profile.CPItems[i];
                itemsNode.AppendChild(pSerializeLONNetworkItem(oLONNetworkItem, xmlDocument, profile));                
            }
        }

        /// <summary>
        /// Appends one FuncBlock element per functional block, in collection order, carrying its
        /// Key and Name.
        /// </summary>
        private void pSerializeFunctionalBlock(ILONProfile profile, XmlDocument xmlDocument, XmlNode itemsNode)
        {
            ILONFunctionalBlock oFuncBlock = null;

            for (int i = 0; i < profile.FunctionalBlocks.Count; i++)
            {
                oFuncBlock = profile.FunctionalBlocks[i];
                XmlNode oNode = itemsNode.AppendChild(xmlDocument.CreateNode(XmlNodeType.Element, "FuncBlock", ""));

                XmlAttribute oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("Key"));
                oAttribute.Value = Convert.ToString(oFuncBlock.Key);
                oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("Name"));
                oAttribute.Value = oFuncBlock.Name;
            }
        }

        /// <summary>
        /// Builds a detached Item element. Name, Index and IsSystem ("1" or "0") are always
        /// written, and FuncBlockKey and PointKey only when those references are set. SelfDoc,
        /// Direction and SNVT are written for all three plugin modes, then StorageClass, a RawValue
        /// for CPs and a LinkedNVs child for tuning CPs.
        /// </summary>
        private XmlElement pSerializeLONNetworkItem(ILONNetworkItem item, XmlDocument xmlDocument, ILONProfile profile)
        {
            XmlElement oNode = (XmlElement)xmlDocument.CreateNode(XmlNodeType.Element, "Item", "");
            XmlAttribute oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("Name"));
            oAttribute.Value = item.Name;
            oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("Index"));
            oAttribute.Value = Convert.ToString(item.LONIndex);
            oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("IsSystem"));
            oAttribute.Value = item.IsSystemVariable ? "1" : "0";

            if (item.FunctionalBlock != null)
            {
                oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("FuncBlockKey"));
                oAttribute.Value = Convert.ToString(item.FunctionalBlock.Key);
            }

            if (item.NetworkItem != null)
            {
                oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("PointKey"));
                oAttribute.Value = item.NetworkItem.Key;
            }

            // Any direction other than Input is written as "Output". The SNVT attribute
            // dereferences item.Type without a null check, so each item needs a Type in every
            // mode.
            switch (profile.PluginMode)
            {
                case eLONPluginMode.BackwardCompatibility:
                    oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("SelfDoc"));
                    oAttribute.Value = item.SelfDocumentation;
                    oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("Direction"));
                    oAttribute.Value = item.Direction == eDirection.Input ? "Input" : "Output";
                    oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("SNVT"));
                    oAttribute.Value = Convert.ToString(item.Type.NumericID);
                    break;
                case eLONPluginMode.FixedMap:
                    oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("SelfDoc"));
                    oAttribute.Value = item.SelfDocumentation;
                    oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("Direction"));
                    oAttribute.Value = item.Direction == eDirection.Input ? "Input" : "Output";
                    oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("SNVT"));
                    oAttribute.Value = Convert.ToString(item.Type.NumericID);
                    break;
                case eLONPluginMode.FastMap:
                    oAttribute = oNode.Attributes.Append(oNode.OwnerDocument.CreateAttribute("SelfDoc"));
                    // IsPermanent selects the overload: true casts the item to ILONNetworkCP and
                    // false to ILONNetworkNV. The item must really implement the chosen interface,
                    // or the cast throws InvalidCastException.
                    oAttribute.Value = item.IsPermanent ? pBuildSelfDocumentation((ILONNetworkCP)item, profile) : pBuildSelfDocumentation((ILONNetworkNV)item, profile);
                    oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("Direction"));
                    oAttribute.Value = item.Direction == eDirection.Input ? "Input" : "Output";
                    oAttribute = oNode.Attributes.Append(xmlDocument.CreateAttribute("SNVT"));
                    oAttribute.Value = Convert.ToString(item.Type.NumericID);
                    break;
            }

            oAttribute = oNode.Attributes.Append(oNode.OwnerDocument.CreateAttribute("StorageClass"));
            // Items that are not ILONNetworkNV, including any other item kind, are labelled CP.
            oAttribute.Value = item is ILONNetworkNV ? "NV" : "CP";

            // Only CPs that have both a Type and a Value get a RawValue, which is the converted
            // raw bytes written as hex.
            if ((item is ILONNetworkCP) && (item.Type != null) && (item.Value != null))
            {
                oAttribute = oNode.Attributes.Append(oNode.OwnerDocument.CreateAttribute("RawValue"));
                oAttribute.Value = BaseConverter.ByteToHex(Converter.ValueToRaw(item.Type, item.Value, true));
            }

            if (item is ILONTuningCP)
            {
                ILONNetworkNV oItem;
                XmlElement oLinkedNVsNode = null;
                for (int i = 0; i < ((ILONTuningCP)item).LinkedItems.Count; i++)
                {
                    oItem = ((ILONTuningCP)item).LinkedItems[i];
                    if (oItem.OnTheNetwork)
                    {
                        // The container is created lazily, so a tuning CP with no linked NV on the
                        // network gets no LinkedNVs element at all.
                        if (oLinkedNVsNode == null)
                        {
                            oLinkedNVsNode = (XmlElement)oNode.OwnerDocument.CreateNode(XmlNodeType.Element, "LinkedNVs", "");
                            oNode.AppendChild(oLinkedNVsNode);
                        }

                        XmlElement oLinkedNVNode = (XmlElement)oLinkedNVsNode.OwnerDocument.CreateNode(XmlNodeType.Element, "LinkedNV", "");
                        oAttribute = oLinkedNVNode.Attributes.Append(oNode.OwnerDocument.CreateAttribute("Name"));
                        oAttribute.Value = oItem.Name;
                        oAttribute = oLinkedNVNode.Attributes.Append(oNode.OwnerDocument.CreateAttribute("Index"));
                        oAttribute.Value = oItem.LONIndex.ToString();


                        oLinkedNVsNode.AppendChild(oLinkedNVNode);
                    }
                }
            }

            return oNode;
        }

        private string pBuildSelfDocumentation(ILONNetworkNV item, ILONProfile profile)
        {
            string strSelfDoc = "";
            int iFuncBlockIndex = -1;
            if (item.FunctionalBlock != null)
            {
                // The position looked up here is the block's index within the profile's
                // FunctionalBlocks collection, not its Key.
                iFuncBlockIndex = profile.FunctionalBlocks.GetFunctionalBlockIndex(item.FunctionalBlock.Key);
            }

            if (item.IsSystemVariable)//AutoID
            {
                ILONDeviceCaps caps = profile.DeviceCapabilities;
                ILONNetworkNV oNV;
                foreach (ILONNetworkNV nv in caps.GetSystemNVs(JALBERIO.Common.UoM.eMeasureSystem.SI))
                {
                    if (nv.Type.NumericID == item.Type.NumericID)
                    {
                        oNV = nv;
                        return oNV.SelfDocumentation;
                    }
                }
            }

            //Custom                                    
            strSelfDoc = "";
            if (item.FunctionalBlock != null)
                strSelfDoc = "@" + Convert.ToString(iFuncBlockIndex) + "|" + Convert.ToString(item.MemberIndex);                  
            return strSelfDoc;
        }

        /// <summary>
        /// Builds the CP self-documentation as comma-separated fields: applicability as an integer,
        /// an applicability-specific field, scope followed by the literal text \x80, resource
        /// index, type length and a final "1". Any Applicability value outside the three cases adds
        /// no field at all.
        /// </summary>
        public string pBuildSelfDocumentation(ILONNetworkCP item, ILONProfile profile)
        {
            string strSelfDoc = Convert.ToString(Convert.ToInt32(item.Applicability)) + ",";
            switch (item.Applicability)
            {
                case eLONApplicability.AnyContainer:
                    strSelfDoc += ",";
                    break;
                case eLONApplicability.LocalFBLock:
                    {//SelfdDoc Syntax example <Applicability>,<Local CP List>,<Type>,<Persistence>,<String>,<Index list>
                       
                        // LocalFBLock requires item.FunctionalBlock to be set; a null block throws
                        // NullReferenceException here.
                        int iFBlockIndex = profile.FunctionalBlocks.GetFunctionalBlockIndex(item.FunctionalBlock.Key);
                        strSelfDoc += Convert.ToString(iFBlockIndex) + ",";
                    }
                    break;
                case eLONApplicability.OnlyResource:
                    if (item is ILONTuningCP)
                    {
                        int iLinkedNVIndex = -1;
                        IList<int> iLinkedNVIndexList = new List<int>();
                        // Collects the LONIndex of each linked NV that is on the network, keeping
                        // the order of LinkedItems.
                        for (int i = 0; i < ((ILONTuningCP)item).LinkedItems.Count; i++)
                        {
                            if (((ILONTuningCP)item).LinkedItems[i].OnTheNetwork)
                            {
                                iLinkedNVIndex = ((ILONTuningCP)item).LinkedItems[i].LONIndex;
                                iLinkedNVIndexList.Add(iLinkedNVIndex);
                                iLinkedNVIndex = -1;
                            }
                        }
                                                 
                        if (iLinkedNVIndexList.Count > 0)
                        {                            
                            for (int i = 0; i < iLinkedNVIndexList.Count; i++)
                            {
                                int nvIndex = iLinkedNVIndexList[i];
                                strSelfDoc = strSelfDoc + Convert.ToString(nvIndex);
                                
                                // Indices are joined with "." and the last one is closed with ",".
                                // For linked indices 3 and 7 the field becomes "3.7,", so the
                                // whole string reads A,3.7,S\x80,R,L,1, where A and S are the
                                // applicability and scope as integers.
                                if (i == iLinkedNVIndexList.Count - 1)
                                    strSelfDoc = strSelfDoc + ",";
                                else
                                    strSelfDoc = strSelfDoc + ".";
                            }
                        }
                        else
                            strSelfDoc = strSelfDoc + ",";
                    }
                    else
                        strSelfDoc = strSelfDoc + ",";
                    break;
            }

            strSelfDoc = strSelfDoc + Convert.ToString(Convert.ToInt32(item.Scope));
            // This is a verbatim string, so four characters (backslash, x, 8, 0) are appended, not
            // a single character with code 0x80.
            strSelfDoc = strSelfDoc + @"\x80" + ",";

            strSelfDoc += Convert.ToString(item.ResourceIndex) + ",";
            // The length comes from the bound network item's type when there is one, and from the
            // CP's own type otherwise.
            if (item.NetworkItem != null)
                strSelfDoc += Convert.ToString(item.NetworkItem.Type.Length) + ",";
            else
                strSelfDoc += Convert.ToString(item.Type.Length) + ",";
            strSelfDoc +=  "1";
            return strSelfDoc;
        }


    }

    /// <summary>
    /// Writes an application element as one root element holding Inputs, Outputs and Attributes
    /// groups. Subclasses change how each group or item is written by overriding
    /// InnerSerializeItems or InnerSerializeItem.
    /// </summary>
    public class ApdProfileSerializer
    {
        protected const string XML_ELEM_PROFILE_DEFAULT = "Profile";
        protected const string XML_ELEM_PROFILE_INPUTS = "Inputs";
        protected const string XML_ELEM_PROFILE_OUTPUTS = "Outputs";
        protected const string XML_ELEM_PROFILE_ATTRIBUTES = "Attributes";
        protected const string XML_ELEM_PROFILE_INPUT = "Input";
        protected const string XML_ELEM_PROFILE_OUTPUT = "Output";
        protected const string XML_ELEM_PROFILE_ATTRIBUTE = "Attribute";

        /// <summary>
        /// Name of the root element, set once by the constructor; the parameterless constructor
        /// sets it to "Profile".
        /// </summary>
        protected string m_sAppElementProfileName;

        public ApdProfileSerializer() : this(XML_ELEM_PROFILE_DEFAULT)
        {
        }

        public ApdProfileSerializer(string defaultName)
        {
            m_sAppElementProfileName = defaultName;
        }

        /// <summary>
        /// Builds the three groups and lets CreateNode assemble them, so the result is null when
        /// the element has no inputs, outputs or attributes.
        /// </summary>
        public virtual XmlElement Serialize(XmlDocument destDoc, JALBERIO.Common.Macro.IApplicationElement oAppElement)
        {
            XmlElement oNewNode;

            XmlElement oInputsEl = InnerSerializeItems(destDoc, oAppElement.Inputs, eDirection.Input);
            XmlElement oOutputsEl = InnerSerializeItems(destDoc, oAppElement.Outputs, eDirection.Output);
            XmlElement oAttributesEl = InnerSerializeItems(destDoc, oAppElement.Attributes, eDirection.Undefined);

            oNewNode = CreateNode(destDoc, oInputsEl, oOutputsEl, oAttributesEl);

            return oNewNode;
        }

        /// <summary>
        /// Adds only non-null groups that have children, always in the order Inputs, Outputs,
        /// Attributes, and returns null when none was added.
        /// </summary>
        protected XmlElement CreateNode(XmlDocument destDoc, XmlElement oInputsEl, XmlElement oOutputsEl, XmlElement oAttributesEl)
        {
            XmlElement oNewNode = destDoc.CreateElement(m_sAppElementProfileName);

            if (oInputsEl != null && oInputsEl.ChildNodes.Count > 0)
                XmlUtility.AppendNode(destDoc, oNewNode, oInputsEl);

            if (oOutputsEl != null && oOutputsEl.ChildNodes.Count > 0)
                XmlUtility.AppendNode(destDoc, oNewNode, oOutputsEl);

            if (oAttributesEl != null && oAttributesEl.ChildNodes.Count > 0)
                XmlUtility.AppendNode(destDoc, oNewNode, oAttributesEl);

            //This is designated to cover when an AE deployed without connection
            if (oNewNode.ChildNodes.Count > 0)
                return oNewNode;

            return null;
        }
       
        /// <summary>
        /// Any direction other than Input or Output is written as Attribute. Items that implement
        /// INetworkItem use ApdApplicationItemSerializer and all others use
        /// ApdInternalItemSerializer.
        /// </summary>
        protected virtual XmlElement InnerSerializeItem(XmlDocument destDoc, JALBERIO.Common.Items.IApplicationItem item)
        {
            string strItemNodeName = XML_ELEM_PROFILE_ATTRIBUTE;
            if (item.Direction == eDirection.Input)
                strItemNodeName = XML_ELEM_PROFILE_INPUT;
            else if (item.Direction == eDirection.Output)
                strItemNodeName = XML_ELEM_PROFILE_OUTPUT;
            ApdApplicationItemSerializer oItemSerializer;
            if (item is JALBERIO.Common.Items.INetworkItem)
                oItemSerializer = new ApdApplicationItemSerializer(strItemNodeName);
            else
                oItemSerializer = new ApdInternalItemSerializer(strItemNodeName);
            return oItemSerializer.Serialize(destDoc, item);
        }

        /// <summary>
        /// Returns null for a null or empty list, which CreateNode then skips. The container name
        /// comes from the direction argument, not from each item's Direction, and every item goes
        /// through the virtual InnerSerializeItem.
        /// </summary>
        protected virtual XmlElement InnerSerializeItems(XmlDocument destDoc, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IApplicationItem> items, eDirection direction)
        {
            XmlElement oNewNode = null;
            XmlElement oItemNode;
            string strContainerNodeName = XML_ELEM_PROFILE_ATTRIBUTES;

            if ((items != null) && (items.Count > 0))
            {
                if (direction == eDirection.Input)
                    strContainerNodeName = XML_ELEM_PROFILE_INPUTS;
                else if (direction == eDirection.Output)
                    strContainerNodeName = XML_ELEM_PROFILE_OUTPUTS;

                oNewNode = destDoc.CreateElement(strContainerNodeName);

                foreach (JALBERIO.Common.Items.IApplicationItem item in items)
                {
                    oItemNode = this.InnerSerializeItem(destDoc, item); //polimorphism for internal vs network variables
                    XmlUtility.AppendNode(destDoc, oNewNode, oItemNode);
                }
            }

            return oNewNode;
        }
    }

    /// <summary>
    /// Macro profile serializer that keeps the base group layout but changes how each item is
    /// written.
    /// </summary>
    public class ApdMacroProfileSerializer : ApdProfileSerializer
    {
        public ApdMacroProfileSerializer() : this(XML_ELEM_PROFILE_DEFAULT)
        {

        }

        public ApdMacroProfileSerializer(string defaultName) : base (defaultName)
        {
            
        }

        /// <summary>
        /// Uses ApdInternalItemSerializer for every item, including network items, so no item is
        /// written with the network-item serializer.
        /// </summary>
        protected override XmlElement InnerSerializeItem(XmlDocument destDoc, JALBERIO.Common.Items.IApplicationItem item)
        {
            string strItemNodeName = XML_ELEM_PROFILE_ATTRIBUTE;
            if (item.Direction == eDirection.Input)
                strItemNodeName = XML_ELEM_PROFILE_INPUT;
            else if (item.Direction == eDirection.Output)
                strItemNodeName = XML_ELEM_PROFILE_OUTPUT;
            ApdApplicationItemSerializer oItemSerializer = new ApdInternalItemSerializer(strItemNodeName); //Colapsed items does not ned network name.
            return oItemSerializer.Serialize(destDoc, item);
        }
    }
}
