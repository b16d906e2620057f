/*
 * Turns a macro container into XML. Serialize returns an O_Macro header element, then appends an
 * I_AppObject profile of the container's own attributes, inputs and outputs. After that it appends
 * an I_Configuration element holding each contained object and the container's connections.
 * Contained objects are routed by their uppercased SwID to a per-kind object serializer, and
 * nested macros come back through a new ApdMacroSerializer, so nesting recurses. Each profile item
 * records its position, values and type ids, chosen by its category and direction, plus a RefersTo
 * list of links whose keys keep only the text after the last slash.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.Common.Macro;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FX.Applications.Data.Serializers5.Objects;
using JALBERIO.Utilities.Drawing;
using JALBERIO.Utilities.Xml;



namespace JALBERIO.FX.Applications.Data.Serializers5
{
    public class ApdMacroSerializer : ApdContainerSerializer
    {
        /// <summary>
        /// Upper-case SwID values. The switch in pSeriarizeInnerConfiguration compares each
        /// element's uppercased SwID with them, so a lower-case entry here would never match.
        /// </summary>
        internal const string SW_ID_OBJ_MACRO = "O_MACRO";
        internal const string SW_ID_OBJ_PLC = "O_PLC_ID";
        internal const string SW_ID_OBJ_GATEWAY = "O_GATEWAY_ID";
        internal const string SW_ID_OBJ_ROOM_SNSR = "O_NRMSENS_ID";
        internal const string SW_ID_OBJ_XT_XP = "O_XT9100_ID";

        public ApdMacroSerializer() : base()
        {
        }

        /// <summary>
        /// The header element is the returned root. The profile and the inner configuration are
        /// appended to it in that order, each only when it is non-null.
        /// </summary>
        public override XmlElement Serialize(XmlDocument destDoc, IContainerElement oContainer)
        {
            XmlElement ret = SerializeHeader(destDoc, oContainer);
            XmlElement oEl = SerializeProfile(destDoc, oContainer);
            if (oEl != null)
            {
                ret.AppendChild(oEl);
            }
            oEl = pSeriarizeInnerConfiguration(destDoc, oContainer);
            if (oEl != null)
            {
                ret.AppendChild(oEl);
            }
            return ret;
        }

        /// <summary>
        /// Builds I_Configuration with an AppObjects child holding one element per contained
        /// application element, in AppElements order, followed by the connections element if
        /// ApdConnectionSerializer yields one. AppObjects is appended even when the container holds
        /// no elements.
        /// </summary>
        private XmlElement pSeriarizeInnerConfiguration(XmlDocument destDoc, IContainerElement oContainer)
        {
            XmlElement oConfigEl = destDoc.CreateElement("I_Configuration");
            XmlElement oObjectsEl = destDoc.CreateElement("AppObjects");
            oConfigEl.AppendChild(oObjectsEl);
            foreach (IApplicationElement oElement in oContainer.AppElements)
            {
                ApdAppObjectSerializer oObjSerializer;
                // ToUpper makes the match case-insensitive, so an SwID of o_plc_id selects the PLC
                // serializer. Any SwID not listed in the cases falls through to the base object
                // serializer.
                switch (oElement.SwID.ToUpper())
                {
                    case SW_ID_OBJ_GATEWAY:
                        {
                            oObjSerializer = new ApdGatewayObjectSerializer();
                            break;
                        }

                    // A nested macro object goes to ApdMacroObjectSerializer, which serializes it
                    // with a new ApdMacroSerializer, so nested macros are followed recursively to
                    // any depth.
                    case SW_ID_OBJ_MACRO:
                        {
                            oObjSerializer = new ApdMacroObjectSerializer();
                            break;
                        }

                    case SW_ID_OBJ_PLC:
                        {
                            oObjSerializer = new ApdPLCObjectSerializer();
                            break;
                        }

                    case SW_ID_OBJ_XT_XP:
                        {
                            oObjSerializer = new ApdXTXPObjectSerializer();
                            break;
                        }

                    default:
                        {
                            oObjSerializer = new ApdAppObjectSerializer();
                            break;
                        }
                }

                XmlElement oObjEl = oObjSerializer.Serialize(destDoc, oElement);
                oObjectsEl.AppendChild(oObjEl);
            }

            {
                // Connections are placed after AppObjects inside I_Configuration, and only when
                // the connection serializer returns an element.
                var withBlock = new ApdConnectionSerializer();
                XmlElement oEl = withBlock.SerializePart(destDoc, oContainer);
                if (oEl != null)
                {
                    oConfigEl.AppendChild(oEl);
                }

                return oConfigEl;
            }
        }

        /// <summary>
        /// IsApplication is set only when the container is also an IDeviceApplication. Otherwise
        /// the attribute is absent rather than written as 0.
        /// </summary>
        public override XmlElement SerializeHeader(XmlDocument destDoc, IContainerElement oContainer)
        {
            XmlElement oContEl = destDoc.CreateElement("O_Macro");
            if (oContainer is JALBERIO.Common.Application.IDeviceApplication)
            {
                oContEl.SetAttribute("IsApplication", "1");
            }

            XmlUtility.AddNode(destDoc, oContEl, "UserName", oContainer.UserName);
            // The container must also implement ICanvasElement, since its Location is read through
            // a cast that throws InvalidCastException otherwise.
            GraphicPoint oLocation = ((JALBERIO.Common.Drawing.ICanvasElement)oContainer).Location;
            XmlUtility.AddNode(destDoc, oContEl, "X_Position", oLocation.X.ToString());
            XmlUtility.AddNode(destDoc, oContEl, "Y_Position", oLocation.Y.ToString());
            // The object count comes from the container's statistics and is written as decimal
            // text.
            XmlUtility.AddNode(destDoc, oContEl, "NumberOfObjects", oContainer.Statistics.NumberOfObjects.ToString());
            XmlUtility.AddNode(destDoc, oContEl, "Name", oContainer.Name);
            XmlUtility.AddNode(destDoc, oContEl, "Description", oContainer.Description);
            return oContEl;
        }

        /// <summary>
        /// Always returns an I_AppObject element, which may be empty. Attributes, InReferences and
        /// OutReferences are added in that order, each only when the matching collection has at
        /// least one item.
        /// </summary>
        public override XmlElement SerializeProfile(XmlDocument destDoc, IContainerElement oContainer)
        {
            XmlElement oConfigProfEl = destDoc.CreateElement("I_AppObject");
            XmlElement oAttributesEl, oInputEl, oOutputEl;

            if (oContainer.Attributes.Count > 0)
            {
                oAttributesEl = destDoc.CreateElement("Attributes");
                pSerializeItems(oContainer, oContainer.Attributes, destDoc, oAttributesEl);
                oConfigProfEl.AppendChild(oAttributesEl);
            }

            if (oContainer.Inputs.Count > 0)
            {
                oInputEl = destDoc.CreateElement("InReferences");
                pSerializeItems(oContainer, oContainer.Inputs, destDoc, oInputEl);
                oConfigProfEl.AppendChild(oInputEl);
            }

            if (oContainer.Outputs.Count > 0)
            {
                oOutputEl = destDoc.CreateElement("OutReferences");
                pSerializeItems(oContainer, oContainer.Outputs, destDoc, oOutputEl);
                oConfigProfEl.AppendChild(oOutputEl);
            }

            return oConfigProfEl;
        }

        /// <summary>
        /// Appends one child per item, in collection order, to the group element that
        /// SerializeProfile created.
        /// </summary>
        private void pSerializeItems(IContainerElement oContainer, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IApplicationItem> oItems, XmlDocument destDoc,
                                    XmlElement parentEl)
        {

            foreach (JALBERIO.Common.Items.IApplicationItem oItem in oItems)
            {
                parentEl.AppendChild(pSerializeSingleItem(oContainer, oItem, destDoc));
            }
        }

        private XmlElement pSerializeSingleItem(IContainerElement oContainer, JALBERIO.Common.Items.IApplicationItem oItem, XmlDocument destDoc)
        {
            // The item's Name becomes the element name, so it must be a valid XML name or
            // CreateElement throws.
            XmlElement oItemEl = destDoc.CreateElement(oItem.Name);
            XmlUtility.AddNode(destDoc, oItemEl, "Position", ((JALBERIO.Common.Drawing.ICanvasElement)oItem).Location.ToString(','));
            JALBERIO.Common.Objects.Items.IMacroAttribute oAttr;
            // Three branches choose the content: the attribute category is checked first, then
            // output direction, and anything else is handled as an input. After the branch, every
            // item gets a RefersTo attempt.
            if (oItem.ItemCategory == JALBERIO.Common.Items.eItemCategory.Attribute)
            {
                oAttr = (JALBERIO.Common.Objects.Items.IMacroAttribute)oItem;
                XmlUtility.AddNode(destDoc, oItemEl, "Value", ApdApplicationItemSerializer. GetSerializedValue(oItem.Value, true));
                // SNVTType is written only for a known type with a positive NumericID; a zero id
                // omits the node.
                if (oAttr.Type != null && oAttr.Type.NumericID > 0)
                {
                    XmlUtility.AddNode(destDoc, oItemEl, "SNVTType", oAttr.Type.NumericID.ToString());
                }

                if (oAttr.DefaultValue != null)
                {
                    XmlUtility.AddNode(destDoc, oItemEl, "DefaultValue", ApdApplicationItemSerializer.GetSerializedValue(oAttr.DefaultValue, true));
                }

                // Plain attributes get no marker. Unit-dependent ones get UnitDependent=1, and
                // device-dependent ones get DeviceDependent naming their hardware channel kind.
                switch (oAttr.AttributeType)
                {
                    case JALBERIO.Common.Objects.eAttributeType.Attribute:
                        {
                            break;
                        }

                    case JALBERIO.Common.Objects.eAttributeType.UnitDependent:
                        {
                            oItemEl.SetAttribute("UnitDependent", "1");
                            break;
                        }

                    case JALBERIO.Common.Objects.eAttributeType.DeviceDependent:
                        {
                            string sHWType = "";
                            // A HwAttributeType not listed below leaves sHWType empty, so
                            // DeviceDependent is still written, but with an empty value.
                            switch (oAttr.HwAttributeType)
                            {
                                case JALBERIO.Common.Objects.eHwAttributeType.AIChannel:
                                    {
                                        sHWType = "AIChannel";
                                        break;
                                    }

                                case JALBERIO.Common.Objects.eHwAttributeType.AISetup:
                                    {
                                        sHWType = "AISetup";
                                        break;
                                    }

                                case JALBERIO.Common.Objects.eHwAttributeType.AOChannel:
                                    {
                                        sHWType = "AOChannel";
                                        break;
                                    }

                                case JALBERIO.Common.Objects.eHwAttributeType.AOSetup:
                                    {
                                        sHWType = "AOSetup";
                                        break;
                                    }

                                case JALBERIO.Common.Objects.eHwAttributeType.DIChannel:
                                    {
                                        sHWType = "DIChannel";
                                        break;
                                    }

                                case JALBERIO.Common.Objects.eHwAttributeType.DOChannel:
                                    {
                                        sHWType = "DOChannel";
                                        break;
                                    }
                            }

                            oItemEl.SetAttribute("DeviceDependent", sHWType);
                            break;
                        }
                }
            }
            else if (oItem.Direction == JALBERIO.Common.Items.eDirection.Output)
            {
                // Only display-category outputs carry IsDisplayable and their current value,
                // serialized with false where attributes pass true. Other outputs go straight to
                // Mandatory.
                if (oItem.ItemCategory == JALBERIO.Common.Items.eItemCategory.Display)
                {
                    XmlUtility.AddNode(destDoc, oItemEl, "IsDisplayable", "1");
                    XmlUtility.AddNode(destDoc, oItemEl, "Value",ApdApplicationItemSerializer.GetSerializedValue(oItem.Value, false));
                }

                XmlUtility.AddNode(destDoc, oItemEl, "Mandatory", (((JALBERIO.Common.Items.IInternalItem)oItem).IsMandatory ? "1" : "0"));
                // The connected type id is computed once. It serves both as a fallback for the
                // compatibility list and as SNVTType. SNVTCompatibilityList is written even when
                // it ends up empty.
                string sConnectedType = pGetItemConnectedType(oItem);
                string sComp = pGetCompatibleList(oContainer, oItem, sConnectedType);
                XmlUtility.AddNode(destDoc, oItemEl, "SNVTCompatibilityList", sComp);
                if (!string.IsNullOrEmpty(sConnectedType))
                {
                    XmlUtility.AddNode(destDoc, oItemEl, "SNVTType", sConnectedType);
                }
            }
            else
            {
                // Items that are neither attributes nor outputs are treated as inputs, and they
                // must implement IInternalItem and IConnectionItem for these casts.
                XmlUtility.AddNode(destDoc, oItemEl, "DisplayWritable", (((JALBERIO.Common.Items.IInternalItem)oItem).IsUIWritable ? "1" : "0"));
                if (((JALBERIO.Common.Items.IConnectionItem)oItem).ConnectedType != null)
                {
                    XmlUtility.AddNode(destDoc, oItemEl, "SNVTConnectedItem", ((JALBERIO.Common.Items.IConnectionItem)oItem).ConnectedType.NumericID.ToString());
                }
            }

            // RefersTo is attempted for every item; pAddRefersToNode attaches it only when at
            // least one link was written.
            pAddRefersToNode(oContainer, destDoc, oItemEl, "RefersTo", oItem);
            // Only output items walk their struct fields, and the display category decides whether
            // the field values are written too.
            if (oItem.Direction == JALBERIO.Common.Items.eDirection.Output && oItem.Type is JALBERIO.Common.Types.IStructType)
            {
                pAddFields(oContainer, destDoc, oItemEl, "Fields", ((JALBERIO.Common.Items.IStructItem)oItem).Fields, oItem.ItemCategory == JALBERIO.Common.Items.eItemCategory.Display);
            }

            return oItemEl;
        }

        /// <summary>
        /// Returns the first non-empty of three sources: the target's calculated compatibility
        /// list, then the connected type id, then the device's supported SNVT list when the
        /// container is a device application. For example, with no calculated list and a connected
        /// type id of 105, the result is "105".
        /// </summary>
        private string pGetCompatibleList(IContainerElement oContainer, JALBERIO.Common.Items.IApplicationItem oItem,
                                         string sConnectedType)
        {
            string ret = "";
            // Requires the item to implement ITarget. A null list leaves ret empty, so the
            // connected type is tried next.
            JALBERIO.Common.Types.ITypeInfoList oCalcComp = ((JALBERIO.Common.Items.ITarget)oItem).GetCalculatedCompatibilityList();
            if (oCalcComp != null)
            {
                ret = oCalcComp.ToString();
            }
            if (string.IsNullOrEmpty(ret))
            {
                ret = sConnectedType;
            }

            if (string.IsNullOrEmpty(ret) && oContainer is JALBERIO.Common.Application.IDeviceApplication)
            {
                // Reached only when both earlier sources gave nothing; the device's SupportedSNVTs
                // text becomes the result.
                JALBERIO.Common.Devices.IDevice oDevice = ((IDeviceApplication)oContainer).Device;
                ret = oDevice.SupportedSNVTs.ToString();
            }
            return ret;
        }

        /// <summary>
        /// Returns the connected type's NumericID as decimal text, or an empty string when no type
        /// is connected, which callers test with IsNullOrEmpty.
        /// </summary>
        private string pGetItemConnectedType(JALBERIO.Common.Items.IApplicationItem oItem)
        {
            string ret = "";
            if (((JALBERIO.Common.Items.IConnectionItem)oItem).ConnectedType != null)
            {
                ret = ((JALBERIO.Common.Items.IConnectionItem)oItem).ConnectedType.NumericID.ToString();
            }

            return ret;
        }

        /// <summary>
        /// Writes one child per field under a new nodeName element, recursing into struct-typed
        /// fields with the same bShowValue, so a struct within a struct yields nested Fields
        /// elements. The Fields element is attached before any field is added, so it exists even
        /// for a struct with no fields.
        /// </summary>
        private void pAddFields(IContainerElement oContainer, XmlDocument destDoc, XmlElement oItemEl, string nodeName,
                               JALBERIO.Common.Items.IFieldItems iFieldItems, bool bShowValue)
        {
            bool bExp = false;
            XmlElement oFieldsEl = destDoc.CreateElement(nodeName);
            oItemEl.AppendChild(oFieldsEl);
            JALBERIO.Common.Items.IApplicationItem oFld;
            foreach (JALBERIO.Common.Items.IFieldItem oFieldItem in iFieldItems) {
				oFld = (JALBERIO.Common.Items.IApplicationItem) oFieldItem;
                XmlElement oEl;
				if (bShowValue)
				{
					oEl = XmlUtility.AddNode(destDoc, oFieldsEl, oFld.Name, ApdApplicationItemSerializer.GetSerializedValue(oFld.Value, false));
				}
				else
				{
					oEl = XmlUtility.AddNode(destDoc, oFieldsEl, oFld.Name);
				}

                // Expanded=1 goes on the Fields element, not on the field, as soon as any one
                // field has links. A later field without links does not clear it.
                bExp = pAddRefersToNode(oContainer, destDoc, oEl, "RefersTo", oFld);
                if (bExp)
                {
                    oFieldsEl.SetAttribute("Expanded", "1");
                }

                if (oFld.Type is JALBERIO.Common.Types.IStructType)
                {
                    pAddFields(oContainer, destDoc, oEl, "Fields", ((JALBERIO.Common.Items.IStructItem)oFld).Fields, bShowValue);
                }
            }
        }

        /// <summary>
        /// Outputs and attributes act as sources and write one Link per non-null target. Any other
        /// item acts as a target and writes at most one Link, to its source. Each Link holds the
        /// linked item's truncated key plus either the continuation coordinates or, when there is
        /// no continuation, the target's extra points. Returns true only when RefersTo got a link
        /// and was attached to oItemEl.
        /// </summary>
        private bool pAddRefersToNode(IContainerElement oContainer, XmlDocument destDoc, XmlElement oItemEl, string nodeName,
                                       JALBERIO.Common.Items.IApplicationItem oItem)
        {

            XmlElement oRefersEl = destDoc.CreateElement(nodeName);
            JALBERIO.Common.Items.ISource oSrc;
            if (oItem.Direction == JALBERIO.Common.Items.eDirection.Output || oItem.ItemCategory == JALBERIO.Common.Items.eItemCategory.Attribute)
            {
                oSrc = (JALBERIO.Common.Items.ISource)oItem;
                foreach (JALBERIO.Common.Items.ITarget oTrgt in oSrc.Targets)
                {
                    XmlElement oLinkEl, oCoordEl;
                    JALBERIO.Common.Drawing.IContinuation oCont;
                    if (oTrgt != null)
                    {
                        oLinkEl = destDoc.CreateElement("Link");
                        XmlUtility.AddNode(destDoc, oLinkEl, "LinkKey", pTruncKey(((JALBERIO.Common.Items.IApplicationItem)oTrgt).Key));
                        JALBERIO.Common.Drawing.IGraphicTarget oGTrgt = (JALBERIO.Common.Drawing.IGraphicTarget)oTrgt;
                        oCont = oContainer.Continuations.GetContinuation(oSrc, oTrgt);
                        // The continuation serializer is called even when oCont is null, but its
                        // result is appended only when a continuation exists.
                        oCoordEl = m_ContinuationSerializer.SerializePart(destDoc, oCont, oTrgt);
                        if (oCont != null)
                        {
                            oLinkEl.AppendChild(oCoordEl);
                        }
                        else
                        {
                            string sExtra = ApdConnectionSerializer.SerializeExtrapoint(oGTrgt);
                            if (!string.IsNullOrEmpty(sExtra))
                            {
                                XmlUtility.AddNode(destDoc, oLinkEl, "ExtraPoints", sExtra);
                            }
                        }

                        if (oLinkEl.ChildNodes.Count > 0)
                        {
                            oRefersEl.AppendChild(oLinkEl);
                        }
                    }
                }
            }
            else
            {
                // Here the item is treated as a target, so only its single Source is followed.
                JALBERIO.Common.Items.ITarget oTrgt = (JALBERIO.Common.Items.ITarget)oItem;
                JALBERIO.Common.Items.ISource oSrc2 = oTrgt.Source;
                JALBERIO.Common.Drawing.IGraphicTarget oGTrgt = (JALBERIO.Common.Drawing.IGraphicTarget)oTrgt;
                if (oSrc2 != null)
                {
                    XmlElement oLinkEl = destDoc.CreateElement("Link");
                    XmlUtility.AddNode(destDoc, oLinkEl, "LinkKey", pTruncKey(((JALBERIO.Common.Items.IApplicationItem)oSrc2).Key));
                    JALBERIO.Common.Drawing.IContinuation oCont = oContainer.Continuations.GetContinuation(oSrc2, oTrgt);
                    XmlElement oCoordEl = m_ContinuationSerializer.SerializePart(destDoc, oCont, oTrgt);
                    if (oCont != null)
                    {
                        oLinkEl.AppendChild(oCoordEl);
                    }
                    else
                    {
                        string sExtra = ApdConnectionSerializer.SerializeExtrapoint(oGTrgt);
                        if (!string.IsNullOrEmpty(sExtra))
                        {
                            XmlUtility.AddNode(destDoc, oLinkEl, "ExtraPoints", sExtra);
                        }
                    }

                    if (oLinkEl.ChildNodes.Count > 0)
                    {
                        oRefersEl.AppendChild(oLinkEl);
                    }
                }
            }

            if (oRefersEl.ChildNodes.Count > 0)
            {
                oItemEl.AppendChild(oRefersEl);
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Keeps the text after the last '/'. For "a/b/c" the position is 3 and "c" is kept; with
        /// no slash LastIndexOf gives -1, so the whole key is kept.
        /// </summary>
        private string pTruncKey(string sKey)
        {
            int pos = sKey.LastIndexOf("/");

            return sKey.Substring(pos + 1);
        }
    }


}
