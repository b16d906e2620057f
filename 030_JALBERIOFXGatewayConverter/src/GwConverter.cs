/*
 * Converts an APD configuration file that holds old-style gateway objects, meaning O_gateway_id
 * nodes with an N2Devices child, into the new gateway layout. ConvertAPD loads the file and wraps
 * each object. It groups the old gateway objects' devices into GwDevices, then builds new gateway
 * objects per device and appends their XML nodes. Next, events, trends, displays and connections
 * are handed to managers. Old objects are removed, keys are remapped and the managers apply their
 * changes. Last, a GatewayDevices section is inserted and the object count is fixed. Errors go to
 * the ConversionErrors singleton, which the count and description members read back. Save writes
 * the document to the output file.
 */
using System;
using System.Xml;
using System.Diagnostics;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows;
using JALBERIO.FX.UI.Gateway;
using JALBERIO.FX.Devices.Gateway;
using System.IO;
using System.Configuration;

namespace JALBERIO.FX.GatewayConverter
{
    public class GwConverter
    {
        private const int K_X_OFFSET = 100;
        private const int K_Y_OFFSET = 100;
        /// <summary>
        /// These section names also decide, in pSetBindings, which of the three binding flags an
        /// attribute receives.
        /// </summary>
        private const string K_XMLNODE_INPUTS = "Inputs";
        private const string K_XMLNODE_OUTPUTS = "Outputs";
        private const string K_XMLNODE_ATTRIBUTES = "Attributes";

        private string m_strSourceFile = null;
        private XmlDocument m_oXmlDocApd = new XmlDocument();
        private GwDevices m_oGwDevices = null;
        private AppObjects m_oAppObjects = null;
        /// <summary>
        /// Filled during parsing with every old gateway object, then removed from m_oAppObjects in
        /// one call after the connections have moved.
        /// </summary>
        private List<AppObject> m_oLisAppObjectsToRemove = null;
        private string m_strOutputFile = null;
 
        public GwConverter(string strInputFile, string strOutputFile)
        {
            m_strSourceFile = strInputFile;
            m_strOutputFile = strOutputFile;
        }

        /// <summary>
        /// Sets process-wide values in Globals, shared by every converter instance rather than
        /// stored per instance.
        /// </summary>
        public static void Init(string strDBpath, string strMeasureSystem, string strMasterDeviceName, string strMasterDeviceFirmwareVersion)
        {
            Globals.XmlDBPath = strDBpath;
            Globals.MeasureSystem = strMeasureSystem;
            Globals.MasterDeviceName = strMasterDeviceName;
            Globals.MasterDeviceFirmwareVersion = strMasterDeviceFirmwareVersion;
        }

        /// <summary>
        /// Loads the source into the same document that ConvertAPD reloads later. It returns true
        /// as soon as any O_GATEWAY_ID child (any case) has an N2Devices node. Load and path errors
        /// are not caught here.
        /// </summary>
        public bool IsOldGatewayFormat()
        {
            m_oXmlDocApd.Load(m_strSourceFile);
            foreach(XmlNode objNode in m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_Configuration/AppObjects").ChildNodes)
            {
                if(objNode.Name.ToUpper() == "O_GATEWAY_ID")
                {
                    if(objNode.SelectSingleNode("N2Devices") != null)
                        return true;
                }
            }
            return false;
        }

        public void ConvertAPD()
        {
            int nDeletedObjects = 0; 
            m_oGwDevices = new GwDevices(); 
            try
            {
                // The log sits next to the source file and is deleted first, so a run without
                // warnings leaves no log from an earlier run.
                string strLogFile = m_strSourceFile + ".log";
                if (File.Exists(strLogFile))
                    File.Delete(strLogFile);

                m_oAppObjects = new AppObjects();                
                m_oLisAppObjectsToRemove = new List<AppObject>();
                // The error store is a singleton, so it is cleared here to keep messages from an
                // earlier conversion out of the counts.
                ConversionErrors.GetInstance().Clear();

                m_oXmlDocApd.Load(m_strSourceFile);
                XmlNodeList ObjectListNode = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_Configuration/AppObjects").ChildNodes;
                foreach (XmlNode objectNode in ObjectListNode)
                {
                    // Only gateway objects with N2Devices are old format. Every other object,
                    // including a gateway object without N2Devices, is kept as a plain AppObject.
                    if (objectNode.Name.ToUpper() == "O_GATEWAY_ID" && objectNode.SelectSingleNode("N2Devices") != null)
                    {
                        nDeletedObjects++;
                        GwObject oGwObject = new GwObject(m_oAppObjects, objectNode);
                        oGwObject.AttachProfile(new AppObjectProfile(objectNode));
                        // The old object is still added to m_oAppObjects, so the managers can
                        // resolve references to it before it is removed.
                        oGwObject.ToBeRemoved = true;
                        m_oLisAppObjectsToRemove.Add(oGwObject);
                        m_oAppObjects.Add(oGwObject);

                        bool bOk = pBuildGatewayDevices(objectNode, oGwObject);
                        // pBuildGatewayDevices has already recorded a Critical error. Returning
                        // here leaves the XML unchanged, since nothing has been appended yet.
                        if(!bOk)
                            return;
                    }
                    else
                        m_oAppObjects.Add(new AppObject(m_oAppObjects, objectNode));
                }

                // New gateway objects can only be built after every old object has been parsed. A
                // device at one address can gather points from several old objects.
                foreach(GwDevice oGwDevice in m_oGwDevices)
                {
                    oGwDevice.BuildNewGwObjects(m_oAppObjects);
                }

                pAddNewGwObjectsToApd();

                // The managers are built while the old objects and keys are still in place. Event
                // and Trend resolve old gateway objects by their old key in their constructors.
                EventsManager oEventsManager = new EventsManager(m_oXmlDocApd, m_oGwDevices, m_oAppObjects);
                TrendsManager oTrendsManager = new TrendsManager(m_oXmlDocApd, m_oGwDevices, m_oAppObjects);
                DisplayManager oDisplayManager = new DisplayManager(m_oXmlDocApd, m_oGwDevices, oTrendsManager, oEventsManager, m_oAppObjects);
                ConnectionsManager oConnectionsManager = new ConnectionsManager(m_oXmlDocApd, m_oAppObjects);
                oConnectionsManager.MoveConnections();

                // Old objects go before RemapKeys, and ApplyChanges runs after both. Event and
                // Trend compute ItemKey on demand, so it then uses the remapped GlobalKey.
                m_oAppObjects.Remove(m_oLisAppObjectsToRemove);
                m_oAppObjects.RemapKeys();

                oTrendsManager.ApplyChanges();
                oEventsManager.ApplyChanges();
                oDisplayManager.ApplyChanges();
                oConnectionsManager.ApplyChanges();

                XmlUtility oXmlUtility = new XmlUtility(m_oXmlDocApd);
                XmlNode ConfigNode = m_oXmlDocApd.SelectSingleNode("Configuration");
                XmlNode AppObjListNode = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects");
                // The GatewayDevices node goes before AppObjects under Configuration, and its
                // content comes from serialising all devices.
                XmlNode GatewayDevicesListNode = oXmlUtility.InsertNodeBefore(ConfigNode, AppObjListNode, "GatewayDevices");
                
                String strGatewayDevicesXmlStream = XmlBuilder.BuildGatewayDevicesXmlStream(m_oGwDevices);
                GatewayDevicesListNode.InnerXml = strGatewayDevicesXmlStream;

                XmlNode nodeObjectCount = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/NumberOfObjects");
                // Example: 20 objects recorded, 2 old gateway objects removed and 5 new ones built
                // gives 20 - 2 + 5 = 23.
                int nCurrentObjectCount = int.Parse(nodeObjectCount.InnerText);
                nCurrentObjectCount -= nDeletedObjects;
                nCurrentObjectCount += m_oGwDevices.GetNewGwObjectsCount();
                nodeObjectCount.InnerText = nCurrentObjectCount.ToString();

                // The log is written only when at least one warning exists, and it holds the
                // description requested at the Undefined level.
                if (ConversionErrors.GetInstance().ErrorsCount(ConversionError.Level.Warning) > 0)
                {
                    using (StreamWriter sw_log = new StreamWriter(strLogFile))
                        sw_log.WriteLine(ConversionErrors.GetInstance().GetDescription(ConversionError.Level.Undefined));
                }
            }
            catch (Exception e)
            {
                // Any exception becomes a Critical error, so ConvertAPD itself does not throw.
                // Callers must check ErrorsCount before calling Save.
                ConversionErrors.GetInstance().Add(new ConversionError(ConversionError.Level.Critical, e.Message));                
            }
        }

        public string GetErrorsDescription()
        {
            return ConversionErrors.GetInstance().GetDescription(ConversionError.Level.Critical);
        }

        public string GetWarningDescription()
        {
            return ConversionErrors.GetInstance().GetDescription(ConversionError.Level.Warning);
        }

        public int ErrorsCount
        {
            get
            {
                return ConversionErrors.GetInstance().ErrorsCount(ConversionError.Level.Critical);
            }
        }

        public int WarningsCount
        {
            get
            {
                return ConversionErrors.GetInstance().ErrorsCount(ConversionError.Level.Warning);
            }
        }

        /// <summary>
        /// Writes the in-memory document, converted or not, to the output path given to the
        /// constructor.
        /// </summary>
        public void Save()
        {
            m_oXmlDocApd.Save(m_strOutputFile);
        }

        /// <summary>
        /// For each device, outputs that were displayable on any of its old gateway objects are
        /// collected. Each new object of that device then gets an O_gateway_id node, and those same
        /// outputs are listed under OutReferences with IsDisplayable set to 1.
        /// </summary>
        private void pAddNewGwObjectsToApd()
        {
            XmlUtility oXmlUtility = new XmlUtility(m_oXmlDocApd);

            XmlNode nodeObject = null;
            XmlNode nodeOutReferences = null;            

            XmlNode ObjectListNode = m_oXmlDocApd.SelectSingleNode("Configuration/AppObjects/O_Macro/I_Configuration/AppObjects");
            foreach (GwDevice oGwDevice in m_oGwDevices)
            {
                Dictionary<string, ObjectItem> dicGwObjectsOldOutputs = new Dictionary<string, ObjectItem>();
                foreach (AppObject oldAppObject in oGwDevice.OldAppObjects)
                {
                    foreach (ObjectItem oOutput in oldAppObject.Profile.Outputs)
                    {
                        if (oOutput.IsDisplayable)
                        {
                            // Keys are the upper-cased item part of the old output name, so names
                            // differing only in case or prefix collapse to one entry. The first
                            // output seen is kept.
                            string strOutputName = Utility.GetObjectItemPart(m_oGwDevices, oOutput.Name).ToUpper(); 
                            if (!dicGwObjectsOldOutputs.ContainsKey(strOutputName))
                            {
                                dicGwObjectsOldOutputs.Add(strOutputName, oOutput);
                            }
                        }
                    }
                }
                foreach (AppObject newObject in oGwDevice.NewAppObjects)
                {
                    nodeObject = null;
                    nodeOutReferences = null;
                    GwObject newGwObject = (GwObject)newObject;
                    // The node is appended at the end of the object list, after all existing
                    // objects.
                    nodeObject = oXmlUtility.AppendNode(ObjectListNode, "O_gateway_id");
                    oXmlUtility.AppendValueNode(nodeObject, "UserName", newGwObject.UserName);
                    oXmlUtility.AppendValueNode(nodeObject, "X_Position", newGwObject.Xpos);
                    oXmlUtility.AppendValueNode(nodeObject, "Y_Position", newGwObject.Ypos);
                    oXmlUtility.AppendValueNode(nodeObject, "DevKey", oGwDevice.Key);
                    oXmlUtility.AppendValueNode(nodeObject, "GwObjID", newGwObject.GwObjID.ToString());

                    foreach (ObjectItem oOutput in newObject.Profile.Outputs)
                    {
                        // New output names are upper-cased to match the dictionary keys.
                        // OutReferences is created only for the first matching output, so objects
                        // without displayable outputs get none.
                        if (dicGwObjectsOldOutputs.ContainsKey(oOutput.Name.ToUpper()))
                        {
                            nodeOutReferences = nodeObject.SelectSingleNode("OutReferences");
                            if (nodeOutReferences == null)
                            {
                                nodeOutReferences = oXmlUtility.AppendNode(nodeObject, "OutReferences");
                            }
                            XmlNode nodeOutput = oXmlUtility.AppendNode(nodeOutReferences, oOutput.Name);
                            oXmlUtility.AppendValueNode(nodeOutput, "IsDisplayable", "1");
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
        /// Registers one old gateway object with every device listed under its N2Devices node and
        /// merges each device's points. It then marks which device attributes the object binds as
        /// inputs, outputs or attributes. It returns false after recording a Critical error; parse
        /// failures such as a missing Address throw instead and are caught in ConvertAPD.
        /// </summary>
        private bool pBuildGatewayDevices(XmlNode oXmlNodeGatewayObject, GwObject oGwObject)
        {
            bool bOk = false;
            GwDevice oGwDevice = null;
            IGwPoints oGwPoints = null;
            XmlNode devicesNode = oXmlNodeGatewayObject.SelectSingleNode("N2Devices");
            foreach (XmlNode deviceNode in devicesNode.ChildNodes)
            {
                XmlNode pointsNode = deviceNode.SelectSingleNode("N2Objects");
                int nDeviceAddress = int.Parse(deviceNode.SelectSingleNode("Address").InnerText);
                string strEnable = deviceNode.SelectSingleNode("Enable").InnerText;
                string strUserName = deviceNode.SelectSingleNode("UserName").InnerText;
                string strDeviceName = deviceNode.Name.ToUpper();
                Debug.Assert(strEnable == "1", "Gateway Device disabled");
                
                // Create or retrieve device and read/merge points if not created already
                oGwDevice = m_oGwDevices.GetItem(nDeviceAddress, strDeviceName, strUserName);
                switch (oGwDevice.Type)
                {
                    case "Sys91":
                        // A Sys91 device found again must have the same node name. A different
                        // name at the same address counts as a profile conflict.
                        if (strDeviceName != oGwDevice.DeviceName)
                        {
                            ConversionErrors.GetInstance().Add(new ConversionError(ConversionError.Level.Critical, "Gateway found with same address ("+oGwDevice.Address+") and different profile"));
                            return false;
                        }
                        oGwPoints = new Sys91GwPoints(oGwDevice);
                        bOk = oGwPoints.Build(pointsNode);
                        if (!bOk)
                            return false;
                        if (oGwDevice.GwPoints == null)
                        {
                            oGwDevice.GwPoints = oGwPoints;
                        }
                        else
                        {
                            // Sys91 points from another object are merged without an equality
                            // check, unlike N2Open below.
                            oGwDevice.GwPoints.Merge(oGwPoints);
                        }
                        break;
                    case "N2Open":
                        oGwPoints = new N2GwPoints(oGwDevice);
                        bOk = oGwPoints.Build(pointsNode);
                        if (!bOk)
                            return false;
                        if (oGwDevice.GwPoints == null)
                        {
                            oGwDevice.GwPoints = oGwPoints;
                        }
                        else
                        {
                            // N2Open points seen at one address must equal the points already
                            // stored before they are merged. Otherwise the conversion stops.
                            bOk = oGwDevice.GwPoints.Equals(oGwPoints);
                            if (!bOk)
                            {
                                ConversionErrors.GetInstance().Add(new ConversionError(ConversionError.Level.Critical, "Gateway found with same address (" + oGwDevice.Address + ") and different profile"));
                                return false;
                            }
                            oGwDevice.GwPoints.Merge(oGwPoints);
                        }
                        break;
                }
                // Device types other than Sys91 and N2Open get no points but are still linked both
                // ways with the object.
                oGwDevice.OldAppObjects.Add(oGwObject);
                oGwObject.AddDevice(oGwDevice);
            }

            // Bindings are set after all devices have points, because pSetBindings looks
            // attributes up in those points. Attributes is processed last.
            XmlNode inputsNode = oXmlNodeGatewayObject.SelectSingleNode(K_XMLNODE_INPUTS);
            if (inputsNode != null)
            {
                pSetBindings(inputsNode, oGwObject);
            }
            XmlNode outputsNode = oXmlNodeGatewayObject.SelectSingleNode(K_XMLNODE_OUTPUTS);
            if (outputsNode != null)
            {
                pSetBindings(outputsNode, oGwObject);
            }
            XmlNode attributesNode = oXmlNodeGatewayObject.SelectSingleNode(K_XMLNODE_ATTRIBUTES);
            if (attributesNode != null)
            {
                pSetBindings(attributesNode, oGwObject);
            }
            return true;
        }

        /// <summary>
        /// Each child name is resolved to a device and an item name. Children that map to no device
        /// are skipped.
        /// </summary>
        private void pSetBindings(XmlNode oXmlNode, GwObject oGwObject)
        {
            string strPointName = null;
            string strAttributeName = null;
            GwDevice oGwDevice = null;
            IGwAttribute oGwAttribute = null;
            int nIndex = 0;
            string strName = null;

            foreach (XmlNode nodeBinding in oXmlNode.ChildNodes)
            {
                // Determine which device
                oGwDevice = Utility.GetDeviceFromObjectItem(oGwObject, nodeBinding.Name, out strName);

                if (oGwDevice == null)
                {
                    // Jumper not connected to gwDevice
                    continue;
                }
                switch (oGwDevice.Type)
                {
                    case "Sys91":
                        // Sys91 names split at the first underscore: "AI1_PV" gives point "AI1"
                        // and attribute "PV". Names without an underscore set no binding.
                        nIndex = strName.IndexOf('_');
                        if (nIndex != -1)
                        {
                            strPointName = strName.Substring(0, nIndex);
                            strAttributeName = strName.Substring(nIndex + 1);
                            IGwPoint oPoint = oGwDevice.GwPoints.GetItem(strPointName);
                            oGwAttribute = oPoint.Attributes.GetItem(strAttributeName.ToUpper());
                            // Exactly one flag ends up true. If the same attribute appears in
                            // several sections, the section processed last decides.
                            oGwAttribute.BindAsInput = (oXmlNode.Name == K_XMLNODE_INPUTS);
                            oGwAttribute.BindAsOutput = (oXmlNode.Name == K_XMLNODE_OUTPUTS);
                            oGwAttribute.BindAsAttribute = (oXmlNode.Name == K_XMLNODE_ATTRIBUTES);
                        }
                        break;
                    case "N2Open":
                        // N2Open takes the first attribute matching the upper-cased name across
                        // all points. No match leaves everything unchanged.
                        oGwAttribute = oGwDevice.GwPoints.FindFirstMatchingAttribute(strName.ToUpper());
                        if (oGwAttribute != null)
                        {
                            oGwAttribute.BindAsInput = (oXmlNode.Name == K_XMLNODE_INPUTS);
                            oGwAttribute.BindAsOutput = (oXmlNode.Name == K_XMLNODE_OUTPUTS);
                            oGwAttribute.BindAsAttribute = (oXmlNode.Name == K_XMLNODE_ATTRIBUTES);
                        }                                                
                        break;
                }
            }
        }
    }
}
