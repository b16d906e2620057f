/*
 * Loads an XML file of IO module categories once and keeps one IOMDeviceData per pair of category
 * name and firmware version Id. CreateInstance makes the single shared instance, whose constructor
 * reads the whole file through _initData; Instance then returns that object, or null if
 * CreateInstance has not run. Device lookups build the pair from the device's model name and
 * firmware version, so these must match the category Name and version Id in the file exactly.
 */
namespace JALBERIO.FX.UI.Iom
{
    using System.Collections.Generic;
    using System.Xml.XPath;
    using JALBERIO.FX.Devices.Iom;

    #region public class IOMDeviceDataManager

    public class IOMDeviceDataManager
    {
        #region Constat & Fields

        #region "Constants Attributes"
        
        private const string NODE_XML_CATEGORY = "/Categories/Category";
        private const string NODE_XML_SUPPORTED_OBJECTS = "/Categories/Category/SupportedObjects";
        private const string NODE_XML_SUPPORTED_SETUP = "/Categories/Category/SupportedSetup";
        private const string NODE_XML_USER_INTERFACE_SETS_OF_VALUES = "/IOM/SetsOfValues";
        private const string NODE_XML_AP_POINT = "/Configuration/ApplicationProfile/ApPoint";
        private const string NODE_XML_SUPPORTED_OBJECT = "/Categories/Category/SupportedObjects/Object";
        private const string NODE_XML_SENSORTYPE = "SensorType";
        private const string NODE_XML_ITEMS = "Items";
        private const string NODE_XML_VALUE = "Value";
        private const string NODE_XML_ITEM = "Item";
        private const string NODE_XML_INTERFACE_APPOINT = "/XMInterface/ApplicationProfile/ApPoint";
        private const string NODE_XML_IOM_POINT = "IomPoint";
        private const string NODE_XML_NETWORK = "Network";
        private const string NODE_XML_NET_ITEM = "NetItem";
        private const string NODE_XML_IOM_OBJS = "IomDev/IomObjs";
        private const string NODE_XML_OBJS = "IomObjs";
        private const string NODE_XML_IOM = "Iom";
        private const string NODE_XML_IOM_DEV = "Iom/IomDev";
        private const string NODE_XML_DEV = "IomDev";
        private const string NODE_XML_EXTENDED_INFO = "ExtendedInfo";
        private const string NODE_XML_IOM_POINTS = "IomPoints";
        private const string NODE_XML_IOM_OBJECTS = "IomObjects";
        private const string NODE_XML_OBJECT_NUMBER = "ObjectNumber";
        private const string NODE_XML_IOM_ATTS = "IomAtts";
        private const string NODE_XML_IOM_ATT = "IomAtt";
        private const string NODE_XML_IOM_INTERNAL_OBJECTS = "IomInternalObjects";
        private const string NODE_XML_IOM_INTERNAL_OBJECT = "IomInternalObj";
        private const string NODE_XML_IOM_INTERNAL_OBJECT_SENSORTYPE = "SensorType";

        #endregion
        #region "Constants Fields"

        private const string ATTRIBUTE_SWID = "SwID";
        private const string ATTRIBUTE_TYPE = "Type";
        private const string ATTRIBUTE_CHANNEL = "Channel";
        private const string ATTRIBUTE_LINKED = "Linked";
        private const string ATTRIBUTE_ISONCANVAS = "IsOnCanvas";
        private const string ATTRIBUTE_ISDISPLAYABLE = "IsDisplayable";
        private const string ATTRIBUTE_DEVICE = "Device";
        private const string ATTRIBUTE_ID = "Id";
        private const string ATTRIBUTE_KEY = "Key";
        private const string ATTRIBUTE_NAME = "Name";
        private const string ATTRIBUTE_LABEL = "Label";
        private const string ATTRIBUTE_ENABLE = "Enable";
        private const string ATTRIBUTE_EXPORT_IOM_PROFILE = "ExportableToIOMProfile";
        private const string ATTRIBUTE_EXPORT_IOM_PROFILE_DEFAULT = "ExportableToIOMProfileDefault";
        private const string ATTRIBUTE_OBJ_TYPE_ID = "ObjTypeId";
        private const string ATTRIBUTE_DESCRIPTION = "Description";
        private const string ATTRIBUTE_LOGICAL_ADDRESS = "LogicalAddress";
        private const string ATTRIBUTE_SNVT_TYPE = "SNVTType";
        private const string ATTRIBUTE_IS_PERMANENT = "isPermanent";
        private const string ATTRIBUTE_ISMAPPEDASOBJECTOUTPUT = "isMapAsOO";
        private const string ATTRIBUTE_OUTPUT_OFFSET = "ObjOffset";
        private const string ATTRIBUTE_ABS_OBJ_OFFSET = "AbsoluteObjectIndex";
        private const string ATTRIBUTE_SKIPBYMASTERIOM = "SkipByMasterIOM";
        private const string ATTRIBUTE_IS_SELECTED = "IsSelected";
        private const string ATTRIBUTE_VALUE = "Value";
        private const string ATTRIBUTE_IOM_OBJ_ID = "IomObjID";
        private const string ATTRIBUTE_DEV_KEY = "DevKey";
        private const string ATTRIBUTE_BIT_SET = "BitSet";
        private const string ATTRIBUTE_OBJECT_TYPE = "ObjectType";
        private const string ATTRIBUTE_OBJECT_INDEX = "ObjectIndex";
        private const string ATTRIBUTE_OBJECT_ITEM = "ObjectItem";
        private const string ATTRIBUTE_DIRECTION = "Direction";
        private const string ATTRIBUTE_FX_ADDRESS = "FxAddress";
        private const string ATTRIBUTE_ADDRESS = "Address";
        private const string ATTRIBUTE_N2_ADDRESS = "N2Address";
        private const string ATTRIBUTE_SNVT_COMPATIBLE_LIST = "SNVTCompatibilityList";
        private const string ATTRIBUTE_PERMANENT = "Permanent";
        private const string ITEM_ID_CONFIG = "_Config";
        private const string ATTRIBUTE_NUM_UI = "NumUI";
        private const string ATTRIBUTE_NUM_DI = "NumDI";
        private const string ATTRIBUTE_NUM_AO = "NumAO";
        private const string ATTRIBUTE_NUM_DO = "NumDO";
        private const string ATTRIBUTE_NETWORKINTERFACEFILENAME = "NetworkInterfaceFileName";

        #endregion

        #region "Internal Fields"
        
        //HashTable<(Iom Type, FwVersion),IOMDeviceData>
        private Dictionary<KeyValuePair<string, string>, IOMDeviceData> _iomDevicesData;        
        /// <summary>
        /// Shared by every caller; set only once the first successful CreateInstance has finished
        /// loading.
        /// </summary>
        private static IOMDeviceDataManager _instance;
        /// <summary>
        /// Path given to the first successful CreateInstance.
        /// </summary>
        private string _iomInfoFilePath;

        #endregion

        #endregion

        #region Contructors

        /// <summary>
        /// Load errors propagate out of this constructor; _instance then stays null, so a later
        /// CreateInstance call tries again.
        /// </summary>
        private IOMDeviceDataManager(string fileName)
        {
            this._iomInfoFilePath = fileName;
            this._iomDevicesData = new Dictionary<KeyValuePair<string, string>, IOMDeviceData>();
            this._initData();
        }

        /// <summary>
        /// Once an instance exists, the path given here is ignored and the existing data is
        /// returned.
        /// </summary>
        public static IOMDeviceDataManager CreateInstance(string iomInfoFilePath)
        {   
            if (IOMDeviceDataManager._instance == null)
            {
                IOMDeviceDataManager._instance = new IOMDeviceDataManager(iomInfoFilePath);                
            }

            return IOMDeviceDataManager._instance;
        }

        /// <summary>
        /// Returns null until CreateInstance has succeeded.
        /// </summary>
        public static IOMDeviceDataManager Instance
        {
            get
            {
                return IOMDeviceDataManager._instance;
            }
        }

        /// <summary>
        /// KeyValuePair equality compares both strings case-sensitively. A device with ModelName
        /// "M" and FwVersion "V" finds only the entry stored for category "M" with version Id "V";
        /// any other pair throws NotSupportedException rather than returning null.
        /// </summary>
        public IOMDeviceData IOMDeviceData(IomDevice dev)
        {
            KeyValuePair<string, string> kv = new KeyValuePair<string,string>(dev.ModelName, dev.FwVersion);
            if (!this._iomDevicesData.ContainsKey(kv))
                throw new System.NotSupportedException("FwVersion data not found");
            else
                return this._iomDevicesData[kv];
        }
        #endregion
        #region Private functions
        private void _initData()
        {
            // XPathDocument reads the whole file here, so a missing file or malformed XML throws
            // out of the constructor.
            XPathDocument xDoc = new XPathDocument(this._iomInfoFilePath);
            XPathNavigator xNav = xDoc.CreateNavigator();
            XPathNavigator xNavClone = xDoc.CreateNavigator();
            // Matches only Category elements directly under the root Categories element.
            XPathNodeIterator categories = xNav.Select(NODE_XML_CATEGORY);
            while (categories.MoveNext())
            {
                string categoryName = categories.Current.GetAttribute(ATTRIBUTE_NAME, string.Empty);
                XPathNavigator FWVersion = categories.Current.SelectSingleNode("FwVersions");
                // Assumes FwVersions exists: a missing node makes FWVersion null. Only its element
                // children are versions; without one the category is skipped.
                if (!FWVersion.MoveToChild(XPathNodeType.Element))
                    continue;
                IOMDeviceData iomModel;
                KeyValuePair<string, string> key;
                do
                {
                    // The constructor reads all its data at once and uses only Select and
                    // SelectSingleNode, which return new navigators. FWVersion therefore still
                    // sits on this version when the next line reads its Id, and until MoveToNext
                    // advances it.
                    iomModel = new IOMDeviceData(categoryName, FWVersion);
                    key = new KeyValuePair<string,string>(categoryName, FWVersion.GetAttribute(ATTRIBUTE_ID, string.Empty));
                    // A repeated pair of category name and version Id throws ArgumentException and
                    // stops the whole load.
                    this._iomDevicesData.Add(key, iomModel);
                } while (FWVersion.MoveToNext(XPathNodeType.Element));
            }
        }
        #endregion
    }

    #endregion
}
