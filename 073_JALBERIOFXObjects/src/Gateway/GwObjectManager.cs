/*
 * Turns gateway devices into gateway objects and moves those objects to and from XML.
 * CreateGatewayObjects walks the selected attributes of each device point and packs their selected
 * bindings into as many objects as the input, output and attribute limits require, using one
 * GwObjectSimulator per object to count what has been placed. Every new object starts with the
 * Address and Disable inputs, and each attribute records the number of the object it went to.
 * Build reads one object back from an XML string whose items carry their N2 data as XML
 * attributes, and GetGatewayObjectsXmlStream writes a list of objects as nested elements. The
 * limits are set only by the three-argument constructor.
 */
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Devices.Gateway;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Items;

namespace JALBERIO.FX.Objects.Gateway
{
    public class GwObjectManager
    {
        private const string K_DISPLAY_WRITABLE = "DisplayWritable";
        private const string K_SNVT_TYPE = "SNVTType";
        private const string K_PROTOCOL = "Protocol";
        private const string K_IO_MODE = "Mode";
        private const string K_BIT_SET = "BitSet";
        private const string K_VALUE = "Value";
        private const string K_PROTOCOL_REFERENCE = "ProtocolReference";
        private const string K_SNVT_COMPATIBLE_LIST = "SNVTCompatibleList";
        private const string K_LINK_REFERENCE = "LinkReference";

        private const int K_HEADER_SIZE = 7;
        private const int K_CONFIG_SIZE = 14;
        private const int K_DEV_SIZE = 5;
        private const int K_INPUT_SIZE = 8;
        private const int K_OUTPUT_SIZE = 5;
        private const int K_ATTRIBUTE_SIZE = 4;

        private const string K_DEV_ADDR = "DevAddr";
        private const string K_DEV_TYPE = "DevType";
        private const string K_DEV_SUBTYPE = "DevSubType";
        private const string K_DEV_KEY = "DevKey";
        private const string K_IS_CONNECTED = "IsConnected";

        /// <summary>
        /// Both constructors fetch the factory from FactoryRepository; Build uses it to create the
        /// gateway device.
        /// </summary>
        IDeviceFactory m_oDeviceFactory;
        /// <summary>
        /// With the parameterless constructor all three limits stay 0, so a simulator built from
        /// them accepts no output, no attribute and no input beyond its starting two.
        /// </summary>
        int m_nInputLimits;
        int m_nOutputLimits;
        int m_nAttributeLimits;

        #region Constructors
        public GwObjectManager()
        {
            m_oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
        }
        public GwObjectManager(int nInputLimits, int nOutputLimits, int nAttributeLimits)
        {
            m_nInputLimits = nInputLimits;
            m_nOutputLimits = nOutputLimits;
            m_nAttributeLimits = nAttributeLimits;
            m_oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
        }
        #endregion

        #region Build from XML
        /// <summary>
        /// Rebuilds a gateway object from the XML the host sends (root attributes DevType, DevAddr,
        /// DevSubType, DevKey; Inputs, Outputs and Attributes sections, one element per item with its
        /// N2 data as attributes). The gateway device comes from the device factory, with the bus
        /// address of DevAddr. BitSet, SNVTCompatibleList and DisplayWritable are optional.
        /// </summary>
        public IGwObject Build(string strXmlStream)
        {
            // LoadXml throws XmlException on malformed text, before any device is created.
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(strXmlStream);
            XmlNode oDevNode = oXmlDoc.DocumentElement;
            TypeBuilder oTypeBuilder = TypeBuilder.GetInstance();

            // DevKey is the only root attribute that may be missing; DevType, DevAddr and, for
            // Sys91, DevSubType must be present, or reading their Value throws
            // NullReferenceException.
            string strDevKey = oDevNode.Attributes[K_DEV_KEY] != null ? oDevNode.Attributes[K_DEV_KEY].Value : "";
            IGatewayDevice oGwDevice;
            // Only the exact text "Sys91" gives a Sys91 device with the subtype from the XML, and
            // any other DevType gives an N2 device. The created device is then cast to
            // ILocalBusDevice to take DevAddr, which int.Parse must read as an integer or it
            // throws.
            if (oDevNode.Attributes[K_DEV_TYPE].Value == "Sys91")
                oGwDevice = m_oDeviceFactory.CreateSys91GatewayDevice(oDevNode.Attributes[K_DEV_SUBTYPE].Value, strDevKey, "");
            else
                oGwDevice = m_oDeviceFactory.CreateN2GatewayDevice(strDevKey, "", "", "");
            ((ILocalBusDevice)oGwDevice).Address = int.Parse(oDevNode.Attributes[K_DEV_ADDR].Value);

            // A rebuilt object is numbered 0, not by a position in any list.
            GatewayObject oGwObject = new GatewayObject(oGwDevice, 0);

            // The Inputs, Outputs and Attributes sections must all exist, since SelectSingleNode
            // returns null for a missing one; the name of each child element becomes the item
            // name.
            foreach (XmlNode oChildNode in oDevNode.SelectSingleNode("Inputs").ChildNodes)
            {
                // Protocol, Mode, ProtocolReference, LinkReference and IsConnected are required on
                // each input. Only the value "1" marks the input as connected, and an empty
                // Protocol, Mode or reference leaves that part unset.
                GatewayInput oInput = new GatewayInput(oChildNode.Name,
                                                       oChildNode.Attributes[K_PROTOCOL_REFERENCE].Value,
                                                       oChildNode.Attributes[K_PROTOCOL].Value,
                                                       oChildNode.Attributes[K_IO_MODE].Value,
                                                       oChildNode.Attributes[K_IS_CONNECTED].Value == "1");
                // Setting LinkReference decodes its hex text into the start of the input's raw FW
                // buffer, so the text must be valid hex.
                oInput.LinkReference = oChildNode.Attributes[K_LINK_REFERENCE].Value;
                if (oChildNode.Attributes[K_BIT_SET] != null)
                    oInput.BitSet = System.Convert.ToInt16(oChildNode.Attributes[K_BIT_SET].Value);
                // Without this attribute the input keeps the list from its constructor, which is
                // null here because no list string was passed.
                if (oChildNode.Attributes[K_SNVT_COMPATIBLE_LIST] != null)
                    oInput.UpdateCompatibilityList(oChildNode.Attributes[K_SNVT_COMPATIBLE_LIST].Value);
                oGwObject.AddItem(oInput);
            }

            foreach (XmlNode oChildNode in oDevNode.SelectSingleNode("Outputs").ChildNodes)
            {
                // SNVTType is turned into a type by TypeBuilder. Outputs always get the read
                // command, and Mode is looked up among the read modes.
                GatewayOutput oOutput = new GatewayOutput(oChildNode.Name,
                                                          oTypeBuilder.Build(oChildNode.Attributes[K_SNVT_TYPE].Value),
                                                          oChildNode.Attributes[K_PROTOCOL_REFERENCE].Value,
                                                          oChildNode.Attributes[K_IO_MODE].Value);
                if (oChildNode.Attributes[K_BIT_SET] != null)
                    oOutput.BitSet = System.Convert.ToInt16(oChildNode.Attributes[K_BIT_SET].Value);
                // Only the presence of DisplayWritable matters; its value is not read, so even "0"
                // makes the output writable.
                if (oChildNode.Attributes[K_DISPLAY_WRITABLE] != null)
                    oOutput.IsUIWritable = true;
                oGwObject.AddItem(oOutput);
            }

            foreach (XmlNode oChildNode in oDevNode.SelectSingleNode("Attributes").ChildNodes)
            {
                // Each attribute also needs SNVTType, ProtocolReference, Protocol and Value.
                GatewayAttribute oAtt = new GatewayAttribute(oChildNode.Name,
                                                             oTypeBuilder.Build(oChildNode.Attributes[K_SNVT_TYPE].Value),
                                                             oChildNode.Attributes[K_PROTOCOL_REFERENCE].Value,
                                                             oChildNode.Attributes[K_PROTOCOL].Value,
                                                             oChildNode.Attributes[K_VALUE].Value);
                if (oChildNode.Attributes[K_BIT_SET] != null)
                    oAtt.BitSet = System.Convert.ToInt16(oChildNode.Attributes[K_BIT_SET].Value);
                oGwObject.AddItem(oAtt);
            }

            // The items go in through AddItem, so two items of one kind whose names differ only in
            // case trip its duplicate check.
            return oGwObject;
        }
        #endregion

        #region Empty Objects Creation
        /// <summary>
        /// Builds object number nGwObjectID with the two default inputs, Address and Disable. Each
        /// has only a compatibility list and no binding, so its reference, command and mode stay
        /// unset.
        /// </summary>
        internal IGwObject CreateEmptyGatewayObject(IGatewayDevice oGwDevice, int nGwObjectID)
        {
            GatewayInput oInput;

            IGwObject oGwObj = new GatewayObject(oGwDevice, nGwObjectID);

            oInput = new GatewayInput("Address", "10175", (IGatewayDevAttribBinding)null);
            oGwObj.AddItem(oInput);

            oInput = new GatewayInput("Disable", "10149", (IGatewayDevAttribBinding)null);
            oGwObj.AddItem(oInput);

            return oGwObj;
        }
        #endregion

		#region Create Gateway Objects
        /// <summary>
        /// Within each selected attribute, the bindings are first checked and then added, so one
        /// attribute never spans two objects. A new object is opened when none exists yet or when
        /// any selected binding fails its check, and objects are numbered from 1 in creation order.
        /// An attribute with no selected binding adds nothing and opens no object.
        /// </summary>
        internal IList<IGwObject> CreateGatewayObjects(IGatewayDevice oGwDevice)
		{
            IList<IGwObject> oResult = new List<IGwObject>();
            ObjectItem oItem = null;
            GwObjectSimulator oSim = null;
            IGwObject oGwObj = null;
            bool bNewGwObject;
            
            foreach (IGatewayDevPoint oPoint in oGwDevice.Points)
			{
				foreach(IGatewayDevAttribute oAttr in oPoint.Attributes)
				{
					if (oAttr.Selected)
					{
                        // Reset for every selected attribute; it stays false unless one of this
                        // attribute's bindings needs a fresh object.
                        bNewGwObject = false;

                        foreach (IGatewayDevAttribBinding oBind in oAttr.Bindings)
						{
							if (oBind.Selected)
							{
                                if (oGwObj == null)
                                    bNewGwObject = true;
                                else
                                {
                                    // Each binding is checked against the counts before this
                                    // attribute is added, inputs counting as they are checked. So
                                    // any one binding that does not fit moves the whole attribute
                                    // to a new object, and its bindings stay together.
                                    switch (oBind.BindingType)
                                    {
                                        case eBindingType.IN:
                                            // IncrementInputs both tests and counts, so an input
                                            // that passes is already recorded; outputs and
                                            // attributes are only tested here and are counted when
                                            // they are added below.
                                            if (oSim.IncrementInputs())
                                                break;
                                            else
                                                bNewGwObject = true;
                                            break;
                                        case eBindingType.OUT:
                                            if (oSim.CanAddOutput())
                                                break;
                                            else
                                                bNewGwObject = true;
                                            break;
                                        case eBindingType.ATT:
                                            if (!oSim.CanAddAttribute())
                                                bNewGwObject = true;
                                            break;
                                    }
                                }
							}
                        }

                        // The new simulator counts from the two default inputs of the empty
                        // object, so the counts of the previous object are left behind.
                        if (bNewGwObject) 
                        {
                            oSim = new GwObjectSimulator(m_nInputLimits, m_nOutputLimits, m_nAttributeLimits);
                            // oResult.Count + 1 is the next 1-based number: the third object is
                            // created while two are in the list, and it is numbered 3.
                            oGwObj = CreateEmptyGatewayObject(oGwDevice, oResult.Count + 1);
                            oResult.Add(oGwObj);
                        }

                        foreach (IGatewayDevAttribBinding oBind in oAttr.Bindings)
                        {
                            if (oBind.Selected)
							{
                                switch (oBind.BindingType)
                                {
                                    case eBindingType.IN:
                                        // The check already counted this input, unless a new
                                        // object was opened.
                                        if (bNewGwObject)
                                            oSim.IncrementInputs();
                                        oItem = new GatewayInput(oAttr.ShortName, 
                                                                    oAttr.SNVTCompatibleList,
                                                                    oBind);
                                        oGwObj.AddItem(oItem);
                                        break;

                                    case eBindingType.OUT:
                                        // Outputs and attributes are counted only here, because
                                        // the check above only tested them; the returned flag is
                                        // not used.
                                        oSim.IncrementOutputs();
                                        oItem = new GatewayOutput(oAttr.ShortName,
                                                                    TypeBuilder.GetInstance().Build(oAttr.SNVTType),
                                                                    oBind);
                                        ((Output)oItem).IsUIWritable = oAttr.IsDisplayWritable;
                                        oGwObj.AddItem(oItem);
                                        break;

                                    case eBindingType.ATT:
                                        oSim.IncrementAttributes();
                                        oItem = new GatewayAttribute(oAttr.ShortName,
                                                                        TypeBuilder.GetInstance().Build(oAttr.SNVTType),
                                                                        oBind);
                                        ((GatewayAttribute)oItem).Value = oBind.Value;
                                        oGwObj.AddItem(oItem);
                                        break;
                                }

                                // After oResult.Add, oResult.Count equals the number of the object
                                // being filled, for example 1 for the first object, so the
                                // attribute records which object holds it; within one attribute
                                // every assignment writes the same value.
                                oAttr.GatewayObjectID = oResult.Count;
							}
                        }
					}
				}
			}

			// An empty list comes back when no binding is selected anywhere.
			return oResult;
		}

        /// <summary>
        /// The same split for a gateway device of 055's model (GWPlugInManager).
        /// </summary>
        public IList<IGwObject> CreateGatewayObjects(GatewayDevice oGwDevice)
        {
            // Same packing for this device model, reading BindTypeEnum in place of BindingType.
            IList<IGwObject> oResult = new List<IGwObject>();
            TypeBuilder oTypeBuilder = TypeBuilder.GetInstance();
            ObjectItem oItem = null;
            GwObjectSimulator oSim = null;
            IGwObject oGwObj = null;
            bool bNewGwObject;

            foreach (GatewayPoint oPoint in oGwDevice.Points)
            {
                foreach (GatewayDeviceAttribute oAttr in oPoint.Attributes)
                {
                    if (!oAttr.Selected)
                        continue;

                    bNewGwObject = false;
                    foreach (GwAttributeBinding oBind in oAttr.Bindings)
                    {
                        if (!oBind.Selected)
                            continue;

                        // The && stops at the type test, so IncrementInputs runs only for input
                        // bindings and counts them as it checks, as in the other overload.
                        if (oGwObj == null)
                            bNewGwObject = true;
                        else if (oBind.BindTypeEnum == BindingTypes.Input && !oSim.IncrementInputs())
                            bNewGwObject = true;
                        else if (oBind.BindTypeEnum == BindingTypes.Output && !oSim.CanAddOutput())
                            bNewGwObject = true;
                        else if (oBind.BindTypeEnum == BindingTypes.Attribute && !oSim.CanAddAttribute())
                            bNewGwObject = true;
                    }

                    if (bNewGwObject)
                    {
                        oSim = new GwObjectSimulator(m_nInputLimits, m_nOutputLimits, m_nAttributeLimits);
                        // Here the default Address and Disable inputs are added inline, and the
                        // object takes DevType and DevSubType from the device for the XML.
                        oGwObj = new GatewayObject(oGwDevice, oResult.Count + 1);
                        oGwObj.AddItem(new GatewayInput("Address", "10175", (IGatewayDevAttribBinding)null));
                        oGwObj.AddItem(new GatewayInput("Disable", "10149", (IGatewayDevAttribBinding)null));
                        oResult.Add(oGwObj);
                    }

                    foreach (GwAttributeBinding oBind in oAttr.Bindings)
                    {
                        if (!oBind.Selected)
                            continue;

                        switch (oBind.BindTypeEnum)
                        {
                            case BindingTypes.Input:
                                if (bNewGwObject)
                                    oSim.IncrementInputs();
                                oItem = new GatewayInput(oAttr.ShortName, oAttr.SNVTCompatibleList, oBind);
                                break;
                            case BindingTypes.Output:
                                // Whether the output is writable comes from DBase for this
                                // attribute, not from the attribute itself.
                                oSim.IncrementOutputs();
                                oItem = new GatewayOutput(oAttr.ShortName, oTypeBuilder.Build(oAttr.SNVTType), oBind);
                                ((Output)oItem).IsUIWritable = DBase.GetInstance().IsDisplayWritable(oAttr);
                                break;
                            case BindingTypes.Attribute:
                                oSim.IncrementAttributes();
                                oItem = new GatewayAttribute(oAttr.ShortName, oTypeBuilder.Build(oAttr.SNVTType), oBind);
                                ((GatewayAttribute)oItem).Value = oBind.Value;
                                break;
                        }
                        oGwObj.AddItem(oItem);
                        oAttr.GatewayObjectID = oResult.Count;
                    }
                }
            }

            return oResult;
        }
		#endregion

        /// <summary>
        /// Writes each object as a Gateway element under a GatewayObjects root whose ObjectNumber
        /// attribute holds the list count. Every element must be a GatewayObject, and its items
        /// must be GatewayInput, GatewayOutput and GatewayAttribute, since the foreach loops cast
        /// to those types. The root is created by a local XmlDocument and is not appended to it, so
        /// the caller gets a detached node.
        /// </summary>
        public XmlNode GetGatewayObjectsXmlStream(IList<IGwObject> oGatewayObjectCollection)
        {
            XmlDocument oXmlDoc = new XmlDocument();
            int nObjCont = 0;
            XmlNode oRootNode = oXmlDoc.CreateNode(XmlNodeType.Element, "GatewayObjects", "");
            XMLUtility.AddAttribute(oXmlDoc, oRootNode, "ObjectNumber", oGatewayObjectCollection.Count.ToString());

            foreach (GatewayObject oGatewayObject in oGatewayObjectCollection)
            {
                // Objects are numbered from 1 in collection order.
                nObjCont++;
                // Each value is written as a child element of the Gateway element.
                XmlNode oObjNode = oXmlDoc.CreateNode(XmlNodeType.Element, "Gateway", "");
                XMLUtility.AddNode(oXmlDoc, oObjNode, "Name", oGatewayObject.Name);
                XMLUtility.AddNode(oXmlDoc, oObjNode, "ID", oGatewayObject.FwID.ToString());
                // GwObjID is the position in this list, which can differ from the object's own
                // ObjectIndex, for example 0 for an object rebuilt by Build.
                XMLUtility.AddNode(oXmlDoc, oObjNode, "GwObjID", nObjCont.ToString());
                XMLUtility.AddNode(oXmlDoc, oObjNode, K_DEV_TYPE, oGatewayObject.DevType);
                XMLUtility.AddNode(oXmlDoc, oObjNode, K_DEV_SUBTYPE, oGatewayObject.DevSubType);
                XMLUtility.AddNode(oXmlDoc, oObjNode, K_DEV_KEY, oGatewayObject.RelatedDeviceKey);
                XMLUtility.AddNode(oXmlDoc, oObjNode, "CDB", oGatewayObject.FwDimension.CDB.ToString());
                XMLUtility.AddNode(oXmlDoc, oObjNode, "DDB", oGatewayObject.FwDimension.DDB.ToString());

                // A section is written only when its list has items, so an object without outputs
                // has no OutReferences element.
                if (oGatewayObject.Inputs.Count > 0)
                {
                    XmlNode oInpNode = XMLUtility.AddNode(oXmlDoc, oObjNode, "InReferences");
                    foreach (GatewayInput oInput in oGatewayObject.Inputs)
                    {
                        // "&" is replaced by "_" because it cannot appear in an XML element name;
                        // other characters pass unchanged.
                        XmlNode oChildNode = XMLUtility.AddNode(oXmlDoc, oInpNode, oInput.Name.Replace("&", "_"));
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_SNVT_COMPATIBLE_LIST, oInput.CompatibleList.ToString());
                        // Inputs without a binding, such as Address and Disable, have no
                        // reference, command or mode, so those elements are left out; BitSet is
                        // written only when it is nonzero.
                        if (oInput.Reference != null)
                            XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL_REFERENCE, oInput.Reference);
                        if (oInput.N2Cmd != null)
                            XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL, oInput.N2Cmd.ID.ToString());
                        if (oInput.IOMode != null)
                            XMLUtility.AddNode(oXmlDoc, oChildNode, K_IO_MODE, oInput.IOMode.ID.ToString());
                        if (oInput.BitSet != 0)
                            XMLUtility.AddNode(oXmlDoc, oChildNode, K_BIT_SET, oInput.BitSet.ToString());
                    }
                }

                if (oGatewayObject.Outputs.Count > 0)
                {
                    XmlNode oOutNode = XMLUtility.AddNode(oXmlDoc, oObjNode, "OutReferences");
                    foreach (GatewayOutput oOutput in oGatewayObject.Outputs)
                    {
                        XmlNode oChildNode = XMLUtility.AddNode(oXmlDoc, oOutNode, oOutput.Name.Replace("&", "_"));
                        // Outputs and attributes write every field unconditionally, so each of
                        // them must carry a reference, a command and a mode.
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_SNVT_TYPE, oOutput.TypeID);
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL_REFERENCE, oOutput.Reference);
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL, oOutput.N2Cmd.ID.ToString());
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_IO_MODE, oOutput.IOMode.ID.ToString());
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_BIT_SET, oOutput.BitSet.ToString());
                        if (oOutput.IsUIWritable)
                            XMLUtility.AddNode(oXmlDoc, oChildNode, K_DISPLAY_WRITABLE, "1");
                    }
                }

                if (oGatewayObject.Attributes.Count > 0)
                {
                    XmlNode oAttNode = XMLUtility.AddNode(oXmlDoc, oObjNode, "Attributes");
                    foreach (GatewayAttribute oAtt in oGatewayObject.Attributes)
                    {
                        XmlNode oChildNode = XMLUtility.AddNode(oXmlDoc, oAttNode, oAtt.Name.Replace("&", "_"));
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_SNVT_TYPE, oAtt.Type.NumericID.ToString());
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL_REFERENCE, oAtt.Reference);
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL, oAtt.N2Cmd.ID.ToString());
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_IO_MODE, oAtt.IOMode.ID.ToString());
                        // Enumerated values are written in their numeric form, not as text.
                        if (oAtt.Value is IEnumValue)
                            XMLUtility.AddNode(oXmlDoc, oChildNode, K_VALUE, ((IEnumValue)oAtt.Value).ToNumeric().ToString());
                        else
                            XMLUtility.AddNode(oXmlDoc, oChildNode, K_VALUE, oAtt.Value.ToString());
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_BIT_SET, oAtt.BitSet.ToString());
                    }
                }

                oRootNode.AppendChild(oObjNode);
            }

            return oRootNode;
        }
	}
}
