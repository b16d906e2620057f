/*
 * Converts Iom objects between XML and IomObject instances. Build reads a full description: the
 * root carries the device attributes, and its Inputs, Outputs and Attributes children hold one
 * element per member with settings as XML attributes. GetIomObjectsXmlStream writes a reduced form
 * in which settings are child elements. FakeBuild reads that reduced form back, keeping only the
 * values needed to create each member. Both readers resolve type ids through one TypeBuilderEx and
 * set XmlResolver to null before loading.
 */
using System;
using System.Xml;
using JALBERIO.FX;
using JALBERIO.FX.Types;
using JALBERIO.Common.Types;
using JALBERIO.Common;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.BALComponents;
using JALBERIO.Common.Items;
namespace JALBERIO.FX.Objects.Iom
{
    public class IomObjectManager
    {
        #region XML KEYS
        /// <summary>
        /// These names are XML attributes in the full description read by Build. The same names are
        /// element names in the reduced form written by GetIomObjectsXmlStream and read by
        /// FakeBuild.
        /// </summary>
        private const string K_DISPLAY_WRITABLE = "DisplayWritable";
        private const string K_SNVT_TYPE = "SNVTType";
        private const string K_LOGICAL_ADDRESS = "LogicalAddress";
        private const string K_MAPPED_AS_OBJ_OUTPUT = "isMapAsOO";
        private const string K_OUTPUT_OBJ_OFFSET = "ObjOffset";
        private const string K_ABSOLUTE_OBJ_INDEX = "AbsoluteObjectIndex";
        private const string K_BIT_SET = "BitSet";
        private const string K_VALUE = "Value";
        private const string K_PROTOCOL_REFERENCE = "ProtocolReference";
        private const string K_SNVT_COMPATIBLE_LIST = "SNVTCompatibleList";
        private const string K_LINK_REFERENCE = "LinkReference";
        private const string K_IS_PERMANENT = "isPermanent";
       
        private const string K_INPUTS = "Inputs";
        private const string K_ATTRIBUTES = "Attributes";
        #endregion XML KEYS

        #region PKS XML KEYS
        /// <summary>
        /// Build reads DevAddr, AppID, DevKey and IsConnected as attributes. InReferences and
        /// OutReferences name the member sections of the reduced form.
        /// </summary>
        private const string K_DEV_ADDR = "DevAddr";
        private const string K_APP_ID = "AppID";
        private const string K_DEV_TYPE = "DevType";
        private const string K_DEV_SUBTYPE = "DevSubType";
        private const string K_DEV_KEY = "DevKey";
        private const string K_IS_CONNECTED = "IsConnected";
        private const string K_IS_WRITEABLE = "IsWritable";

        private const string K_OUT_REFERENCES = "OutReferences";
        private const string K_IN_REFERENCES = "InReferences";
        #endregion PKS XML KEYS
        const string K_IOM = "Iom";
        const string K_OUTPUTS = "Outputs";

        #region FILE XML KEYS
        /// <summary>
        /// Element names of the reduced form. Each object is wrapped in an Iom element inside
        /// IomObjects.
        /// </summary>
        const string K_IOM_OBJECTS = "IomObjects";
        const string K_OBJECT_NUMBER = "ObjectNumber";
        const string K_NAME = "Name";
        const string K_ID = "ID";
        const string K_IOM_OBJ_ID = "IomObjID";
        const string K_LAST_IOM_OBJ_KEY = "IsLastOnDev";
        #endregion FILE XML KEYS

        #region Constants
        private const int K_HEADER_SIZE = 7;
        private const int K_CONFIG_SIZE = 14;
        private const int K_DEV_SIZE = 5;
        private const int K_INPUT_SIZE = 8;
        private const int K_OUTPUT_SIZE = 5;
        private const int K_ATTRIBUTE_SIZE = 4;
       
        #endregion

        private TypeBuilderEx m_oTypeBuilder;
        private int m_nObjectsCount = 0;
        private DBConnections _dbConnection;


        #region Constructors

        /// <summary>
        /// The type builder comes from TypeBuilderEx.GetInstance with the connection's SNVT file,
        /// so dbConnection must not be null. Every type id read from XML is later passed through
        /// this builder.
        /// </summary>
        public IomObjectManager(DBConnections dbConnection)
        {
            _dbConnection = dbConnection;
            m_oTypeBuilder = TypeBuilderEx.GetInstance(_dbConnection.SNVTFile);
        }

        #endregion

        #region Methods

        /// <summary>
        /// The root must carry DevAddr, AppID, DevKey, IomObjectID and IsLastOnDev attributes, and
        /// must have Inputs, Outputs and Attributes children. If any is missing, the indexer or
        /// SelectSingleNode returns null and the following access throws NullReferenceException. An
        /// empty DevKey, IomObjectID or IsLastOnDev leaves the object's default, for example IsLast
        /// true.
        /// </summary>
        public IomObject Build(string strXmlStream)
        {
            XmlDocument oXmlDocFile = new XmlDocument();
            // With a null resolver, external DTDs and entities are not fetched while the string is
            // parsed.
            oXmlDocFile.XmlResolver = null;
            oXmlDocFile.LoadXml(strXmlStream);
            XmlNode config = oXmlDocFile.DocumentElement;
            IomObject newIom = new IomObject(
                config.Attributes[K_DEV_ADDR].Value,
                config.Attributes[K_APP_ID].Value);
            //Load the device key
            if (!string.IsNullOrEmpty(config.Attributes[K_DEV_KEY].Value))
                newIom.DeviceKey = config.Attributes[K_DEV_KEY].Value;
            //Load the obj number
            if (!string.IsNullOrEmpty(config.Attributes["IomObjectID"].Value))
                newIom.IomObjNumber = Convert.ToInt32(config.Attributes["IomObjectID"].Value);
            //Load if this is the last iom
            if (!string.IsNullOrEmpty(config.Attributes[K_LAST_IOM_OBJ_KEY].Value))
                newIom.IsLast = Convert.ToInt32(config.Attributes[K_LAST_IOM_OBJ_KEY].Value) == 1;

            /*Interface*/
            newIom.AttachProfile(new ObjectProfile(new Inputs(), new Outputs(), new Attributes()));

            #region Build Inputs
            string strLogAddress;
            string strType;
            bool isConnected, isPermanent;

            XmlNode inputs = config.SelectSingleNode(K_INPUTS);
            // Each child element becomes one input named after the element. The LogicalAddress,
            // SNVTType, IsConnected, isPermanent and LinkReference attributes are all required,
            // and only the exact text "1" turns a flag on.
            foreach (XmlNode input in inputs.ChildNodes)
            {
                strLogAddress = input.Attributes[K_LOGICAL_ADDRESS].Value;
                strType = input.Attributes[K_SNVT_TYPE].Value;
                isConnected = (input.Attributes[K_IS_CONNECTED].Value == "1");
                isPermanent = (input.Attributes[K_IS_PERMANENT].Value == "1");
                IomInput newInput = new IomInput(
                    input.Name,
                    input.Attributes[K_LINK_REFERENCE].Value,
                    strLogAddress,
                    isConnected,
                    m_oTypeBuilder.Build(strType),
                    isPermanent);
                //Load compatibility list if any
                string cl = "";
                // SNVTCompatibleList is optional. When it is absent, UpdateCompatibilityList is
                // not called.
                if (input.Attributes[K_SNVT_COMPATIBLE_LIST] != null)
                {
                    cl = input.Attributes[K_SNVT_COMPATIBLE_LIST].Value.ToString();
                    newInput.UpdateCompatibilityList(cl);
                }
                // Inputs are added in document order, which is the order GetIomObjectsXmlStream
                // later writes them.
                newIom.Profile.Inputs.Add(newInput);

            }
            #endregion


            #region Build Outputs
            XmlNode outputs = config.SelectSingleNode(K_OUTPUTS);
            foreach (XmlNode output in outputs.ChildNodes)
            {
                strLogAddress = output.Attributes[K_LOGICAL_ADDRESS].Value;
                // isMapAsOO must be integer text, with nonzero meaning true. For example, "2" is
                // true, "0" is false, and non-numeric text throws FormatException.
                bool isMappedAttr = Convert.ToBoolean(Convert.ToInt32(output.Attributes[K_MAPPED_AS_OBJ_OUTPUT].Value));
                int offset = Convert.ToInt32(output.Attributes[K_OUTPUT_OBJ_OFFSET].Value);
                int index = Convert.ToInt32(output.Attributes[K_ABSOLUTE_OBJ_INDEX].Value);
                strType = output.Attributes[K_SNVT_TYPE].Value;
                // Unlike inputs, outputs default to connected and not writable when IsConnected or
                // IsWritable is absent. The IsWritable flag reaches IomOutput as its isWritable
                // argument.
                isConnected = true;
                if (output.Attributes[K_IS_CONNECTED] != null)
                    isConnected = (output.Attributes[K_IS_CONNECTED].Value == "1");
                isPermanent = false;
                if (output.Attributes[K_IS_WRITEABLE] != null)
                    isPermanent = (output.Attributes[K_IS_WRITEABLE].Value == "1");
                IomOutput newOutput = new IomOutput(
                    output.Name,
                    m_oTypeBuilder.Build(strType),
                    strLogAddress,
                    isConnected,
                    isMappedAttr,
                    isPermanent,
                    offset,
                    index
                    );
                // BitSet is optional, but when present it must fit in a short, or Convert.ToInt16
                // throws OverflowException.
                if(output.Attributes[K_BIT_SET] != null)
                    newOutput.BitSet = Convert.ToInt16(output.Attributes[K_BIT_SET].Value);
                
                // Only the presence of DisplayWritable is checked and its text is not read, so a
                // value of "0" also turns it on.
                if (output.Attributes[K_DISPLAY_WRITABLE] != null)
                    newOutput.DisplayWritable = true;

                newIom.Profile.Outputs.Add(newOutput);

            }
            #endregion

            #region Build Attributes
            // Each attribute element needs Value, SNVTType, LogicalAddress and isPermanent.
            // IsConnected is optional and defaults to true below.
            XmlNode attributes = config.SelectSingleNode(K_ATTRIBUTES);
            foreach (XmlNode attr in attributes.ChildNodes)
            {
                string strValue = attr.Attributes[K_VALUE].Value;
                strType = attr.Attributes[K_SNVT_TYPE].Value;
                strLogAddress = attr.Attributes[K_LOGICAL_ADDRESS].Value;
                isPermanent = (attr.Attributes[K_IS_PERMANENT].Value == "1");
                IomAttribute newAttr = null;
                // Type id 10195, compared case-insensitively, has its value built here. The text
                // is wrapped in braces after a leading 1, so Value "5" becomes "{1 5}". The built
                // value is then passed to the second IomAttribute constructor.
                if (string.Compare("10195", strType, true) == 0)
                {
                    IType tt = m_oTypeBuilder.Build(strType);
                    string columns = "{1 " + strValue + "}";
                    IValue val = tt.CreateValue(columns);
                    newAttr = new IomAttribute(attr.Name, tt as JALBERIO.Common.Types.Type, isPermanent, val, strLogAddress, strValue);
                }
                else
                {
                    // An empty SNVTType is replaced with type id 10175 before the type is built.
                    if (string.IsNullOrEmpty(strType))//Invalid attr
                        strType = "10175";

                    newAttr = new IomAttribute(attr.Name,m_oTypeBuilder.Build(strType), isPermanent, strLogAddress, strValue);
                }

                //Load the is connected field
                isConnected = true;
                if (attr.Attributes[K_IS_CONNECTED] != null)
                    isConnected = (attr.Attributes[K_IS_CONNECTED].Value == "1");
                newAttr.IsConnected = isConnected;
                if (newAttr == null)
                    throw new NullReferenceException("One error occured in IomObject Build Method during compile operation");

               newIom.Profile.Attributes.Add(newAttr);
            }
            #endregion Build Attributes
            return newIom;
        }

        /// <summary>
        /// Creates an Iom from Xml knowing that its types (Snvt and Attrsets) 
        /// will be overriden from the device driver reading
        /// </summary>
        public IomObject FakeBuild(string strXmlStream)
        {
            // Name and IomObjID must appear before InReferences, OutReferences and Attributes
            // among the root's children. The member sections add to newObj.Profile, which only
            // exists once both of those values have been seen. The object is created with the name
            // as its device address and the IomObjID text as its application ID. The result stays
            // null when either value is missing or empty.
            IomObject newObj = null;
            string name = string.Empty;
            string iomID = string.Empty;
            string logAddress = string.Empty;
            string offset = string.Empty;
            string idx = string.Empty;
            string type = string.Empty;
            string value = string.Empty;
            string permanent = string.Empty;

            IomInput input = null;
            IomOutput output = null;
            IomAttribute attribute = null;
            JALBERIO.Common.Types.IType eType;
            JALBERIO.Common.Types.IValue eVal;

            XmlDocument oXmlDocFile = new XmlDocument();
            oXmlDocFile.XmlResolver = null;
            oXmlDocFile.LoadXml(strXmlStream);
            XmlNode config = oXmlDocFile.DocumentElement;
            // Root children are examined one at a time. Elements with other names, such as ID and
            // DevKey written by GetIomObjectsXmlStream, fall through the switch and are not read.
            foreach (XmlNode node in config.ChildNodes)
            {
                switch (node.Name)
                {
                    case K_NAME: //set the iom name
                        name = node.InnerText;
                        break;
                    case K_IOM_OBJ_ID:
                        iomID = node.InnerText;
                        break;
                    case K_IN_REFERENCES:
                        foreach (XmlNode childInput in node.ChildNodes)
                        {
                            // Per-input values are reset so that data from one input cannot
                            // complete the next one.
                            logAddress = string.Empty;
                            permanent = string.Empty;
                            type = string.Empty;
                            input = null;
                            foreach (XmlNode childIn in childInput.ChildNodes)
                            {
                                switch (childIn.Name)
                                {
                                    case K_LOGICAL_ADDRESS:
                                        logAddress = childIn.InnerText;
                                        break;
                                    case K_SNVT_TYPE:
                                        type = childIn.InnerText;
                                        break;
                                    case K_IS_PERMANENT:
                                        permanent = childIn.InnerText;
                                        break;
                                }

                                // An input is created as soon as LogicalAddress, SNVTType and
                                // isPermanent have all been seen, in any order. Later children of
                                // the same element are skipped because input is then non-null. The
                                // link reference is fixed to "0" and the input is always marked
                                // connected. SNVTCompatibleList and BitSet are not read back.
                                if (input == null && !string.IsNullOrEmpty(logAddress) &&
                                    !string.IsNullOrEmpty(type) && !string.IsNullOrEmpty(permanent))
                                {//create input and add it to collection
                                    input = new IomInput(childInput.Name, "0", logAddress, true, m_oTypeBuilder.Build(type),(permanent=="1"));
                                    newObj.Profile.Inputs.Add(input);
                                }
                            }

                        }
                        break;
                    case K_OUT_REFERENCES:
                        foreach (XmlNode childOutput in node.ChildNodes)
                        {
                            logAddress = string.Empty;
                            offset = string.Empty;
                            type = string.Empty;
                            idx = string.Empty;
                            output = null;
                            foreach (XmlNode childOut in childOutput.ChildNodes)
                            {
                                switch (childOut.Name)
                                {
                                    case K_LOGICAL_ADDRESS:
                                        logAddress = childOut.InnerText;
                                        break;
                                    case K_SNVT_TYPE:
                                        type = childOut.InnerText;
                                        break;
                                    case K_OUTPUT_OBJ_OFFSET:
                                        offset = childOut.InnerText;
                                        break;
                                    case K_ABSOLUTE_OBJ_INDEX:
                                        idx = childOut.InnerText;
                                        break;
                                }

                                // An output needs LogicalAddress, SNVTType, ObjOffset and
                                // AbsoluteObjectIndex. Outputs created here are connected, not
                                // mapped as object output and not writable. BitSet and
                                // DisplayWritable are not read.
                                if (output == null && !string.IsNullOrEmpty(logAddress) && !string.IsNullOrEmpty(type) &&
                                    !string.IsNullOrEmpty(offset) && !string.IsNullOrEmpty(idx))
                                {//create output and add to collection
                                    output = new IomOutput(childOutput.Name, m_oTypeBuilder.Build(type),
                                        logAddress, true, false, false, Convert.ToInt32(offset), Convert.ToInt32(idx));
                                    newObj.Profile.Outputs.Add(output);
                                }
                            }
                        }
                        break;
                    case K_ATTRIBUTES:
                        foreach (XmlNode childAttribute in node.ChildNodes)
                        {
                            logAddress = string.Empty;
                            // Reset per attribute so that an attribute without isPermanent is not
                            // permanent.
                            permanent = string.Empty;
                            type = string.Empty;
                            value = string.Empty;
                            attribute = null;
                            foreach (XmlNode childAttr in childAttribute.ChildNodes)
                            {
                                switch (childAttr.Name)
                                {
                                    case K_LOGICAL_ADDRESS:
                                        logAddress = childAttr.InnerText;
                                        break;
                                    case K_SNVT_TYPE:
                                        // An empty SNVTType element still counts as seen, because
                                        // it is mapped to type id 10175, so such an attribute can
                                        // still be completed.
                                        if (string.IsNullOrEmpty(childAttr.InnerText))
                                            type = "10175";
                                        else
                                            type = childAttr.InnerText;
                                        break;
                                    case K_VALUE:
                                        value = childAttr.InnerText;
                                        break;
                                    case K_IS_PERMANENT:
                                        permanent = childAttr.InnerText;
                                        break;
                                }

                                // isPermanent is not required, and it only counts if it precedes
                                // the last of the three required elements. For example, children
                                // ordered LogicalAddress, SNVTType, Value, isPermanent create the
                                // attribute at Value with permanent false. GetIomObjectsXmlStream
                                // writes isPermanent before Value.
                                if (attribute == null && !string.IsNullOrEmpty(logAddress) && !string.IsNullOrEmpty(type) &&
                                    !string.IsNullOrEmpty(value))
                                {//create attribute and add it to collection
                                    // Same 10195 case as in Build: the value text is wrapped as
                                    // "{1 value}" and built by the type.
                                    if (string.Compare("10195", type, true) == 0)
                                    {
                                        eType = m_oTypeBuilder.Build(type);
                                        string columns = "{1 " + value + "}";
                                        eVal = eType.CreateValue(columns);
                                        attribute = new IomAttribute(childAttribute.Name, eType as JALBERIO.Common.Types.Type, (permanent=="1"), eVal, logAddress, value);
                                    }
                                    else
                                    {
                                        attribute = new IomAttribute(childAttribute.Name, m_oTypeBuilder.Build(type), (permanent=="1"), logAddress, value);
                                    }
                                    newObj.Profile.Attributes.Add(attribute);
                                }
                            }
                        }
                        break;
                }

                // This check runs after every root child, so the object is created at the first
                // child where both name and iomID are known.
                if (newObj == null && !string.IsNullOrEmpty(name) && !string.IsNullOrEmpty(iomID))
                {
                    newObj = new IomObject(name,iomID);
                    // An empty profile is attached at once so that the member sections that follow
                    // can add to it.
                    newObj.AttachProfile(new ObjectProfile(new Inputs(), new Outputs(), new Attributes()));
                }

            }
            return newObj;
        }

        /// <summary>
        /// Writes the collection as an IomObjects element, with ObjectNumber set to the count and
        /// one Iom child per object in collection order. The nodes belong to a local XmlDocument
        /// and are never attached to it. A caller placing the result in another document must first
        /// import it with ImportNode.
        /// </summary>
        public XmlNode GetIomObjectsXmlStream(IomObjectCollection oIomObjectCollection)
        {
            XmlDocument oXmlDocFile = new XmlDocument();
            int localCounter = 0;

            XmlNode iomObjs = oXmlDocFile.CreateNode(XmlNodeType.Element, K_IOM_OBJECTS, "");
            XMLUtility.AddAttribute(oXmlDocFile, iomObjs, K_OBJECT_NUMBER, oIomObjectCollection.Count.ToString());

            foreach (IomObject oIom in oIomObjectCollection)
            {
                // IomObjID is the object's 1-based position in this collection, not its
                // IomObjNumber. For example, the third object gets 3. FakeBuild reads this back as
                // the application ID.
                localCounter++;
                XmlNode reduced = oXmlDocFile.CreateNode(XmlNodeType.Element, K_IOM, "");
                XMLUtility.AddNode(oXmlDocFile, reduced, K_NAME, oIom.Name);
                XMLUtility.AddNode(oXmlDocFile, reduced, K_ID, oIom.FwID.ToString());
                XMLUtility.AddNode(oXmlDocFile, reduced, K_IOM_OBJ_ID, localCounter.ToString());
                XMLUtility.AddNode(oXmlDocFile, reduced, K_DEV_KEY, oIom.DeviceKey);

                #region Add Inputs
                XmlNode oInputNode = null;
                // A section element is created, and later appended, only when its list is
                // non-empty. When the list is empty the loop never runs, so the null node is never
                // touched and no empty section is written.
                if (oIom.Inputs.Count > 0)
                    oInputNode = oXmlDocFile.CreateNode(XmlNodeType.Element, K_IN_REFERENCES, "");
                foreach (IomInput oInput in oIom.Inputs)
                {
                    XmlNode oAttribute = null;
                    // XML names cannot contain '&', so it is replaced with '_'. A member whose
                    // name contains '&' therefore comes back from FakeBuild under a different
                    // name.
                    oAttribute = oXmlDocFile.CreateNode(XmlNodeType.Element, oInput.Name.Replace("&", "_"), "");//replace happens in the iom ext mod
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_SNVT_TYPE, oInput.Type.NumericID.ToString());
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_SNVT_COMPATIBLE_LIST, oInput.CompatibleList.ToString());

                    // For inputs, BitSet is written only when nonzero; for outputs it is always
                    // written.
                    if (oInput.BitSet != 0)
                        XMLUtility.AddNode(oXmlDocFile, oAttribute, K_BIT_SET, oInput.BitSet.ToString());
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_LOGICAL_ADDRESS, oInput.LogicalAddress);
                    // Booleans are written as "1" or "0" through Convert.ToInt32, which matches
                    // the readers' comparison against "1".
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_IS_PERMANENT, Convert.ToInt32(oInput.IsPermanent).ToString());
                    oInputNode.AppendChild(oAttribute);
                }
                if (oIom.Inputs.Count > 0)
                    reduced.AppendChild(oInputNode);
                #endregion

                #region Add Outputs
                XmlNode oOutputNode = null;
                if (oIom.Outputs.Count > 0)
                    oOutputNode = oXmlDocFile.CreateNode(XmlNodeType.Element, K_OUT_REFERENCES, "");
                foreach (IomOutput oOutput in oIom.Outputs)
                {
                    XmlNode oAttribute = oXmlDocFile.CreateNode(XmlNodeType.Element, oOutput.Name.Replace("&", "_"), "");//replace happens in the iom ext mod
                    // Outputs write TypeID directly, while inputs and attributes write
                    // Type.NumericID.
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_SNVT_TYPE, oOutput.TypeID);
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_LOGICAL_ADDRESS, oOutput.LogicalAddress);
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_BIT_SET, oOutput.BitSet.ToString());
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_OUTPUT_OBJ_OFFSET, oOutput.OutputObjOffset.ToString());
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_ABSOLUTE_OBJ_INDEX, oOutput.AbsoluteObjIndex.ToString());
                    if(oOutput.DisplayWritable)
                        XMLUtility.AddNode(oXmlDocFile, oAttribute, K_DISPLAY_WRITABLE, "1");
                    oOutputNode.AppendChild(oAttribute);
                }
                if (oIom.Outputs.Count > 0)
                    reduced.AppendChild(oOutputNode);
                #endregion

                #region Add Attributes
                XmlNode oAttributesNode = null;
                if (oIom.Attributes.Count > 0)
                    oAttributesNode = oXmlDocFile.CreateNode(XmlNodeType.Element, K_ATTRIBUTES, "");
                foreach (IomAttribute oAttr in oIom.Attributes)
                {
                    XmlNode oAttribute = oXmlDocFile.CreateNode(XmlNodeType.Element, oAttr.Name.Replace("&", "_"), "");//replace happens in the iom ext mod
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_SNVT_TYPE, oAttr.Type.NumericID.ToString());
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_LOGICAL_ADDRESS, oAttr.LogicalAddress);
                    XMLUtility.AddNode(oXmlDocFile, oAttribute, K_IS_PERMANENT, Convert.ToInt32(oAttr.MappedOnPermanentInput).ToString());
                    if (oAttr.Value is IEnumValue)//enum values are written as their numeric value
                    {
                        JALBERIO.Common.Types.IEnumValue val = (JALBERIO.Common.Types.IEnumValue)(object)oAttr.Value;
                        int numVal = val.ToNumeric();
                        XMLUtility.AddNode(oXmlDocFile, oAttribute, K_VALUE, numVal.ToString());
                    }
                    else
                    {
                        // Other values are written as their ToString text. A null Value throws
                        // NullReferenceException here.
                        XMLUtility.AddNode(oXmlDocFile, oAttribute, K_VALUE, oAttr.Value.ToString());
                    }
                    oAttributesNode.AppendChild(oAttribute);
                }
                if (oIom.Attributes.Count > 0)
                    reduced.AppendChild(oAttributesNode);
                #endregion

                iomObjs.AppendChild(reduced);
            }

            return iomObjs;
        }

        #endregion
    }
}
