using System.IO;
using System.Xml;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Common;
using JALBERIO.FX.Devices.Gateway;
using JALBERIO.FX.Objects.Gateway;

namespace JALBERIO.FX.UI.Gateway
{
    /// <summary>
    /// The gateway plug-in's work on one gateway device: GatewayDeviceBuilder loads it from the APD
    /// or the FX Builder XML, GatewayDeviceManager saves it, GwObjectManager splits its selected
    /// bindings into gateway objects within the database limits.
    /// </summary>
    public class GWPlugInManager
    {
        private GatewayDeviceManager m_oGwDeviceManager;
        private GatewayDeviceBuilder m_oGwDeviceBuilder;
        private GatewayDevice m_oGwDevice;

        public GWPlugInManager(string strDbPath, string strMeasureSystem, string strMasterDeviceName, string strMasterDeviceFwVersion)
        {
            // The manager opens the database that DBase then reads.
            m_oGwDeviceManager = new GatewayDeviceManager(strDbPath, strMeasureSystem);
            m_oGwDeviceBuilder = new GatewayDeviceBuilder(strDbPath,
                DBase.GetInstance().GetMasterDeviceFwType(strMasterDeviceName, strMasterDeviceFwVersion));
        }

        public GatewayDevice GwDevice
        {
            get { return m_oGwDevice; }
        }

        /// <summary>
        /// Loads the device from its FX Builder node (GwDev).
        /// </summary>
        public void LoadGatewayDevice(XmlNode oXmlNodeGwDev)
        {
            m_oGwDevice = m_oGwDeviceBuilder.BuildGatewayDeviceFromFxBuilderXmlStream(oXmlNodeGwDev);
        }

        /// <summary>
        /// A new N2Open device with a point per point of the PRN file; false when the file holds
        /// no point.
        /// </summary>
        public bool CreateN2DeviceFromTemplate(string strDeviceKey, string strPRNFile)
        {
            IPRNProfile oPRNProfile = FactoryRepository.GetFactory<IN2Factory>().CreatePRNParser(strPRNFile).GetPRNProfile();
            if (oPRNProfile == null)
                return false;
            m_oGwDevice = m_oGwDeviceBuilder.CreateN2DeviceFromTemplate(strDeviceKey, Path.GetFileNameWithoutExtension(strPRNFile), oPRNProfile);
            return true;
        }

        /// <summary>
        /// A new Sys91 device with a point per I/O module of the subtype's template.
        /// </summary>
        public void CreateSys91DeviceFromTemplate(string strDeviceKey, string strSubType)
        {
            m_oGwDevice = m_oGwDeviceBuilder.CreateSys91DeviceFromTemplate(strDeviceKey, strSubType, strSubType);
            m_oGwDevice.DevSubType = strSubType;
        }

        public XmlNode SaveGatewayDeviceForFxBuilder()
        {
            return m_oGwDeviceManager.SaveGatewayDeviceForFxBuilder(m_oGwDevice);
        }

        /// <summary>
        /// The GatewayObjects node; every attribute with a selected binding learns the object
        /// (GatewayObjectID) it went to.
        /// </summary>
        public XmlNode CreateGatewayObjectsXmlStream()
        {
            DBase oDBase = DBase.GetInstance();
            GwObjectManager oGwObjManager = new GwObjectManager(oDBase.InputLimit, oDBase.OutputLimit, oDBase.AttributeLimit);
            return oGwObjManager.GetGatewayObjectsXmlStream(oGwObjManager.CreateGatewayObjects(m_oGwDevice));
        }

        /// <summary>
        /// From the APD node of a device (GwDev) to the FX Builder's XML: Gateway holding the device
        /// (GwDev) and its objects (GatewayObjects).
        /// </summary>
        public XmlDocument BuildXmlStreamForFxBuilder(string strXmlGwDevice)
        {
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(strXmlGwDevice);
            m_oGwDevice = m_oGwDeviceBuilder.BuildGatewayDeviceFromAPD(oXmlDoc.DocumentElement);

            // The objects first: they give the attributes the GwObjID the device node carries.
            XmlNode oGwObjectsNode = CreateGatewayObjectsXmlStream();
            XmlDocument oResult = new XmlDocument();
            XmlNode oRootNode = XMLUtility.AddRoot(oResult, "Gateway");
            XMLUtility.AppendNode(oResult, oRootNode, SaveGatewayDeviceForFxBuilder());
            XMLUtility.AppendNode(oResult, oRootNode, oGwObjectsNode);
            return oResult;
        }

        /// <summary>
        /// From the FX Builder's XML (Gateway/GwDev) to the APD node of the device at the given
        /// address.
        /// </summary>
        public XmlNode XmlSaveForFxBuilder(string strXmlGateway, int nAddress)
        {
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(strXmlGateway);
            LoadGatewayDevice(oXmlDoc.SelectSingleNode("Gateway/GwDev"));
            m_oGwDevice.Address = nAddress.ToString();
            return m_oGwDeviceManager.SaveGatewayForAPD(m_oGwDevice);
        }
    }
}
