/*
 * Converts gateway objects between XML and memory, and packs a gateway device's selected attribute
 * bindings into as many GatewayObject instances as the per-object limits require. Build rebuilds
 * one object from an XML string whose item settings are XML attributes. GetGatewayObjectsXmlStream
 * writes a whole collection in a different layout, with values as child elements.
 * CreateGatewayObjects walks the device's points and attributes and uses one GwObjectSimulator per
 * object to decide when to open a new one. It resets a running object count that
 * pCreateGatewayObject raises.
 */
using System;
using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Utilities;
using JALBERIO.FX;
using JALBERIO.FX.Devices.Gateway;
using JALBERIO.FX.Objects;
using JALBERIO.FX.Types;


namespace JALBERIO.FX.Objects.Gateway
{
    public class GwObjectManager
    {
        private const string K_DISPLAY_WRITABLE              = "DisplayWritable";
        private const string K_SNVT_TYPE                     = "SNVTType";
        private const string K_PROTOCOL                      = "Protocol";
        private const string K_IO_MODE                       = "Mode";
        private const string K_BIT_SET                       = "BitSet";
        private const string K_VALUE                         = "Value";
        private const string K_PROTOCOL_REFERENCE            = "ProtocolReference";
        private const string K_SNVT_COMPATIBLE_LIST          = "SNVTCompatibleList";
        private const string K_LINK_REFERENCE                = "LinkReference";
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
        /// Turns SNVT type identifiers into types for outputs and attributes; Build and
        /// CreateGatewayObjects both depend on it.
        /// </summary>
        private TypeBuilderEx m_oTypeBuilder;
        private string m_strObjPath;

        /// <summary>
        /// Number of objects opened by the current CreateGatewayObjects run; it is also the 1-based
        /// number of the newest object and is stamped on each attribute placed in it.
        /// </summary>
        private int m_nObjectsCount = 0;

        /// <summary>
        /// Reads the objects path and the SNVT file from the database connections at the given
        /// path, and obtains the type builder singleton for that file.
        /// </summary>
        public GwObjectManager(string strDbPath)
        {
            DBConnections dbc = new DBConnections(strDbPath);

            m_strObjPath  = dbc.ObjectsPath;
            m_oTypeBuilder = TypeBuilderEx.GetInstance( dbc.SNVTFile );
        }

        /// <summary>
        /// Uses an existing type builder and leaves the objects path unset.
        /// </summary>
        public GwObjectManager(TypeBuilderEx TypeBuilder)
        {
            m_oTypeBuilder = TypeBuilder;
        }

        /// <summary>
        /// Parses one device element. Its DevType and DevAddr attributes and its Inputs, Outputs
        /// and Attributes children must all be present. Each child element becomes one item named
        /// after the element, with its settings taken from XML attributes.
        /// </summary>
        public GatewayObject Build(string strXmlStream)
        {
            string strProtocolReference;
            string strIOMode;
            string strProtocol;
            string strSNVTType;
            XmlDocument oXmlDoc = new XmlDocument();

            oXmlDoc.LoadXml(strXmlStream);
            XmlNode oDevNode = oXmlDoc.DocumentElement;

            // Uses the address constructor, so the rebuilt object has no number and zero limits.
            GatewayObject oGwObject = new GatewayObject( oDevNode.Attributes[K_DEV_TYPE].Value,
                                                         oDevNode.Attributes[K_DEV_ADDR].Value );
            
            // A fresh profile must be attached before inputs, outputs and attributes are added to
            // it below.
            oGwObject.AttachProfile(new ObjectProfile(new Inputs(), new Outputs(), new Attributes()) );

            //Leo inputs
            XmlNode oInpNode = oDevNode.SelectSingleNode("Inputs");
            foreach (XmlNode oChildNode in oInpNode.ChildNodes)
            {
                strProtocolReference = oChildNode.Attributes[K_PROTOCOL_REFERENCE].Value;
                strIOMode            = oChildNode.Attributes[K_IO_MODE].Value;
                strProtocol          = oChildNode.Attributes[K_PROTOCOL].Value;
                // Only the exact text "1" counts as connected; "true" or "0" give false.
                bool bIsConnected    = oChildNode.Attributes[K_IS_CONNECTED].Value == "1"; 

                // Protocol is passed as the command ID and Mode as the IO mode ID; empty strings
                // leave those fields null.
                GatewayInput oInput = new GatewayInput(oChildNode.Name, strProtocolReference, strProtocol, strIOMode, bIsConnected );
                // LinkReference is required, and its setter also copies the hex bytes into
                // FWInfo.Raw.
                oInput.LinkReference = oChildNode.Attributes[K_LINK_REFERENCE].Value;
                if (oChildNode.Attributes[K_BIT_SET] != null)
                {
                    // Convert.ToInt16 throws on non-numeric text or on values outside
                    // -32768..32767.
                    oInput.BitSet = System.Convert.ToInt16(oChildNode.Attributes[K_BIT_SET].Value);
                }

                string strSnvtList = "";
                if (oChildNode.Attributes[K_SNVT_COMPATIBLE_LIST] != null)
                {
                    strSnvtList = oChildNode.Attributes[K_SNVT_COMPATIBLE_LIST].Value.ToString();
                    // The input is built with an empty compatibility list, so the optional list is
                    // applied afterwards.
                    oInput.UpdateCompatibilityList(strSnvtList);
                }
                oGwObject.Inputs.Add(oInput);
            }

            //Leo outputs
            XmlNode oOutNode = oDevNode.SelectSingleNode("Outputs");
            foreach (XmlNode oChildNode in oOutNode.ChildNodes)
            {
                strProtocolReference = oChildNode.Attributes[K_PROTOCOL_REFERENCE].Value;
                strIOMode            = oChildNode.Attributes[K_IO_MODE].Value;
                strProtocol          = oChildNode.Attributes[K_PROTOCOL].Value;
                strSNVTType          = oChildNode.Attributes[K_SNVT_TYPE].Value;
                
                // Outputs get their type from the SNVTType attribute through the type builder, and
                // their mode from the read modes.
                GatewayOutput oOutput = new GatewayOutput(oChildNode.Name,
                                                          m_oTypeBuilder.Build(strSNVTType),
                                                          strProtocolReference, strIOMode);
                if (oChildNode.Attributes[K_BIT_SET] != null)
                    oOutput.BitSet = System.Convert.ToInt16(oChildNode.Attributes[K_BIT_SET].Value);  

                // Only the presence of the attribute matters, so DisplayWritable="0" still sets
                // the flag.
                if (oChildNode.Attributes[K_DISPLAY_WRITABLE] != null)
                    oOutput.DisplayWritable = true;

                oGwObject.Outputs.Add(oOutput);
            }


            //Leo attributes
            XmlNode oAttNode = oDevNode.SelectSingleNode("Attributes");
            foreach (XmlNode oChildNode in oAttNode.ChildNodes)
            {
                strProtocolReference = oChildNode.Attributes[K_PROTOCOL_REFERENCE].Value;
                string strVal        = oChildNode.Attributes[K_VALUE].Value;
                strSNVTType          = oChildNode.Attributes[K_SNVT_TYPE].Value;
                strProtocol          = oChildNode.Attributes[K_PROTOCOL].Value;

                // Attributes receive the built SNVT type, the reference, the command ID and the
                // stored value string.
                GatewayAttribute oAtt = new GatewayAttribute(oChildNode.Name, 
                                                             m_oTypeBuilder.Build(strSNVTType),
                                                             strProtocolReference, strProtocol, strVal);

                if (oChildNode.Attributes[K_BIT_SET] != null)
                    oAtt.BitSet = System.Convert.ToInt16(oChildNode.Attributes[K_BIT_SET].Value);  

                oGwObject.Attributes.Add(oAtt);
            }

            return oGwObject;
        }

        /// <summary>
        /// Writes every object under one GatewayObjects root whose ObjectNumber attribute is the
        /// collection count. Values are written as child elements, not as the XML attributes Build
        /// reads. The input, output and attribute sections are named InReferences, OutReferences
        /// and Attributes.
        /// </summary>
        public XmlNode GetGatewayObjectsXmlStream(GatewayObjectCollection oGatewayObjectCollection)
        {
            XmlDocument oXmlDoc   = new XmlDocument();
            int         nObjCont = 0;
            //create root node
            XmlNode oRootNode = oXmlDoc.CreateNode(XmlNodeType.Element, "GatewayObjects", "");

            //assigns the ObjectNumber attribute to the root node
            XMLUtility.AddAttribute(oXmlDoc, oRootNode, "ObjectNumber", oGatewayObjectCollection.Count.ToString());

            foreach(GatewayObject oGatewayObject in oGatewayObjectCollection)
            {
                nObjCont++;
                XmlNode oObjNode = oXmlDoc.CreateNode(XmlNodeType.Element, "Gateway", "");

                XMLUtility.AddNode(oXmlDoc, oObjNode, "Name", oGatewayObject.Name);
                XMLUtility.AddNode(oXmlDoc, oObjNode, "ID", oGatewayObject.FwID.ToString());
                // GwObjID is the 1-based position in the collection, e.g. the third object gets
                // "3", independent of GwObjectNumber.
                XMLUtility.AddNode(oXmlDoc, oObjNode, "GwObjID",nObjCont.ToString());
                XMLUtility.AddNode(oXmlDoc, oObjNode, K_DEV_TYPE, oGatewayObject.DevType);
                XMLUtility.AddNode(oXmlDoc, oObjNode, K_DEV_SUBTYPE, oGatewayObject.DevSubType);
                XMLUtility.AddNode(oXmlDoc, oObjNode, K_DEV_KEY, oGatewayObject.DeviceKey);
                XMLUtility.AddNode(oXmlDoc, oObjNode, "CDB", oGatewayObject.FWDimension.CDB.ToString());
                XMLUtility.AddNode(oXmlDoc, oObjNode, "DDB", oGatewayObject.FWDimension.DDB.ToString());            

                //Escribo inputs
                XmlNode oInpNode = null;
                // Each section node exists only when its list is non-empty; the loop never runs on
                // an empty list, so AppendChild is never called on a null section.
                if (oGatewayObject.Inputs.Count > 0)
                    oInpNode = oXmlDoc.CreateNode(XmlNodeType.Element, "InReferences", "");
                foreach(GatewayInput oInput in oGatewayObject.Inputs)
                {   

                    XmlNode oChildNode = null;
                    // XML element names cannot contain '&', so "Temp&Hum" becomes "Temp_Hum";
                    // other characters that are invalid in names are not replaced and make node
                    // creation throw.
                    oChildNode = oXmlDoc.CreateNode(XmlNodeType.Element, oInput.Name.Replace("&","_"), "");

                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_SNVT_COMPATIBLE_LIST, oInput.CompatibleList.ToString());    
                    
                    // Reference, command and mode are optional for inputs, because the fixed
                    // Address and Disable inputs have none; a zero BitSet is also left out.
                    if (oInput.Reference != null)
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL_REFERENCE, oInput.Reference);

                    if (oInput.N2Cmd != null)
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL,           oInput.N2Cmd.ID.ToString());
       
                    if (oInput.IOMode != null)
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_IO_MODE,            oInput.IOMode.ID.ToString());

                    if (oInput.BitSet != 0)
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_BIT_SET,            oInput.BitSet.ToString());

                    oInpNode.AppendChild(oChildNode);
                }
                    
                if (oGatewayObject.Inputs.Count >0)
                    oObjNode.AppendChild(oInpNode);


                //Escribo outputs
                XmlNode oOutNode=null;
                if (oGatewayObject.Outputs.Count >0)
                    oOutNode = oXmlDoc.CreateNode(XmlNodeType.Element, "OutReferences", "");

                foreach(GatewayOutput oOutput in oGatewayObject.Outputs)
                {   
                    XmlNode oChildNode = oXmlDoc.CreateNode(XmlNodeType.Element, oOutput.Name.Replace("&","_"), "");

                    // Outputs write every field, including a BitSet of 0, and add DisplayWritable
                    // only when it is set.
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_SNVT_TYPE,          oOutput.TypeID);
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL_REFERENCE, oOutput.Reference);
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL,           oOutput.N2Cmd.ID.ToString());
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_IO_MODE,            oOutput.IOMode.ID.ToString());
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_BIT_SET,            oOutput.BitSet.ToString());
                    if (oOutput.DisplayWritable)
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_DISPLAY_WRITABLE,            "1");

                    oOutNode.AppendChild(oChildNode);

                }

                if (oGatewayObject.Outputs.Count>0)
                    oObjNode.AppendChild(oOutNode);


                //Escribo attributos
                XmlNode oAttNode=null;
                if (oGatewayObject.Attributes.Count >0 )
                    oAttNode = oXmlDoc.CreateNode(XmlNodeType.Element, "Attributes", "");

                foreach(GatewayAttribute oAtt in oGatewayObject.Attributes)
                {   
                    XmlNode oChildNode = oXmlDoc.CreateNode(XmlNodeType.Element, oAtt.Name.Replace("&","_"), "");
                    
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_SNVT_TYPE,  oAtt.Type.NumericID.ToString());
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL_REFERENCE, oAtt.Reference);
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_PROTOCOL,           oAtt.N2Cmd.ID.ToString());
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_IO_MODE,            oAtt.IOMode.ID.ToString());
                    // Enumerated values are written in their numeric form; any other value uses
                    // ToString.
                    if (oAtt.Value is IEnumValue)
                    {
                        IEnumValue oTemp = (IEnumValue) oAtt.Value;
                        int nVal = oTemp.ToNumeric();
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_VALUE,              nVal.ToString());   
                    }
                    else
                    {
                        XMLUtility.AddNode(oXmlDoc, oChildNode, K_VALUE,              oAtt.Value.ToString());   
                    }
                                        
                    XMLUtility.AddNode(oXmlDoc, oChildNode, K_BIT_SET,            oAtt.BitSet.ToString());
                    
                    oAttNode.AppendChild(oChildNode);

                }
                if (oGatewayObject.Attributes.Count >0)
                    oObjNode.AppendChild(oAttNode);

                oRootNode.AppendChild(oObjNode);

            }

            return oRootNode;
        }

        /// <summary>
        /// Packs the selected bindings of selected attributes into gateway objects in device order.
        /// It opens a new object whenever the current one cannot take one of the attribute's
        /// bindings, so an attribute's items always land in a single object.
        /// </summary>
        public GatewayObjectCollection CreateGatewayObjects(GatewayDevice oDevice)
        {
            // Restarting the count makes object numbers and names start at 1 on every call.
            m_nObjectsCount = 0;
            GatewayObjectCollection oGwObjColl= new GatewayObjectCollection();
            ObjectItem              oItem     = null;
            ObjectProfile           oProfile  = null;
            GwObjectSimulator       oSim      = null;
            GatewayObject           oGwObj    = null;
            
            foreach(GatewayPoint oPoint in oDevice.Points)
            {
                foreach(GatewayDeviceAttribute oAttribute in oPoint.Attributes)
                {
                    if (!oAttribute.Selected)
                        continue;

                    // Set when this attribute's bindings do not fit in the current object, or when
                    // no object exists yet.
                    bool bObjFull=false;
                    foreach(GwAttributeBinding oBinding in oAttribute.Bindings)
                    {
                        if (!oBinding.Selected)
                            continue;

                        // With no object opened, the first selected binding forces one; the checks
                        // are skipped because there is no simulator yet.
                        if (oGwObj==null)
                        {
                            bObjFull = true;
                            continue; 
                        }

                        switch(oBinding.BindTypeEnum)
                        {
                            case (BindingTypes.INPUT):
                            {
                                // An input that fits is counted at once, so a second input binding
                                // of the same attribute is checked against the raised count.
                                if (!oSim.CanAddInput())
                                    bObjFull = true;
                                else
                                    oSim.IncrementInputs();

                                break;
                            }

                            case (BindingTypes.OUTPUT):
                            {
                                if (!oSim.CanAddOutput())
                                    bObjFull = true;
                                break;
                            }

                            case (BindingTypes.ATTRIBUTE):
                            {
                                if (!oSim.CanAddAttribute())
                                    bObjFull = true;
                                break;
                            }
                        }
                    }

                    if (bObjFull)
                    {
                        // Every new object first receives the fixed Address and Disable inputs,
                        // which take two input slots. With an input limit of 4, two input bindings
                        // then fit, and the check for the next one (4 < 4 is false) opens another
                        // object.
                        oGwObj = pCreateGatewayObject(oDevice, out oProfile, out oSim);
                        oGwObjColl.Add(oGwObj);

                        //Add excep I/O
                        GatewayInput oTempInput = new GatewayInput("Address", "10175", null );
                        oProfile.Add(oTempInput);
                        oSim.IncrementInputs();

                        oTempInput = new GatewayInput("Disable", "10149", null);
                        oProfile.Add(oTempInput);
                        oSim.IncrementInputs();

                    }

                    // Output and attribute counters are only raised here, after the fullness check,
                    // so the check sees the state before this attribute; inputs are counted by the
                    // check unless a new object was opened.
                    foreach(GwAttributeBinding oBinding in oAttribute.Bindings)
                    {
                        if (!oBinding.Selected)
                            continue;

                        switch(oBinding.BindTypeEnum)
                        { 
                            case BindingTypes.INPUT:
                                // The check already counted this input on the current object.
                                if (bObjFull)
                                    oSim.IncrementInputs();
                                oItem = new GatewayInput(oAttribute.ShortName, oAttribute.SNVTCompatibleList, oBinding);
                                oProfile.Add(oItem);
                                break;
                            case BindingTypes.OUTPUT:
                                oSim.IncrementOutputs();
                                // Outputs are typed from the attribute's SNVT type, and the
                                // gateway DBase decides for this attribute whether they are
                                // display-writable.
                                oItem = new GatewayOutput(oAttribute.ShortName, m_oTypeBuilder.Build(oAttribute.SNVTType), oBinding);
                                Output oOutput = (Output)oItem;
                                oOutput.DisplayWritable = DBase.GetInstance().IsDisplayWritable(oAttribute);
                                oProfile.Add(oItem);
                                break;
                            case BindingTypes.ATTRIBUTE:
                                oSim.IncrementAttributes();
                                // The binding value is cast to Value on the next line, so it must
                                // be one, or an InvalidCastException is thrown.
                                oItem = new GatewayAttribute(oAttribute.ShortName, m_oTypeBuilder.Build(oAttribute.SNVTType), oBinding);
                                ((GatewayAttribute) oItem).Value = (Value)oBinding.Value;
                                oProfile.Add(oItem);
                                break;
                        }
                        // Records the 1-based number of the object holding this attribute; it is
                        // repeated with the same value for each selected binding.
                        oAttribute.GatewayObjectID = m_nObjectsCount;
                    }
                }
            }
            return oGwObjColl;
        }

        /// <summary>
        /// Opens the next numbered object for the device, with a new empty profile and a simulator
        /// sized from that object's limits. The caller must keep the returned profile and
        /// simulator, because later additions go through them.
        /// </summary>
        private GatewayObject pCreateGatewayObject(GatewayDevice oDevice, out ObjectProfile oProfile, out GwObjectSimulator oSim)
        {
            oProfile = new ObjectProfile();

            // Incremented before construction, so the first object is number 1 and a device named
            // "Pump" gives "Pump1".
            m_nObjectsCount++;

            GatewayObject oObject = new GatewayObject(oDevice.DeviceTypeEnum.ToString(), 
                                                      oDevice.DeviceName, 
                                                      m_nObjectsCount);
            
            oObject.DevSubType = oDevice.DevSubType;
            // Created after the object, so it picks up the limits the object read from the DBase.
            oSim = new GwObjectSimulator(oObject);
            
            oObject.DeviceKey  = oDevice.Key;
            oObject.AttachProfile(oProfile);
            
            return oObject;
        }
    }
}
