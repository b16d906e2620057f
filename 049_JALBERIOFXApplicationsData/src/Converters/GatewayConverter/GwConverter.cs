/*
 * Converts a configuration whose top macro holds gateway objects with N2Devices into one that
 * declares the gateway devices and uses new gateway objects built from them. Convert queues these
 * gateway objects for removal and collects their devices. It then writes a GatewayDevices node,
 * parses it back into device models, and builds and writes the new objects. Next it lets the
 * managers redirect events, trends, displays and interlinks, removes the queued objects and
 * applies the changes. Errors go to the shared ConversionErrors instance, which the count and
 * description members read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.XPath;
using System.IO;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.FX.Applications.Data;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    public class GwConverter
    {
        #region Constants
        private const int K_X_OFFSET = 100;
        private const int K_Y_OFFSET = 100;

        /// <summary>
        /// These are the section names under a gateway object; pSetBindings compares its node's
        /// name with them to set the binding flags.
        /// </summary>
        private const string K_XMLNODE_INPUTS = "Inputs";
        private const string K_XMLNODE_OUTPUTS = "Outputs";
        private const string K_XMLNODE_ATTRIBUTES = "Attributes";
        #endregion

        #region Internal members
        private string m_strInputFile;

        private XmlDocument m_oXmlDocApd;

        /// <summary>
        /// Each Convert call recreates this collection.
        /// </summary>
        private ConvGwDevices m_oGwDevices;

        private ConvAppObjects m_oAppObjects;

        /// <summary>
        /// These are old gateway objects that stay in the shared object list until interlinks are
        /// moved, then are removed together.
        /// </summary>
        private List<ConvAppObject> m_oLisAppObjectsToRemove;

        /// <summary>
        /// Both values are passed unchanged to the device node builder for every device.
        /// </summary>
        private string m_strMasterDeviceID;
        private string m_strMasterDeviceFwVer;
        #endregion

        #region Constructor
        public GwConverter(string strInputFile, string strMasterDeviceName, string strMasterDeviceFwVer)
        {
            this.m_strMasterDeviceID = strMasterDeviceName;
            this.m_strMasterDeviceFwVer = strMasterDeviceFwVer;
            m_strInputFile = strInputFile;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Always returns the document, even after a failure. A failed device build returns early,
        /// and any exception is caught and recorded as critical, so callers must check ErrorsCount;
        /// the document may then be partly changed.
        /// </summary>
        public XmlDocument Convert()
        {
            m_oXmlDocApd = new XmlDocument();

            int nGatewayObjExpected = 0;

            m_oGwDevices = new ConvGwDevices();

            string strLogFile;
            XmlNode oXmlNodeTool;
            XmlNodeList oXmlNodeListMacroObjects;
            ConvGwObject oGwObject;
            bool bSuccess;
            ConvXmlUtility oXmlUtility;
            XmlNode oXmlNodeRoot;
            XmlNode oXmlNodeAppObjectsMacroroot;
            XmlNode oXmlNodeNewGatewayDevicesRoot;
            XmlNode oXmlNodeNewGatewayDevice;
            XPathDocument oXPathDocumentApdCopy;
            ISectionParser oParserGatewayV5;
            IGatewayDevicesBuilder oBuilderGwDevice;
            IList<IGatewayDevice> oListGwDevices;
            int i;
            ConvEventsManager oEventsManager;
            ConvTrendsManager oTrendsManager;
            ConvDisplayManager oDisplayManager;
            ConnectionsManager oConnectionsManager;

            try
            {
                // The previous log is deleted up front, so a run without warnings leaves no log
                // file.
                strLogFile = m_strInputFile + ".log";

                if (File.Exists(strLogFile))
                    File.Delete(strLogFile);

                m_oXmlDocApd.Load(m_strInputFile);

                //update tool
                oXmlNodeTool = m_oXmlDocApd.SelectSingleNode("Configuration/Tool");
                oXmlNodeTool.InnerText = "FXBuilder 5.0.0";

                m_oAppObjects = new ConvAppObjects();
                m_oLisAppObjectsToRemove = new List<ConvAppObject>();

                // The error list is shared, so it is cleared for each run; an error raised before
                // this point, such as a failed load, is added on top of what an earlier run left.
                ConversionErrors.GetInstance().Clear();

                oXmlNodeListMacroObjects = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_Configuration/AppObjects").ChildNodes;

                foreach (XmlNode oXmlNodeMacroObj in oXmlNodeListMacroObjects)
                {
                    // The name is compared upper-cased, so "O_gateway_id" nodes match. A gateway
                    // object without N2Devices is kept as an ordinary object.
                    if (oXmlNodeMacroObj.Name.ToUpper() == "O_GATEWAY_ID" && oXmlNodeMacroObj.SelectSingleNode("N2Devices") != null)
                    {
                        nGatewayObjExpected++;

                        oGwObject = new ConvGwObject(m_oAppObjects, oXmlNodeMacroObj);

                        oGwObject.AttachProfile(new ConvAppObjectProfile(oXmlNodeMacroObj));

                        oGwObject.ToBeRemoved = true;

                        m_oLisAppObjectsToRemove.Add(oGwObject);

                        // Every child, gateway or not, goes into the list in document order, so
                        // list positions match the object indexes stored in the input.
                        m_oAppObjects.Add(oGwObject);

                        bSuccess = this.pBuildGatewayDevices(oXmlNodeMacroObj, oGwObject);

                        // A failed device build ends the conversion before the GatewayDevices node
                        // and the new objects are written.
                        if (!bSuccess)
                            return m_oXmlDocApd;
                    }
                    else
                    {
                        m_oAppObjects.Add(new ConvAppObject(m_oAppObjects, oXmlNodeMacroObj));
                    }
                }

                oXmlUtility = new ConvXmlUtility(m_oXmlDocApd);
                oXmlNodeRoot = m_oXmlDocApd.SelectSingleNode("Configuration");
                oXmlNodeAppObjectsMacroroot = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects");
                // The new node is inserted before Configuration/AppObjects and gets one child per
                // device, in the collection's enumeration order.
                oXmlNodeNewGatewayDevicesRoot = oXmlUtility.InsertNodeBefore(oXmlNodeRoot, oXmlNodeAppObjectsMacroroot, "GatewayDevices");

                foreach (ConvGwDevice oGwDevice in m_oGwDevices)
                {
                    oXmlNodeNewGatewayDevice = ConvXmlBuilder.BuildGwDeviceXmlNode(oGwDevice, m_oXmlDocApd, m_strMasterDeviceID, m_strMasterDeviceFwVer);
                    oXmlNodeNewGatewayDevicesRoot.AppendChild(oXmlNodeNewGatewayDevice);
                }

                //Here we pass a clone of the current document because the process change it
                oXPathDocumentApdCopy = XmlUtility.ConvertXmlNodeToXPathDocument(m_oXmlDocApd);

                // The copy is taken after the device nodes are written, so the parser reads
                // exactly those nodes.
                oParserGatewayV5 = new GatewayDevicesParserV5();
                oBuilderGwDevice = new GatewayDevicesBuilder();

                oParserGatewayV5.Parse(oXPathDocumentApdCopy, oBuilderGwDevice, new ParseContext(false), null);

                oListGwDevices = oBuilderGwDevice.GetResult();

                // Devices are paired with parsed models by position, which relies on the parser
                // returning them in the order the earlier loop wrote them. m_oGwDevices must not
                // change between the two loops.
                i = 0;
                foreach (ConvGwDevice oGwDevice in m_oGwDevices)
                {
                    oGwDevice.BuildNewGwObjects(m_oAppObjects, oListGwDevices[i]);
                    ++i;
                }

                // The new objects go into the XML and the shared list before the managers are
                // built and before any object is removed.
                pAddNewGwObjectsToApd();

                oEventsManager = new ConvEventsManager(m_oXmlDocApd, m_oGwDevices, m_oAppObjects);
                oTrendsManager = new ConvTrendsManager(m_oXmlDocApd, m_oGwDevices, m_oAppObjects);
                oDisplayManager = new ConvDisplayManager(m_oXmlDocApd, m_oGwDevices, oTrendsManager, oEventsManager, m_oAppObjects);
                oConnectionsManager = new ConnectionsManager(m_oXmlDocApd, m_oAppObjects);

                //Moves all interlinks where an output of a gateway object is involved
                oConnectionsManager.MoveConnections();

                //Remove all gateway objects
                m_oAppObjects.Remove(m_oLisAppObjectsToRemove);

                //Fixes the index keys after the deletion
                m_oAppObjects.RemapKeys();

                //Apply the changes made on the XML
                oTrendsManager.ApplyChanges();
                // Like the trend changes above, these run after RemapKeys, so the indexes and keys
                // they write are the final ones.
                oEventsManager.ApplyChanges();
                oDisplayManager.ApplyChanges();
                oConnectionsManager.ApplyChanges();

                //Update NumberOfObjects node
                XmlNode oXmlNodeNumberOfObjects = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/NumberOfObjects");
                // For example, 40 objects in the input, 2 old gateway objects and 5 new objects
                // give 43.
                int nTotalObjects = int.Parse(oXmlNodeNumberOfObjects.InnerText);
                nTotalObjects -= nGatewayObjExpected;
                nTotalObjects += m_oGwDevices.GetNewGwObjectsCount();
                oXmlNodeNumberOfObjects.InnerText = nTotalObjects.ToString();

                //Log file
                if (ConversionErrors.GetInstance().ErrorsCount(ConvErrorLevel.Warning) > 0)
                {
                    // The log is written only when there are warnings, but it then lists errors of
                    // every level.
                    using (StreamWriter sw = new StreamWriter(strLogFile))
                    {
                        sw.WriteLine(ConversionErrors.GetInstance().GetDescription(ConvErrorLevel.All));
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, such as one from an unknown device name or an absent or malformed
                // XML node, ends the run here as a critical error.
                ConversionErrors.GetInstance().Add(new ConversionError(ConvErrorLevel.Critical, ex.Message));
            }

            return m_oXmlDocApd;
        }

        /// <summary>
        /// These members read the shared error list, so they report the latest Convert run of any
        /// GwConverter instance.
        /// </summary>
        public string GetErrorsDescription()
        {
            return ConversionErrors.GetInstance().GetDescription(ConvErrorLevel.Critical);
        }

        public string GetWarningDescription()
        {
            return ConversionErrors.GetInstance().GetDescription(ConvErrorLevel.Warning);
        }

        public int ErrorsCount
        {
            get { return ConversionErrors.GetInstance().ErrorsCount(ConvErrorLevel.Critical); }
        }

        public int WarningsCount
        {
            get { return ConversionErrors.GetInstance().ErrorsCount(ConvErrorLevel.Warning); }
        }

        /// <summary>
        /// This functions adds all new "native" objects to the XML.
        /// </summary>
        private void pAddNewGwObjectsToApd()
        {
            ConvXmlUtility oXmlUtility;
            XmlNode oXmlNodeCurrent;
            XmlNode oXmlNodeParent;
            XmlNode oXmlNodeOutReferences;
            XmlNode oXmlNodeOutReference;
            Dictionary<string, ConvObjectItem> oDictMatchingOutputs;

            oXmlUtility = new ConvXmlUtility(m_oXmlDocApd);

            oXmlNodeCurrent = null;
            oXmlNodeParent = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_Configuration/AppObjects");

            //Search for all outputs that will be connected to one or more of the new N1 objects. Once we have them we will create a list of displayable outputs that the object should have
            foreach (ConvGwDevice oGwDevice in m_oGwDevices)
            {
                // For each device, the displayable outputs of its old objects are mapped by
                // GetObjectItemPart and upper-cased. Outputs it maps to null are skipped, and only
                // the dictionary keys are consulted later.
                oDictMatchingOutputs = new Dictionary<string, ConvObjectItem>();

                foreach (ConvAppObject oOldObject in oGwDevice.OldAppObjects)
                {
                    foreach (ConvObjectItem oItemCurrent in oOldObject.Profile.Outputs)
                    {
                        if (oItemCurrent.IsDisplayable)
                        {
                            string strOutPartName = ConvUtility.GetObjectItemPart(oGwDevice, oItemCurrent.Name);

                            if (strOutPartName != null)
                            {
                                strOutPartName = strOutPartName.ToUpper();
                                if (!oDictMatchingOutputs.ContainsKey(strOutPartName))
                                    oDictMatchingOutputs.Add(strOutPartName, oItemCurrent);
                            }
                        }
                    }
                }

                foreach (ConvAppObject oNewObject in oGwDevice.NewAppObjects)
                {
                    //Node for the object itself ("O_gateway_id")
                    oXmlNodeOutReferences = null;

                    oXmlNodeOutReference = null;

                    ConvGwObject oGwObj = (ConvGwObject)oNewObject;

                    //Create the object inside the XML
                    oXmlNodeCurrent = oXmlUtility.AppendNode(oXmlNodeParent, "O_gateway_id");
                    oXmlUtility.AppendValueNode(oXmlNodeCurrent, "UserName", oGwObj.UserName);
                    oXmlUtility.AppendValueNode(oXmlNodeCurrent, "X_Position", oGwObj.Xpos);
                    oXmlUtility.AppendValueNode(oXmlNodeCurrent, "Y_Position", oGwObj.Ypos);
                    oXmlUtility.AppendValueNode(oXmlNodeCurrent, "DevKey", oGwDevice.Key);
                    oXmlUtility.AppendValueNode(oXmlNodeCurrent, "GwObjID", oGwObj.GwObjID.ToString());
                    
                    //Search all outputs and add the displayable ones
                    foreach (ConvObjectItem oItemCurrent in oNewObject.Profile.Outputs)
                    {
                        // An output of a new object is marked displayable when its upper-cased
                        // name matches a collected name. OutReferences is created on the first
                        // match only, and each match adds a child element named after the output.
                        if (oDictMatchingOutputs.ContainsKey(oItemCurrent.Name.ToUpper()))
                        {
                            oXmlNodeOutReferences = oXmlNodeCurrent.SelectSingleNode("OutReferences");
                            if (oXmlNodeOutReferences == null)
                                oXmlNodeOutReferences = oXmlUtility.AppendNode(oXmlNodeCurrent, "OutReferences");

                            oXmlNodeOutReference = oXmlUtility.AppendNode(oXmlNodeOutReferences, oItemCurrent.Name);
                            oXmlUtility.AppendValueNode(oXmlNodeOutReference, "IsDisplayable", "1");
                        }
                    }
                }
            }
        }

        private XmlNodeList pGetGatewayObjectsList()
        {
            return m_oXmlDocApd.SelectNodes("Configuration/AppObjects/O_Macro/I_Configuration/AppObjects/O_gateway_id");
        }

        /// <summary>
        /// Resolves each enabled device entry to the shared device for its address, builds its
        /// points, and links the device and the gateway object both ways. It then marks which
        /// points the object's Inputs, Outputs and Attributes sections use. Returns false when
        /// building points fails, or when an address was seen before with a different device name
        /// or profile.
        /// </summary>
        private bool pBuildGatewayDevices(XmlNode oXmlNodeGatewayObject, ConvGwObject oGwObject)
        {
            bool bSuccess = false;
            ConvGwDevice oGwDeviceCurrent = null;
            IConvGwPoints oGwPoints = null;

            XmlNode oXmlNodeN2Devices = oXmlNodeGatewayObject.SelectSingleNode("N2Devices");

            foreach (XmlNode oXmlNodeN2Device in oXmlNodeN2Devices.ChildNodes)
            {
                XmlNode oXmlNodeN2Objects = oXmlNodeN2Device.SelectSingleNode("N2Objects");

                if (oXmlNodeN2Objects != null)
                {
                    // Address, Enable and UserName are read before the enable check, so even a
                    // disabled entry needs all three and a numeric Address.
                    int nAddress = int.Parse(oXmlNodeN2Device.SelectSingleNode("Address").InnerText);
                    string strEnable = oXmlNodeN2Device.SelectSingleNode("Enable").InnerText;
                    string strUserName = oXmlNodeN2Device.SelectSingleNode("UserName").InnerText;
                    string strDeviceName = oXmlNodeN2Device.Name.ToUpper();

                    // A disabled device is skipped like one without N2Objects.
                    if (strEnable != "1")
                        continue;

                    oGwDeviceCurrent = m_oGwDevices.GetItem(nAddress, strDeviceName, strUserName);

                    switch (oGwDeviceCurrent.Type)
                    {
                        case ConvGwDevice.K_TYPE_SYS91:
                            // A new device always passes, since both names are upper-cased; the
                            // check catches an address first seen under the other Sys91 device
                            // name.
                            if (strDeviceName != oGwDeviceCurrent.DeviceName)
                            {
                                ConversionErrors.GetInstance().Add(new ConversionError(ConvErrorLevel.Critical, "Gateway found with same address (" + oGwDeviceCurrent.Address + ") and different profile"));
                                return false;
                            }

                            oGwPoints = new ConvSys91GwPoints(oGwDeviceCurrent);
                            bSuccess = oGwPoints.Build(oXmlNodeN2Objects);

                            if (!bSuccess)
                                return false;

                            // The first entry for an address provides the points; later entries
                            // are merged into them.
                            if (oGwDeviceCurrent.GwPoints == null)
                                oGwDeviceCurrent.GwPoints = oGwPoints;
                            else
                                oGwDeviceCurrent.GwPoints.Merge(oGwPoints);
                            break;
                        case ConvGwDevice.K_TYPE_N2OPEN:
                            oGwPoints = new ConvN2GwPoints(oGwDeviceCurrent);
                            bSuccess = oGwPoints.Build(oXmlNodeN2Objects);

                            if (!bSuccess)
                                return false;

                            if (oGwDeviceCurrent.GwPoints == null)
                                oGwDeviceCurrent.GwPoints = oGwPoints;
                            else
                            {
                                // Unlike Sys91, a repeated entry must have points equal to the
                                // existing ones before they are merged.
                                bSuccess = oGwDeviceCurrent.GwPoints.Equals(oGwPoints);
                                if (!bSuccess)
                                {
                                    ConversionErrors.GetInstance().Add(new ConversionError(ConvErrorLevel.Critical, "Gateway found with same address (" + oGwDeviceCurrent.Address + ") and different profile"));
                                    return false;
                                }
                                oGwDeviceCurrent.GwPoints.Merge(oGwPoints);
                            }
                            break;
                    }

                    // This runs for every enabled entry, so the object lands in the OldAppObjects
                    // of each of its devices, where it later supplies positions and displayable
                    // outputs.
                    oGwDeviceCurrent.OldAppObjects.Add(oGwObject);
                    oGwObject.AddDevice(oGwDeviceCurrent);
                }
            }

            //tries to identify the I/O/A connections
            XmlNode oXmlNodeInputs = oXmlNodeGatewayObject.SelectSingleNode(K_XMLNODE_INPUTS);
            // Sections are processed in the order Inputs, Outputs, Attributes. Every call sets all
            // three flags, so an attribute listed in several sections keeps the flags of the last
            // one.
            if (oXmlNodeInputs != null)
                pSetBindings(oXmlNodeInputs, oGwObject);

            XmlNode oXmlNodeOutputs = oXmlNodeGatewayObject.SelectSingleNode(K_XMLNODE_OUTPUTS);
            if (oXmlNodeOutputs != null)
                pSetBindings(oXmlNodeOutputs, oGwObject);

            XmlNode oXmlNodeAttributes = oXmlNodeGatewayObject.SelectSingleNode(K_XMLNODE_ATTRIBUTES);
            if (oXmlNodeAttributes != null)
                pSetBindings(oXmlNodeAttributes, oGwObject);

            return true;
        }

        /// <summary>
        /// uses the PI_BINDING and PIGROUP_BINDING of the old GW objects in order to verify the I/O/A attributes links between old OBJ and new GObj form GWSE 
        /// </summary>
        private void pSetBindings(XmlNode oXmlNode, ConvGwObject oGwObject)
        {
            string strObjectItemName = null;
            string strAttribName = null;
            ConvGwDevice oGwDevice = null;
            IConvGwAttribute oGwAttribute = null;
            int nIndexPIGROUP = 0;
            string strNewObjectItemName = null;

            foreach (XmlNode oBindingNode in oXmlNode.ChildNodes)
            {
                oGwDevice = ConvUtility.GetDeviceFromObjectItem(oGwObject, oBindingNode.Name, out strNewObjectItemName);

                if (oGwDevice == null)
                    continue;

                switch (oGwDevice.Type)
                {
                    case ConvGwDevice.K_TYPE_SYS91:
                        // A Sys91 item name is split at its first underscore, so "AI3_VALUE" gives
                        // point "AI3" and attribute "VALUE". Names with no underscore are skipped.
                        nIndexPIGROUP = strNewObjectItemName.IndexOf('_');

                        if (nIndexPIGROUP == -1)
                            continue;

                        strObjectItemName = strNewObjectItemName.Substring(0, nIndexPIGROUP);
                        strAttribName = strNewObjectItemName.Substring(nIndexPIGROUP + 1);
                        IConvGwPoint oPoint = oGwDevice.GwPoints.GetItem(strObjectItemName);
                        oGwAttribute = oPoint.Attributes.GetItem(strAttribName.ToUpper());
   
                        // Exactly one flag ends up true, chosen by the section node's name.
                        oGwAttribute.BindAsInput = oXmlNode.Name == K_XMLNODE_INPUTS;
                        oGwAttribute.BindAsOutput = oXmlNode.Name == K_XMLNODE_OUTPUTS;
                        oGwAttribute.BindAsAttribute = oXmlNode.Name == K_XMLNODE_ATTRIBUTES;
                        break;
                    case ConvGwDevice.K_TYPE_N2OPEN:
                        // The attribute is looked up by the upper-cased item name, and a null
                        // result is skipped.
                        oGwAttribute = oGwDevice.GwPoints.FindFirstMatchingAttribute(strNewObjectItemName.ToUpper());
                        if (oGwAttribute != null)
                        {
                            oGwAttribute.BindAsInput = oXmlNode.Name == K_XMLNODE_INPUTS;
                            oGwAttribute.BindAsOutput = oXmlNode.Name == K_XMLNODE_OUTPUTS;
                            oGwAttribute.BindAsAttribute = oXmlNode.Name == K_XMLNODE_ATTRIBUTES;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Returns the depth of the deepest macro holding an O_gateway_id, counting the top macro
        /// as 1, or 0 when there is none. Convert itself handles only gateway objects placed
        /// directly in the top macro, that is, level 1.
        /// </summary>
        public static int GetMaxGatewayObjectMacroLevel(XPathDocument oXPathDocument)
        {
            XPathNavigator oNavigatorDoc = oXPathDocument.CreateNavigator();
            XPathNavigator oNavigatorMacroObj = oNavigatorDoc.SelectSingleNode("Configuration/AppObjects/O_Macro");
            return pGetMaxGatewayObjectMacroLevelImpl(oNavigatorMacroObj, 0);
        }

        /// <summary>
        /// For example, if the top macro holds no gateway object but contains a nested macro that
        /// does, the nested call returns 2, and so does the result. A macro without
        /// I_Configuration/AppObjects yields 0.
        /// </summary>
        private static int pGetMaxGatewayObjectMacroLevelImpl(XPathNavigator oNavigatorMacroObj, int nLevel)
        {
            ++nLevel;

            int nMaxLevel = 0;

            XPathNavigator oNavigator = oNavigatorMacroObj.SelectSingleNode("I_Configuration/AppObjects");

            if (oNavigator != null)
            {
                XPathNavigator oNavigatorApp = oNavigator.SelectSingleNode("O_gateway_id");

                if (oNavigatorApp != null)
                {
                    nMaxLevel = nLevel;
                }

                XPathNodeIterator oIter = oNavigator.Select("O_Macro");

                while (oIter.MoveNext())
                {
                    nMaxLevel = Math.Max(nMaxLevel, pGetMaxGatewayObjectMacroLevelImpl(oIter.Current, nLevel));
                }
            }

            return nMaxLevel;
        }
        #endregion Methods
        }
}
