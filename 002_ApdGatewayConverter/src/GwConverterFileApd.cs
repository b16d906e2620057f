/*
 * Converts the gateway objects of a saved APD project into a new layout and rewrites the file in
 * place. ConvertNewGWApdFormat first walks the O_gateway_id objects and groups each one's first
 * N2Devices entry by device address into DeviceConvert entries. As it goes, it strips each object
 * down to its name, position, a DevKey, outputs and attributes. Then, in the order the addresses
 * were first seen, it turns each group into a GatewayDevice through GatewayConverter and appends
 * the node saved from it under GatewayDevices. The DevKeys from the first pass and the device keys
 * from the second pass follow the same numbering, so the two passes must keep the same order.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Security.Permissions;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Devices.Gateway;


namespace ApdGatewayConverter
{
    #region CONVERT_SINGLE_DEVICE
    /// <summary>
    /// Holds only the database path; each call to ConvertNewGWApdFormat works on its own document
    /// and collections.
    /// </summary>
    public class GwConverterServer
    {
        //Nei file .apd xml
        private const string OGGETTI = "AppObjects/O_Macro/I_Configuration/AppObjects"; 

        private const string GATEWAY = "O_gateway_id";
        private const string N2DEV = "N2Devices";

        private const string OBJNAME = "UserName"; 
        private const string X_POS = "X_Position";
        private const string Y_POS = "Y_Position";

        private const string ATT_NODE = "Attributes";
        private const string OUT_NODE = "Outputs";
        private const string DEVKEY = "DevKey";
        private const string GWDEVS = "GatewayDevices";
        private const string ADDR = "Address";

        /// <summary>
        /// Passed to both GatewayDeviceManager and every GatewayConverter, which find their
        /// definition files from it.
        /// </summary>
        private string _dbPath;

        public GwConverterServer(string dbpath) 
        {
            _dbPath = dbpath;
        }

        /// <summary>
        /// The path is both read and overwritten, so a failure before the final save leaves the
        /// file unchanged.
        /// </summary>
        public void ConvertNewGWApdFormat(string fileApd)
        {
            XmlNode root;
            XmlNode gwProgramObject;
            XmlNode xmlGWdevs=null;
            // The list order is the device order; an entry's index plus the count of existing
            // devices gives its Gw key.
            ApplicationGatewayCollection gwCollection = new ApplicationGatewayCollection();
            GatewayConverter Convert;
            // The APD save uses no measure system.
            GatewayDeviceManager DBManager = new GatewayDeviceManager(_dbPath, "SI");
            XmlDocument xmlApd = new XmlDocument();
            int Indexdev = -1;
            XmlNode DevXmlNode;
            DeviceConvert dev;
            GatewayDevice convDevice;

            xmlApd.Load(fileApd);

            #region Lettura modulo xml
            /************************************************************************/
            /* Reading Module and create generic doc XML                           */
            /************************************************************************/
            root = xmlApd.DocumentElement;
            // This path must exist under the root, or the loop below fails on a null node.
            gwProgramObject = root.SelectSingleNode(OGGETTI);
            // New devices are keyed after the devices already under GatewayDevices.
            int gwDevsCount = root.SelectSingleNode(GWDEVS) != null ? root.SelectSingleNode(GWDEVS).ChildNodes.Count : 0;

            foreach (XmlNode xmlGatewayDevice in gwProgramObject.ChildNodes)
            {
                // Other kinds of application object are skipped and kept as they are.
                if (xmlGatewayDevice.Name != GATEWAY)
                    continue;

                /************************************************************************/
                /* Creazione di device che possono diventare potenziali gateway device  */
                /************************************************************************/
                string addrDev;
                string name;
                bool Stored = false;
                XmlNode objDev = xmlGatewayDevice.SelectSingleNode(N2DEV);
                // Gateway objects without N2Devices are also left untouched.
                if (objDev != null)
                {
                    objDev = xmlGatewayDevice.SelectSingleNode(N2DEV);
                    // Only the first child of N2Devices is read, and it must carry Address and
                    // UserName elements.
                    addrDev = objDev.FirstChild.SelectSingleNode(ADDR).InnerText;
                    name = objDev.FirstChild.SelectSingleNode(OBJNAME).InnerText;
                    // The part of the child's element name before the first underscore (the whole
                    // name if there is none) becomes the protocol text that GatewayConverter tests
                    // against "N2Open".
                    string[] nameArray = objDev.FirstChild.Name.Split(new char[] { '_' }, 2);

                    // Defaults to the index the new entry will get once added. For example, with 2
                    // existing devices and no entries yet, the first new address gives "Gw2".
                    int objDevIndex = gwCollection.Count;
                    foreach (DeviceConvert item in gwCollection)
                    {
                        if (addrDev == item.DeviceAddr)
                        {
                            // The object node is kept by reference. It stays readable for the
                            // second pass after its parent object is cleared below.
                            item.AddObj(objDev.FirstChild);
                            Stored = true;
                            objDevIndex = gwCollection.IndexOf(item);
                        }
                    }
                    // Indexdev only advances for new addresses; an object grouped with an earlier
                    // device takes that device's index, after the existing devices, as its DevKey.
                    if (!Stored)
                    {
                        Indexdev += 1;
                        // A device's name and protocol come from the first object seen at its
                        // address; later objects at that address only add nodes.
                        dev = new DeviceConvert(addrDev, name, nameArray[0]);
                        dev.AddObj(objDev.FirstChild);
                        gwCollection.Add(dev);
                    }

                    /************************************************************************/
                    /* Conversione degli oggetti applicativi                                */
                    /************************************************************************/
                    XmlNode xmlObjName;
                    XmlNode xmlObjPosX;
                    XmlNode xmlObjPosY;
                    xmlObjName = xmlGatewayDevice.SelectSingleNode(OBJNAME);
                    xmlObjPosX = xmlGatewayDevice.SelectSingleNode(X_POS);
                    xmlObjPosY = xmlGatewayDevice.SelectSingleNode(Y_POS);
                    XmlNode gwOuts = null;
                    XmlNode gwAtts = null;

                    if (xmlGatewayDevice.SelectSingleNode(OUT_NODE) != null)
                    {
                        gwOuts = xmlApd.CreateNode(XmlNodeType.Element, OUT_NODE, "");
                        // Copied to a list first because AppendChild moves each node out of the
                        // live child list, which would otherwise skip nodes while iterating.
                        foreach (XmlNode outNode in xmlGatewayDevice.SelectSingleNode(OUT_NODE).ChildNodes.Cast<XmlNode>().ToList())
                        {
                            // Empty output nodes are dropped, while every attribute node is kept.
                            if (outNode.ChildNodes != null && outNode.ChildNodes.Count > 0)
                                    gwOuts.AppendChild(outNode);
                        }
                    }

                    //Configurazione degli attributi di configurazione del punto
                    if (xmlGatewayDevice.SelectSingleNode(ATT_NODE)!=null)
                    {
                        gwAtts = xmlApd.CreateNode(XmlNodeType.Element, ATT_NODE, "");
                        foreach (XmlNode attNode in xmlGatewayDevice.SelectSingleNode(ATT_NODE).ChildNodes.Cast<XmlNode>().ToList())
                        {
                            gwAtts.AppendChild(attNode);
                        }
                    }

                    XmlNode DevKeyNode = xmlApd.CreateNode(XmlNodeType.Element, DEVKEY,"");
                    // For example, with 2 existing devices, objects at addresses A, B, A get Gw2,
                    // Gw3, Gw2.
                    DevKeyNode.InnerText = "Gw" + (gwDevsCount + objDevIndex).ToString();

                         
                    //Crea il punto GatewayPoint in base al progetto vecchio appena letto.
                    xmlGatewayDevice.RemoveAll();
                    xmlGatewayDevice.AppendChild(xmlObjName);
                    xmlGatewayDevice.AppendChild(xmlObjPosX);
                    xmlGatewayDevice.AppendChild(xmlObjPosY);
                    xmlGatewayDevice.AppendChild(DevKeyNode);
                    if(gwOuts != null)
                        xmlGatewayDevice.AppendChild(gwOuts);
                    if (gwAtts != null)
                        xmlGatewayDevice.AppendChild(gwAtts);
                }
            }
            
            /******************************************************************************************************/
            /* Conversione dei device in formato APD (deve essere fatta dopo la conversione dei punti applicativi */
            /******************************************************************************************************/
            Indexdev = gwDevsCount;
            // Runs after every object has been rewritten, so each DeviceConvert already holds all
            // the objects at its address.
            foreach (DeviceConvert device in gwCollection)
            {
                Convert = new GatewayConverter(_dbPath);
                // Leggi il file xml di configurazione del device
                convDevice = Convert.ReadOldGatewayDevice(device, Indexdev);
                // Ritorna il nodo xml di configurazione del dispositivo
                DevXmlNode = DBManager.SaveGatewayForAPD(convDevice);

                if (root.SelectSingleNode(GWDEVS) != null)
                {
                    // The section's child count equals Indexdev here, so keys continue after the
                    // existing devices, as the DevKeys written above do.
                    Indexdev = root.SelectSingleNode(GWDEVS).ChildNodes.Count;
                    xmlGWdevs = root.SelectSingleNode(GWDEVS);
                    XMLUtility.AppendNode(xmlApd, xmlGWdevs, DevXmlNode);                                        
                }
                else
                {
                    // A project without a GatewayDevices section gets one appended at the end of
                    // the root.
                    xmlGWdevs = xmlApd.CreateNode(XmlNodeType.Element, GWDEVS, "");
                    root.AppendChild(xmlGWdevs);
                    XMLUtility.AppendNode(xmlApd, xmlGWdevs, DevXmlNode);                    
                }
                Indexdev += 1;                
            }
            #endregion
            xmlApd.Save(fileApd);
        }

    }

    /// <summary>
    /// Groups the object nodes that share one device address; GatewayConverter numbers the objects
    /// by their position in ObjectNodes.
    /// </summary>
    public class DeviceConvert
    {
        private IList<XmlNode> _ObjectNodes;

        private string _deviceAddr;
        private string _devName;
        private string _protocol;

        public DeviceConvert(string addr, string devName, string protocol)
        {
            _deviceAddr = addr;
            _devName = devName;
            _protocol = protocol;

            _ObjectNodes = new List<XmlNode>();
        }

        public string DeviceAddr
        {
            get { return _deviceAddr; }
        }

        public string DeviceName
        {
            get { return _devName; }
        }

        public string DeviceProtocol
        {
            get { return _protocol; }
        }

        public void AddObj(XmlNode xmlObj)
        {
            _ObjectNodes.Add(xmlObj);
        }

        public IList<XmlNode> ObjectNodes
        {
            get { return _ObjectNodes; }
        }
    }

    /// <summary>
    /// An ordered collection with no added behaviour; its order is the device order used for keys.
    /// </summary>
    public class ApplicationGatewayCollection : Collection<DeviceConvert>
    {

    }
    #endregion    

}
