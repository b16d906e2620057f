/*
 * Turns a GatewayDevice, with its points, attributes and bindings, into a detached XmlNode tree in
 * one of two formats. SaveGatewayDeviceForFxBuilder writes every point, attribute and binding and
 * marks each selection as "1" or "0". SaveGatewayForAPD passes each point to pSavePointForAPD,
 * which calls pSaveAttributeForAPD, which calls pSaveBindingForAPD for selected bindings only; for
 * Sys91 devices it also drops points and attributes that have no selected binding. Each save
 * method builds its nodes in a new XmlDocument and returns the GwDev element without attaching it,
 * so a caller must import the node before adding it to another document.
 */
using System;
using System.Xml;

using JALBERIO.Common.UoM;
using JALBERIO.Common;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using System.Linq;
using JALBERIO.FX.Types;


namespace JALBERIO.FX.Devices.Gateway
{
    /// <summary>
    /// Class Name - GatewayDeviceManager.cs
    /// Purpose - This class builds the XML for the gateway device when the user is saving it to APD
    /// or FX Builder
    /// </summary>
    public class GatewayDeviceManager
    {
        private string m_strDbPath;
        private JALBERIO.Common.UoM.MeasureSystem m_eMeasureSystem;
        private TypeBuilderEx m_oTypeBuilderEx;

        /// <summary>
        /// GatewayDeviceManager Constructor.
        /// </summary>
        /// <param name="strDbPath"></param>
        /// <param name="strMeasureSystem"></param>
        public GatewayDeviceManager(string strDbPath, string strMeasureSystem)
        {
            m_strDbPath = strDbPath;
            // The name is upper-cased before Enum.Parse, so a lower-case name still matches an
            // upper-case member. A name that matches no member makes Enum.Parse throw
            // ArgumentException, and a null strMeasureSystem throws on ToUpper, so construction
            // fails in both cases.
            m_eMeasureSystem = (MeasureSystem)Enum.Parse(typeof(MeasureSystem), strMeasureSystem.ToUpper());           

            DBConnections DB = new DBConnections(strDbPath);
            // DBConnections is built from the same database path, and only its SNVTFile value is
            // handed to TypeBuilderEx.GetInstance.
            m_oTypeBuilderEx = JALBERIO.FX.Types.TypeBuilderEx.GetInstance(DB.SNVTFile);
        }

        /// <summary>
        /// Creates a XmlNode from the GatewayDevice Object. This node has all info on the gateway device
        /// bindings and any user selections that may have been done. This is used to import into an external
        /// application
        /// </summary>
        /// <param name="Gateway">GatewayDevice</param>
        /// <returns>XmlNode</returns>
        public XmlNode SaveGatewayDeviceForFxBuilder(GatewayDevice Gateway)
        {
            XmlDocument xmldoc = new XmlDocument();
            XmlNode gNode, pNode, attNode,attNodes,bindNode,bindNodes,pointsNode;

            // A single string serves as the "0"/"1" flag at every level. It is reset to "0" before
            // each point, attribute and binding so that a "1" from the previous item does not
            // carry over.
            string str = "0";

            gNode = xmldoc.CreateNode(XmlNodeType.Element, "GwDev", "");
            XMLUtility.AddAttribute(xmldoc, gNode, "Name", Gateway.DeviceName);
            XMLUtility.AddAttribute(xmldoc, gNode, "Key", Gateway.Key);
            XMLUtility.AddAttribute(xmldoc, gNode, "Protocol", Gateway.DeviceTypeEnum.ToString());
            // Address is called directly, so it must not be null. GatewayDevice starts it as an
            // empty string, but its setter accepts null.
            XMLUtility.AddAttribute(xmldoc, gNode, "Address", Gateway.Address.ToString());

            // The Type attribute is left out entirely when the subtype is null or empty, rather
            // than being written as an empty value.
            if (Gateway.DevSubType != null && Gateway.DevSubType != "")
                XMLUtility.AddAttribute(xmldoc, gNode, "Type", Gateway.DevSubType);
            
            pointsNode = xmldoc.CreateNode(XmlNodeType.Element, "GwPoints", "");
            // The GatewayDevice constructor does not set Points, so Points must be assigned before
            // saving or this foreach throws.
            foreach (GatewayPoint gwPoint in Gateway.Points)
            {
                str = "0";
                pNode = xmldoc.CreateNode(XmlNodeType.Element, "GwPoint", "");
                XMLUtility.AddAttribute(xmldoc, pNode, "Name", gwPoint.ShortName);
                XMLUtility.AddAttribute(xmldoc, pNode, "Description", gwPoint.Name);
                XMLUtility.AddAttribute(xmldoc, pNode, "Region", gwPoint.Region);
                XMLUtility.AddAttribute(xmldoc, pNode, "ItemNum", gwPoint.ItemNumber);

                attNodes = xmldoc.CreateNode(XmlNodeType.Element, "GwAtts", "");
                foreach (GatewayDeviceAttribute gwAtt in gwPoint.Attributes)
                {
                    str = "0";
                    attNode = xmldoc.CreateNode(XmlNodeType.Element, "GwAtt", "");                    
                    XMLUtility.AddAttribute(xmldoc, attNode, "Name", gwAtt.ShortName);
                    XMLUtility.AddAttribute(xmldoc, attNode, "Description", gwAtt.Description);
                    if (gwAtt.Selected)
                        str = "1";
                    XMLUtility.AddAttribute(xmldoc, attNode, "Selected", str);
                    XMLUtility.AddAttribute(xmldoc, attNode, "ID", gwAtt.AttributeNumber);
                    // GwObjID is written only when it is positive. A zero or negative ID leaves
                    // the attribute off.
                    if(gwAtt.GatewayObjectID > 0)
                        XMLUtility.AddAttribute(xmldoc, attNode, "GwObjID", gwAtt.GatewayObjectID.ToString());
                    XMLUtility.AddAttribute(xmldoc, attNode, "Snvt", gwAtt.SNVTType);
                    XMLUtility.AddAttribute(xmldoc, attNode, "SnvtList", gwAtt.SNVTCompatibleList);

                    bindNodes = xmldoc.CreateNode(XmlNodeType.Element, "GwBinds", "");
                    foreach (GwAttributeBinding bind in gwAtt.Bindings)
                    {
                        str = "0";
                        bindNode = xmldoc.CreateNode(XmlNodeType.Element, "GwBind", "");

                        XMLUtility.AddAttribute(xmldoc, bindNode, "BindType", bind.BindTypeID);
                        // N2Cmd and IOMode must both be non-null, because only their IDs are
                        // written, as strings.
                        XMLUtility.AddAttribute(xmldoc, bindNode, "ProtocolCommand", bind.N2Cmd.ID.ToString());
                        XMLUtility.AddAttribute(xmldoc, bindNode, "Mode", bind.IOMode.ID.ToString());
                        XMLUtility.AddAttribute(xmldoc, bindNode, "Reference", bind.Reference);
                        if (bind.Selected)
                            str = "1";
                        XMLUtility.AddAttribute(xmldoc, bindNode, "Selected", str);

                        //Export Attribute Default Value
                        if (bind.BindTypeEnum == BindingTypes.Attribute && bind.Selected)
                        {
                            // DefaultValue is written only for selected bindings of type
                            // Attribute. An IEnumValue is stored as its numeric form from
                            // ToNumeric, and any other value as ToString, so Value must be
                            // non-null for such bindings.
                            if (bind.Value is IEnumValue)
                            {
                                IEnumValue genericEnum = (IEnumValue)bind.Value;
                                int numIndex = genericEnum.ToNumeric();
                                XMLUtility.AddAttribute(xmldoc, bindNode, "DefaultValue", numIndex.ToString());
                                
                            }
                            else
                            {
                                XMLUtility.AddAttribute(xmldoc, bindNode, "DefaultValue", bind.Value.ToString());
                            }
                        }

                        bindNodes.AppendChild(bindNode);
                    }
                    // GwBinds is appended even when it has no children, so in this format every
                    // GwAtt carries a GwBinds element.
                    attNode.AppendChild(bindNodes);
                    attNodes.AppendChild(attNode);
                }
                
                // The same rule holds one level up: every GwPoint gets a GwAtts child, even an
                // empty one.
                pNode.AppendChild(attNodes);

                pointsNode.AppendChild(pNode);
            }

            // The GwPoints container is attached after all points are built. A device with no
            // points still gets an empty GwPoints element.
            gNode.AppendChild(pointsNode);

            return gNode;
        }


        /// <summary>
        /// Creates a XmlNode from the GatewayDevice Object. This node has all info on the gateway device
        /// bindings and any user selections that may have been done. This is used to export the info into APD
        /// so the user can choose the device later when they are making bindings
        /// </summary>
        /// <param name="oGatewayDevice">GatewayDevice</param>
        /// <returns>XmlNode</returns>
        public XmlNode SaveGatewayForAPD(GatewayDevice oGatewayDevice)
        {
            XmlDocument oXmlDoc = new XmlDocument();
            XmlNode oGwDevNode = oXmlDoc.CreateNode(XmlNodeType.Element, "GwDev", "");
            XMLUtility.AddAttribute(oXmlDoc, oGwDevNode, "Name", oGatewayDevice.DeviceName);
            XMLUtility.AddAttribute(oXmlDoc, oGwDevNode, "Protocol", oGatewayDevice.DeviceTypeEnum.ToString());
            // This format writes Key last, after Type, while the FxBuilder format writes it
            // second. XML does not give meaning to attribute order.
            XMLUtility.AddAttribute(oXmlDoc, oGwDevNode, "Address", oGatewayDevice.Address.ToString());
            if (!String.IsNullOrEmpty(oGatewayDevice.DevSubType))
            {
                XMLUtility.AddAttribute(oXmlDoc, oGwDevNode, "Type", oGatewayDevice.DevSubType);
            }
            XMLUtility.AddAttribute(oXmlDoc, oGwDevNode, "Key", oGatewayDevice.Key);

            XmlNode oGwPointsNode = oXmlDoc.CreateNode(XmlNodeType.Element, "GwPoints", "");

            foreach (GatewayPoint oGwPoint in oGatewayDevice.Points)
            {
                // Sys91 points are kept only when some binding of some attribute is selected. They
                // get ItemNum and an explicit Selected of "1" or "0", but no Region. Points of
                // other device types are always written, with Region and ItemNum but no Selected.
                if (oGatewayDevice.DeviceTypeEnum == DeviceTypes.Sys91)
                {
                    if (oGwPoint.IsSomeBindingOfSomeAttributeSelected())
                    {
                        // The returned GwPoint already holds its GwAtts child. The attributes
                        // added here still go on the GwPoint element itself.
                        XmlNode oNewGwPntNode = pSavePointForAPD(oXmlDoc, oGwPoint);
                        XMLUtility.AddAttribute(oXmlDoc, oNewGwPntNode, "ItemNum", oGwPoint.ItemNumber);
                        XMLUtility.AddAttribute(oXmlDoc, oNewGwPntNode, "Selected", (oGwPoint.Selected == true)? "1" : "0");
                        oGwPointsNode.AppendChild(oNewGwPntNode);
                    }
                }
                else
                {
                    XmlNode oNewGwPntNode = pSavePointForAPD(oXmlDoc, oGwPoint);
                    XMLUtility.AddAttribute(oXmlDoc, oNewGwPntNode, "Region", oGwPoint.Region);
                    XMLUtility.AddAttribute(oXmlDoc, oNewGwPntNode, "ItemNum", oGwPoint.ItemNumber);
                    oGwPointsNode.AppendChild(oNewGwPntNode);
                }
            }

            oGwDevNode.AppendChild(oGwPointsNode);
            return oGwDevNode;
        }

        /// <summary>
        /// creates a XmlNode that holds GatewayDeviceAttribute info
        /// </summary>
        /// <param name="oXmlDoc">XmlDocument</param>
        /// <param name="oGwAttribute">GatewayDeviceAttribute</param>
        /// <returns>XmlNode</returns>
        private XmlNode pSaveAttributeForAPD(XmlDocument oXmlDoc, GatewayDeviceAttribute oGwAttribute)
        {
            XmlNode oBindingNode = null;
            XmlNode oGwAttributeNode = oXmlDoc.CreateNode(XmlNodeType.Element, "GwAtt", "");
            XMLUtility.AddAttribute(oXmlDoc, oGwAttributeNode, "Name", oGwAttribute.ShortName);
            
            // only save binding information if atleast one of the bindings of attribute selected. 
            bool bBindingSelected = false;
            // A first pass finds out whether any binding is selected, so that the GwBinds
            // container is created only when it will have children.
            foreach (GwAttributeBinding oBinding in oGwAttribute.Bindings)
            {
                if (oBinding.Selected == true)
                {
                    bBindingSelected = true;
                    break;
                }
            }

            if(oGwAttribute.GatewayObjectID > 0)
            {
                XMLUtility.AddAttribute(oXmlDoc, oGwAttributeNode, "GwObjID", oGwAttribute.GatewayObjectID.ToString());
            }
            XmlNode oBindingsNode = null;
            // When no binding is selected, the attribute has no GwBinds element at all, unlike the
            // FxBuilder format. Example: bindings [unselected, selected] set the flag on the
            // second item, create GwBinds, and the loop below appends one GwBind.
            if (bBindingSelected == true)
            {
                oBindingsNode = oXmlDoc.CreateNode(XmlNodeType.Element, "GwBinds", "");
                oGwAttributeNode.AppendChild(oBindingsNode);
            }

            foreach (GwAttributeBinding oBinding in oGwAttribute.Bindings)
            {
                // oBindingsNode is non-null here because any selected binding has already set
                // bBindingSelected in the first loop, which created the container.
                if (oBinding.Selected == true)
                {
                    oBindingNode = pSaveBindingForAPD(oXmlDoc, oBinding);
                    oBindingsNode.AppendChild(oBindingNode);
                }
            }

            return oGwAttributeNode;
        }

        /// <summary>
        /// Creates a XmlNode with all the Attribute binding information.
        /// </summary>
        /// <param name="oXmlDoc">XmlDocument</param>
        /// <param name="oBinding">GwAttributeBinding</param>
        /// <returns>XmlNode</returns>
        private XmlNode pSaveBindingForAPD(XmlDocument oXmlDoc, GwAttributeBinding oBinding)
        {
            // Unlike the FxBuilder format, this node has no Reference or Selected attribute,
            // because only selected bindings reach it.
            XmlNode oBindingNode = oXmlDoc.CreateNode(XmlNodeType.Element, "GwBind", "");
            XMLUtility.AddAttribute(oXmlDoc, oBindingNode, "BindType", oBinding.BindTypeID);
            XMLUtility.AddAttribute(oXmlDoc, oBindingNode, "ProtocolCommand", oBinding.N2Cmd.ID.ToString());
            XMLUtility.AddAttribute(oXmlDoc, oBindingNode, "Mode", oBinding.IOMode.ID.ToString());

            //Export Attribute Default Value
            if (oBinding.BindTypeEnum == BindingTypes.Attribute && oBinding.Selected)
            {
                if (oBinding.Value is IEnumValue)
                {
                    IEnumValue genericEnum = (IEnumValue)oBinding.Value;
                    int numIndex = genericEnum.ToNumeric();
                    XMLUtility.AddAttribute(oXmlDoc, oBindingNode, "DefaultValue", numIndex.ToString());
                }
                else
                {
                    XMLUtility.AddAttribute(oXmlDoc, oBindingNode, "DefaultValue", oBinding.Value.ToString());
                }
            }

            return oBindingNode;
        }

        /// <summary>
        /// Creates a XmlNode that has all the points on the gateway device
        /// </summary>
        /// <param name="oXmlDoc">XmlDocument</param>
        /// <param name="oGwPoint">GatewayPoint</param>
        /// <returns>XmlNode</returns>
        private XmlNode pSavePointForAPD(XmlDocument oXmlDoc, GatewayPoint oGwPoint)
        {
            XmlNode oAttributeNode = null;
            XmlNode oPointNode = oXmlDoc.CreateNode(XmlNodeType.Element, "GwPoint", "");
            XMLUtility.AddAttribute(oXmlDoc, oPointNode, "Name", oGwPoint.ShortName);
            XMLUtility.AddAttribute(oXmlDoc, oPointNode, "Description", oGwPoint.Name);
            XmlNode oAttributesNode = oXmlDoc.CreateNode(XmlNodeType.Element, "GwAtts", "");
            // The device type is read through oGwPoint.GwDevice, so each point must have its
            // GwDevice set. Otherwise this loop throws on the first attribute.
            foreach (GatewayDeviceAttribute oGwAttribute in oGwPoint.Attributes)
            {
                //only save the point and atts info, if some selection has been done by the user.
                if (oGwPoint.GwDevice.DeviceTypeEnum == DeviceTypes.Sys91)
                {
                    // For Sys91, an attribute with no selected binding is skipped. A kept
                    // attribute gets ID and an explicit Selected of "1" or "0".
                    if (oGwAttribute.IsSomeBindingSelected())
                    {
                        oAttributeNode = pSaveAttributeForAPD(oXmlDoc, oGwAttribute);
                        XMLUtility.AddAttribute(oXmlDoc, oAttributeNode, "ID", oGwAttribute.AttributeNumber);
                        // The node is appended before Selected is added. This still works because
                        // the appended node is the same object that receives the attribute.
                        oAttributesNode.AppendChild(oAttributeNode);
                        XMLUtility.AddAttribute(oXmlDoc, oAttributeNode, "Selected", (oGwAttribute.Selected == true) ? "1" : "0");
                    }
                }
                else
                {
                    oAttributeNode = pSaveAttributeForAPD(oXmlDoc, oGwAttribute);
                    XMLUtility.AddAttribute(oXmlDoc, oAttributeNode, "ID", oGwAttribute.AttributeNumber);
                    // For other device types, Selected is written only when it is true. An
                    // unselected attribute has no Selected attribute rather than "0".
                    if (oGwAttribute.Selected)
                    {
                        XMLUtility.AddAttribute(oXmlDoc, oAttributeNode, "Selected", "1");
                    }
                    oAttributesNode.AppendChild(oAttributeNode);
                }
            }
            // GwAtts is attached even when every attribute was skipped. A Sys91 point reaching
            // here has at least one selected binding, so this normally leaves it non-empty.
            oPointNode.AppendChild(oAttributesNode);

            return oPointNode;
        }
    }
}
