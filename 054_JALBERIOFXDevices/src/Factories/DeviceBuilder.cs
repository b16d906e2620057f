/*
 * Builds device models and templates from the device XML files under the configured devices folder
 * and caches them. Build and BuildTemplate get their XML documents and parser from pGetParser.
 * Devices listed in NewDevices.xml use the new-format family folder and DeviceParser6, and all
 * others use their own folder and DeviceParser5. Build then adds hardware resources, services,
 * trends and events settings when supported, notification tags and hardware enum types.
 * BuildSignals read the AI/AO setup sections directly. The constructor sets the path, resets the
 * caches and loads external devices.
 */
using System.Collections.Generic;
using JALBERIO.FX.Devices.Parsers;
using JALBERIO.Common.Types;
using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Resources;

namespace JALBERIO.FX.Devices.Factories
{
    public class DeviceBuilder
    {
        #region /* Constants */

        /// <summary>
        /// Element and attribute names used in the device XML. A name with a slash, such as
        /// Objects/Library, is a relative XPath step from the node it is selected on.
        /// </summary>
        protected const string XML_ELEM_DEV_DLL_NAME = "DLLName";
        protected const string XML_ELEM_DEV_FAMILY_ID = "FamilyID";
        protected const string XML_ELEM_DEV_CATEGORY = "Category";
        protected const string XML_ELEM_DEV_DESCRIPTION = "Description";
        protected const string XML_ELEM_DEV_OBJECTS = "Objects/Library";
        protected const string XML_ELEM_DEV_MAX_NUM_OBJECTS = "Objects/MaxNumObjects";
        protected const string XML_ELEM_DEV_FW_VERSION = "FWVersion";
        protected const string XML_ELEM_DEV_APP_DIMENSION = "ApplicationDimension";
        protected const string XML_ELEM_DEV_RAM_DIMENSION = "RamDimension";
        protected const string XML_ELEM_DEV_BACKUP_DIMENSION = "BackupDimension";
        protected const string XML_ELEM_DEV_LON_MAX_NUM_NV = "LONMaxNumNV";
        protected const string XML_ELEM_DEV_LON_MAX_NUM_CP = "LONMaxNumCP";
        protected const string XML_ELEM_DEV_MAX_NUM_NV = "MaxNumNV";
        protected const string XML_ELEM_DEV_MAX_NUM_CP = "MaxNumCP";
        protected const string XML_ELEM_DEV_MAX_SLAVES = "MaxSlaves";
        protected const string XML_ELEM_DEV_AI_CHANNEL = "AIChannel";
        protected const string XML_ELEM_DEV_AO_CHANNEL = "AOChannel";
        protected const string XML_ELEM_DEV_DI_CHANNEL = "DIChannel";
        protected const string XML_ELEM_DEV_DO_CHANNEL = "DOChannel";
        protected const string XML_ELEM_DEV_AI_SETUP = "AISetup";
        protected const string XML_ELEM_DEV_AI_FAN_SETUP = "AIFanSetup";
        protected const string XML_ELEM_DEV_AO_SETUP = "AOSetup";
        protected const string XML_ELEM_DEV_DI_LED_COLORS = "DILedColors";
        protected const string XML_ELEM_DEV_SUPP_REFRIGERANT = "SupportedRefrigerant";
        protected const string XML_ELEM_DEV_SUPP_SNVT = "SupportedSNVTs";
        protected const string XML_ELEM_DEV_SUPP_SLAVES = "SupportedDevices";
        protected const string XML_ELEM_NOTIFICATIONTAG = "NotificationTags";
        protected const string XML_ELEM_SERVICES = "Services";
        protected const string XML_ELEM_TREATMENTS = "Treatments";
        protected const string XML_ELEM_TREATS_NAME = "Name";
        protected const string XML_ELEM_TREATS_HAS_DESTINATIONS = "HasDestinations";
        protected const string XML_ELEM_TREATS_DEFAULT_PRIORITY = "DefaultPriority";
        protected const string XML_ELEM_TREATS_DEFAULT_MESSAGE = "DefaultMessage";
        protected const string XML_ELEM_HW_RESOURCES = "HWResources";
        protected const string XML_ELEM_HW_RESOURCES_NAME = "Name";
        protected const string XML_ELEM_PARAMETERS = "Parameters";
        protected const string XML_ELEM_EVENTS_CONFIG = "EventsConfig";
        protected const string XML_ELEM_TRENDS_CONFIG = "TrendsConfig";
        protected const string XML_ELEM_TREND_STATES = "States";
        protected const string XML_ELEM_CONVERSION_IDs = "ConversionIDs";
        protected const string XML_ELEM_CONV_ID_NAME = "Name";
        protected const string XML_ELEM_CONV_ID_UNIT = "Unit";
        protected const string XML_ATT_DEV_USER_NAME = "UserName";
        protected const string XML_ATT_DEV_PIN_NUMBER = "PinNumber";
        protected const string NUM_CHANNEL_DELIM = ":";
        protected const string SIGNAL_TYPE_DELIM = ";";
        protected const string DIGITAL_ID = "Binary";
        protected const string DIGITAL_ON = "On";
        protected const string DIGITAL_OFF = "Off";

        protected const string XML_MAX_EVENT = "MaxDisplayEvents";
        #endregion /* Constants */

        #region /* Attributes */

        /// <summary>
        /// Root devices folder, read once from DBConnections in the constructor; every file path
        /// below is built from it.
        /// </summary>
        private string msDevicesPath;
        /// <summary>
        /// The caches are static, but the constructor replaces them, so an instance created after
        /// FreeInstance starts with empty caches.
        /// </summary>
        private static Dictionary<string, DeviceTemplate> m_TemplateCache;
        private static Dictionary<string, Device> m_DeviceCache;
        /// <summary>
        /// Keys are model names from NewDevices.xml and every value is an empty string. It is
        /// loaded only while null, so it outlives FreeInstance.
        /// </summary>
        private static Dictionary<string, string> m_ReviewedDevices;

        #endregion /* Attributes */

        #region /* Associations */

        private static ITypeBuilder m_TypeBuilder;

        #endregion /*Associations*/

        #region /* Singleton */

        /// <summary>
        /// GetInstance and CreateInstance both create the instance only when none exists, and both
        /// return that same object.
        /// </summary>
        private static DeviceBuilder _theInstance;

        public static DeviceBuilder GetInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new DeviceBuilder();
            }

            return _theInstance;
        }

        public static DeviceBuilder CreateInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new DeviceBuilder();
            }

            return _theInstance;
        }

        public static void FreeInstance()
        {
            _theInstance = null;
        }

        #endregion /* Singleton */

        /// <summary>
        /// The order matters: msDevicesPath must be set before pLoadReviewdDevice builds its path
        /// from it, and external devices are loaded here, before any device is built.
        /// </summary>
        private DeviceBuilder()
        {
            msDevicesPath = DBConnections.GetInstance().DevicesPath;

            m_TemplateCache = new Dictionary<string, DeviceTemplate>();
            m_DeviceCache = new Dictionary<string, Device>();
            m_TypeBuilder = TypeBuilder.GetInstance();

            ExternalDeviceBuilder exDevBuilder = ExternalDeviceBuilder.GetInstance();
            exDevBuilder.LoadDevices();

            if (null == m_ReviewedDevices)
                pLoadReviewdDevice();
        }
        #region /* Public Methods */
        /// <summary>
        /// Returns the cached device for this name and firmware version, or parses a new one. For
        /// example, name "Dev" and version "2.0" give key "Dev|2.0", so the same device with
        /// another version is parsed again. The cached Device object is shared by every caller that
        /// asks for that key.
        /// </summary>
        public IDevice Build(string sDeviceName, string sFWVersion)
        {
            Device oDevice;
            string sDevCacheKey = sDeviceName + "|" + sFWVersion;
            if (!m_DeviceCache.TryGetValue(sDevCacheKey, out oDevice))
            {
                //a new device has to be buit
                System.Xml.XmlDocument hwDoc = null;
                System.Xml.XmlDocument fwDoc = null;
                DeviceParser oDeviceParser = pGetParser(sDeviceName, ref hwDoc, ref fwDoc, false);

                // The steps below run in order on the same parser and documents; if any step
                // throws, nothing is cached and the next call starts over.
                oDevice = oDeviceParser.Parse(sDeviceName, sFWVersion, hwDoc, fwDoc);

                IHWResources oHwResources = oDeviceParser.ParseHWResources(TypeBuilder.GetInstance(), sDeviceName, sFWVersion, hwDoc);
                oDevice.LoadHwResources(oHwResources);

                JALBERIO.Common.Services.IServices listServices = oDeviceParser.ParseServices(TypeBuilder.GetInstance(), sDeviceName, sFWVersion, hwDoc);
                oDevice.LoadServices(listServices);

                JALBERIO.Common.Trends.ITrendsConfig oTrendsConfig;
                // Trends and events settings are parsed only when the device reports support for
                // them; otherwise they are never loaded.
                if (oDevice.SupportsTrends)
                {
                    oTrendsConfig = oDeviceParser.ParseTrendsConfig(sDeviceName, sFWVersion, fwDoc);
                    oDevice.LoadTrendsConfig(oTrendsConfig);
                }

                JALBERIO.Common.Events.IEventsConfig oEventsConfig;
                if (oDevice.SupportsEvents)
                {
                    oEventsConfig = oDeviceParser.ParseEventsConfig(sDeviceName, sFWVersion, fwDoc);
                    oDevice.LoadEventsConfig(oEventsConfig);
                }

                // Notification tags are read from fwDoc for every device, with no support check.
                oDevice.DefaultNotificationTags = oDeviceParser.ParseNotificationTags(sDeviceName, sFWVersion, fwDoc);

                #region /* HW_Enums */

                // Hardware enum types come from <DevicesPath>/<name>/<name>.xml even for
                // new-format devices, because pBuildHwEnumTypes loads that file itself.
                VariableTypes oEditableHWEnums = pBuildHwEnumTypes(sDeviceName);
                oDevice.SetHwEnumTypeList(oEditableHWEnums);
                #endregion

                m_DeviceCache.Add(sDevCacheKey, oDevice);

            }
            return oDevice;
        }

        /// <summary>
        /// Templates are cached by device name only, so all firmware versions share one template.
        /// </summary>
        public DeviceTemplate BuildTemplate(string DeviceName)
        {
            DeviceTemplate oTemplate = null;

            //Retrieve the template from the cache
            if (!m_TemplateCache.TryGetValue(DeviceName, out oTemplate))
            {
                System.Xml.XmlDocument hwDoc = null;
                System.Xml.XmlDocument fwDoc = null;
                DeviceParser oDeviceParser = pGetParser(DeviceName, ref hwDoc, ref fwDoc, false);

                // For old-format devices hwDoc and fwDoc are the same document object.
                oTemplate = oDeviceParser.ParseTemplate(DeviceName, hwDoc, fwDoc);

                //update cache
                m_TemplateCache.Add(DeviceName, oTemplate);
            }

            return oTemplate;
        }


        #region /* DEVICE SIGNAL */

        /// <summary>
        /// Returns a digital signal first, then one analog signal for each element child of AISetup
        /// (Input) or AOSetup (any other direction), named after the element. For example, an
        /// AISetup holding &lt;X&gt;3&lt;/X&gt; and &lt;Y&gt;12&lt;/Y&gt; gives [digital, X, Y].
        /// Unlike the one-argument overload, a missing setup section leaves oNode null and the
        /// foreach throws NullReferenceException.
        /// </summary>
        public IEnumerable<ISignalType> BuildSignals(string deviceName, JALBERIO.Common.Items.eDirection dir)
        {
            System.Xml.XmlDocument oDevXmlDoc = new System.Xml.XmlDocument();
            oDevXmlDoc.XmlResolver = null;

            string deviceFolder = System.IO.Path.Combine(this.msDevicesPath, deviceName);
            string deviceXmlFileName = System.IO.Path.Combine(deviceFolder, deviceName + ".xml");

            oDevXmlDoc.Load(deviceXmlFileName);
            System.Xml.XmlElement rootNode = oDevXmlDoc.DocumentElement;

            #region AI / AO
            System.Xml.XmlNode oNode;

            ISignalType oSignal;
            List<ISignalType> Signals = new List<ISignalType>();
            oSignal = m_TypeBuilder.BuildDigitalSignal();
            Signals.Add(oSignal);

            string strH;
            if (dir == JALBERIO.Common.Items.eDirection.Input)
                strH = DeviceBuilder.XML_ELEM_DEV_AI_SETUP;
            else
                strH = DeviceBuilder.XML_ELEM_DEV_AO_SETUP;

            oNode = rootNode.SelectSingleNode(strH);

            foreach (System.Xml.XmlNode child in oNode.ChildNodes)
            {
                if (child is System.Xml.XmlElement)
                {
                    // The parsed value is not kept. The call only makes text that is not a number
                    // from 0 to 255 throw, and an element with no child throws
                    // NullReferenceException.
                    byte.Parse(child.FirstChild.Value);
                    oSignal = m_TypeBuilder.BuildAnalogSignal(child.Name);
                    Signals.Add(oSignal);
                }
            }
            #endregion
            return Signals;
        }

        /// <summary>
        /// Works like the overload above but collects both AISetup and AOSetup, in that order,
        /// after the digital signal, and skips any section that is missing.
        /// </summary>
        public IEnumerable<ISignalType> BuildSignals(string deviceName)
        {
            System.Xml.XmlDocument oDevXmlDoc = new System.Xml.XmlDocument();
            oDevXmlDoc.XmlResolver = null;

            string deviceFolder = System.IO.Path.Combine(this.msDevicesPath, deviceName);
            string deviceXmlFileName = System.IO.Path.Combine(deviceFolder, deviceName + ".xml");

            oDevXmlDoc.Load(deviceXmlFileName);
            System.Xml.XmlElement rootNode = oDevXmlDoc.DocumentElement;

            #region IO
            System.Xml.XmlNode oNode;

            ISignalType oSignal;
            List<ISignalType> Signals = new List<ISignalType>();
            oSignal = m_TypeBuilder.BuildDigitalSignal();
            Signals.Add(oSignal);

            oNode = rootNode.SelectSingleNode(DeviceBuilder.XML_ELEM_DEV_AI_SETUP);
            if (oNode != null)
            {
                foreach (System.Xml.XmlNode child in oNode.ChildNodes)
                {
                    if (child is System.Xml.XmlElement)
                    {
                        byte.Parse(child.FirstChild.Value);
                        oSignal = m_TypeBuilder.BuildAnalogSignal(child.Name);
                        Signals.Add(oSignal);
                    }
                }
            }

            oNode = rootNode.SelectSingleNode(DeviceBuilder.XML_ELEM_DEV_AO_SETUP);
            if (oNode != null)
            {
                foreach (System.Xml.XmlNode child in oNode.ChildNodes)
                {
                    if (child is System.Xml.XmlElement)
                    {
                        byte.Parse(child.FirstChild.Value);
                        oSignal = m_TypeBuilder.BuildAnalogSignal(child.Name);
                        Signals.Add(oSignal);
                    }
                }
            }
            #endregion
            return Signals;
        }

        #endregion /* DEVICE SIGNAL */

        #endregion /* Public Methods */

        #region /* Private methods */

        /// <summary>
        /// Fills m_ReviewedDevices with the Model attribute of each child of the NewDevices.xml
        /// root. Without the file the dictionary stays empty and every device uses the old format.
        /// A duplicate Model throws ArgumentException, a missing attribute becomes an empty-string
        /// key, and a non-element child such as a comment fails the foreach cast.
        /// </summary>
        private void pLoadReviewdDevice()
        {
            /* NEW REVIEWED DEVICES */
            m_ReviewedDevices = new Dictionary<string, string>();
            string sFilePath = System.IO.Path.Combine(this.msDevicesPath, "NewDevices.xml");
            if (System.IO.File.Exists(sFilePath))
            {
                System.Xml.XmlDocument oDevDoc = new System.Xml.XmlDocument();
                oDevDoc.XmlResolver = null;
                oDevDoc.Load(sFilePath);
                foreach (System.Xml.XmlElement element in oDevDoc.DocumentElement.ChildNodes)
                {
                    m_ReviewedDevices.Add(element.GetAttribute("Model"), "");
                }
            }
        }

        /// <summary>
        /// Both documents are always new objects. The old-format file
        /// &lt;DevicesPath&gt;/&lt;name&gt;/&lt;name&gt;.xml is loaded first in every case, because
        /// its Category text names the family folder; a file without Category throws
        /// NullReferenceException.
        /// </summary>
        private DeviceParser pGetParser(string sDeviceName, ref System.Xml.XmlDocument oHwDoc, ref System.Xml.XmlDocument oFwDoc, bool UseObsolete)
        {
            string sDevFolderPath;
            string sXMLFilePath = "";
            oHwDoc = new System.Xml.XmlDocument();
            oHwDoc.XmlResolver = null;
            oFwDoc = new System.Xml.XmlDocument();
            oFwDoc.XmlResolver = null;

            //Retrieve name of the device xml file and its path
            sDevFolderPath = System.IO.Path.Combine(this.msDevicesPath, sDeviceName);
            sXMLFilePath = System.IO.Path.Combine(sDevFolderPath, sDeviceName + ".xml");

            oHwDoc.Load(sXMLFilePath);
            DeviceParser oDeviceParser;

            string family = oHwDoc.DocumentElement.SelectSingleNode(DeviceBuilder.XML_ELEM_DEV_CATEGORY).InnerText; //Devices are stored in folders named after their family

            // Reviewed devices, unless UseObsolete is set, take fwDoc from
            // <DevicesPath>\..\Devices_NewFormat\<family>\<family>.xml. They then reload hwDoc
            // from the model subfolder <family>\<name>\<name>.xml and use DeviceParser6.
            if (m_ReviewedDevices.ContainsKey(sDeviceName) && !UseObsolete)
            {
                sDevFolderPath = System.IO.Path.Combine(this.msDevicesPath + "\\..\\Devices_NewFormat", family);
                //Device Definition File is not in the device folder
                //but in the family folder of Devices_NewFormat
                sXMLFilePath = System.IO.Path.Combine(sDevFolderPath, family + ".xml");
                oFwDoc.Load(sXMLFilePath);
                string sDevModelFolderPath;
                sDevModelFolderPath = System.IO.Path.Combine(sDevFolderPath, sDeviceName);
                //Load device model in file XML_PATH\FamilyName\DeviceName\DeviceName.xml
                sXMLFilePath = System.IO.Path.Combine(sDevModelFolderPath, sDeviceName + ".xml");
                oHwDoc.Load(sXMLFilePath);
                oDeviceParser = new DeviceParser6(this);
            }
            else
            {
                // In the old format fwDoc and hwDoc refer to the same document, so the parser
                // reads both roles from one file.
                oFwDoc = oHwDoc;
                string sDevIconPath;
                sDevIconPath = System.IO.Path.Combine(sDevFolderPath, sDeviceName + ".ico");
                oDeviceParser = new DeviceParser5(this);
            }
            return oDeviceParser;
        }


        #region /* DEVICE HW ENUMS */
        /// <summary>
        /// Adds one enum type built from the named section under the root; a section that is absent
        /// adds nothing.
        /// </summary>
        private void pBuildHwEnumTypes(VariableTypes varTypes, string hwEnumType, System.Xml.XmlNode rootNode, ITypeBuilder typeBuilder, string strDeviceName)
        {
            System.Xml.XmlNode oNode = rootNode.SelectSingleNode(hwEnumType);
            if (oNode != null)
            {
                IEnumType type;

                JALBERIO.Common.Types.eHwEnumType varType = pGetHwEnumType(hwEnumType);

                type = typeBuilder.BuildHwAttribute(oNode, varType, strDeviceName);

                varTypes.Add(type);
            }
        }

        /// <summary>
        /// Maps a section name to its enum value. Any name not listed, including DILedColors passed
        /// by pBuildHwEnumTypes, falls to the default eAIChannel.
        /// </summary>
        private JALBERIO.Common.Types.eHwEnumType pGetHwEnumType(string hwEnumType)
        {
            switch (hwEnumType)
            {
                case DeviceBuilder.XML_ELEM_DEV_AI_CHANNEL:
                    return JALBERIO.Common.Types.eHwEnumType.eAIChannel;
                case DeviceBuilder.XML_ELEM_DEV_AI_SETUP:
                    return JALBERIO.Common.Types.eHwEnumType.eAISetup;
                case DeviceBuilder.XML_ELEM_DEV_AI_FAN_SETUP:
                    return JALBERIO.Common.Types.eHwEnumType.eAIFanSetup;
                case DeviceBuilder.XML_ELEM_DEV_AO_CHANNEL:
                    return JALBERIO.Common.Types.eHwEnumType.eAOChannel;
                case DeviceBuilder.XML_ELEM_DEV_AO_SETUP:
                    return JALBERIO.Common.Types.eHwEnumType.eAOSetup;
                case DeviceBuilder.XML_ELEM_DEV_DI_CHANNEL:
                    return JALBERIO.Common.Types.eHwEnumType.eDIChannel;
                case DeviceBuilder.XML_ELEM_DEV_DO_CHANNEL:
                    return JALBERIO.Common.Types.eHwEnumType.eDOChannel;
                case DeviceBuilder.XML_ELEM_DEV_SUPP_REFRIGERANT:
                    return JALBERIO.Common.Types.eHwEnumType.eRefrigerant;
                default:
                    return JALBERIO.Common.Types.eHwEnumType.eAIChannel;
            }
        }

        /// <summary>
        /// Loads the device's own XML file and adds the enum types of nine sections in a fixed
        /// order, skipping absent ones, so VariableTypes holds them in that order.
        /// </summary>
        private VariableTypes pBuildHwEnumTypes(string strDeviceID)
        {
            System.Xml.XmlDocument oDevXmlDoc = new System.Xml.XmlDocument();
            oDevXmlDoc.XmlResolver = null;

            string deviceFolder = System.IO.Path.Combine(this.msDevicesPath, strDeviceID);
            string deviceXmlFileName = System.IO.Path.Combine(deviceFolder, strDeviceID + ".xml");

            oDevXmlDoc.Load(deviceXmlFileName);
            System.Xml.XmlElement rootNode = oDevXmlDoc.DocumentElement;

            VariableTypes varTypes = new VariableTypes();

            pBuildHwEnumTypes(varTypes, DeviceBuilder.XML_ELEM_DEV_AI_CHANNEL, rootNode, DeviceBuilder.m_TypeBuilder, strDeviceID);
            pBuildHwEnumTypes(varTypes, DeviceBuilder.XML_ELEM_DEV_AI_SETUP, rootNode, DeviceBuilder.m_TypeBuilder, strDeviceID);
            pBuildHwEnumTypes(varTypes, DeviceBuilder.XML_ELEM_DEV_SUPP_REFRIGERANT, rootNode, DeviceBuilder.m_TypeBuilder, strDeviceID);
            pBuildHwEnumTypes(varTypes, DeviceBuilder.XML_ELEM_DEV_AI_FAN_SETUP, rootNode, DeviceBuilder.m_TypeBuilder, strDeviceID);
            pBuildHwEnumTypes(varTypes, DeviceBuilder.XML_ELEM_DEV_AO_CHANNEL, rootNode, DeviceBuilder.m_TypeBuilder, strDeviceID);
            pBuildHwEnumTypes(varTypes, DeviceBuilder.XML_ELEM_DEV_AO_SETUP, rootNode, DeviceBuilder.m_TypeBuilder, strDeviceID);
            pBuildHwEnumTypes(varTypes, DeviceBuilder.XML_ELEM_DEV_DI_CHANNEL, rootNode, DeviceBuilder.m_TypeBuilder, strDeviceID);
            pBuildHwEnumTypes(varTypes, DeviceBuilder.XML_ELEM_DEV_DO_CHANNEL, rootNode, DeviceBuilder.m_TypeBuilder, strDeviceID);
            pBuildHwEnumTypes(varTypes, DeviceBuilder.XML_ELEM_DEV_DI_LED_COLORS, rootNode, DeviceBuilder.m_TypeBuilder, strDeviceID);

            return varTypes;
        }
        #endregion /* DEVICE HW ENUMS */

        #endregion /* Private methods */
    }


}
