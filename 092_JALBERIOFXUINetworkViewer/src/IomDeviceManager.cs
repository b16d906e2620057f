/*
 * Loads per-category firmware-version data from one XML file and serves it by category name and
 * version id. One instance is shared through a static field. CreateInstance builds it on the first
 * call and reads the whole file in the constructor, and later calls return that same object.
 * Instance returns it, or null before then. Each element child of a Category's FwVersions becomes
 * one IOMDevData, stored in a dictionary keyed by the category Name and version Id pair.
 */
using System;
using System.Xml.XPath;
using System.Collections.Generic;

namespace JALBERIO.FX.UI.NetworkViewer
{
    public enum IOMType
    {
        XM07, XM14
    }

    public class IOMDeviceManager
    {
        #region Constants
        // Node Constants for XML
        private const String NODE_XML_CATEGORY = "/Categories/Category";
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
        private const string NODE_XML_NET_ITEM =  "NetItem";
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

        // Attribute Constants for XML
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

        /// <summary>
        /// KeyValuePair compares both strings exactly, so lookups are case-sensitive on the
        /// category name and on the version id.
        /// </summary>
        private Dictionary <KeyValuePair <string, string>, IOMDevData> _iomDevicesData;
        private static IOMDeviceManager _instance;
        private string _iomInfoFilePath;
        #region Construction
        private IOMDeviceManager(string fileName)
        {
            _iomInfoFilePath = fileName;
            _iomDevicesData = new Dictionary<KeyValuePair<string, string>, IOMDevData>();
            _initData ();
        }

        /// <summary>
        /// The path argument is used only on the first successful call. Later calls return the
        /// existing instance even when they pass a different path. If loading throws, _instance
        /// stays null and the next call tries again.
        /// </summary>
        public static IOMDeviceManager CreateInstance(string iomInfoFilePath)
        {
            if (_instance == null)
            {
                _instance = new IOMDeviceManager(iomInfoFilePath);
            }
            return _instance;
        }
        #endregion

        #region Public Members
        /// <summary>
        /// Null until CreateInstance has completed once without throwing.
        /// </summary>
        public static IOMDeviceManager Instance
        {
            get { return _instance; }
        }
        
        /// <summary>
        /// Both strings must match a loaded pair exactly. An unknown pair throws
        /// NotSupportedException rather than returning null, so callers needing a fallback must
        /// catch it.
        /// </summary>
        public IOMDevData IOMDeviceData (string model, string fwVer)
        { 
            KeyValuePair <string, string> kvp = new KeyValuePair <string, string> (model, fwVer);

            if ( ! _iomDevicesData.ContainsKey (kvp))
                throw new NotSupportedException ("FwVersion data not found");

            return _iomDevicesData [kvp];
        }
        #endregion
            #region Private Members
        /// <summary>
        /// Reads the file synchronously. XPathDocument throws if the file is missing or is not
        /// well-formed XML, and that exception propagates out of CreateInstance.
        /// </summary>
        private void _initData ()
        {
            // Load the XML
            XPathDocument doc = new XPathDocument(_iomInfoFilePath);
            XPathNavigator modelNav = doc.CreateNavigator();
            XPathNavigator documentNav = doc.CreateNavigator();

            XPathNodeIterator modelIterator = modelNav.Select(NODE_XML_CATEGORY);
 
            while (modelIterator.MoveNext())
            {
                string categoryName = modelIterator.Current.GetAttribute(ATTRIBUTE_NAME, "");

                // SelectSingleNode returns a separate navigator, so moving it below doesn't
                // disturb the category iterator. Each Category needs a FwVersions child; without
                // one, the result is null and the next line throws.
                XPathNavigator FwVersionNav = modelIterator.Current.SelectSingleNode("FwVersions");
                // A FwVersions element with no element children adds nothing for its category.
                if (!FwVersionNav.MoveToChild (XPathNodeType.Element))
                    continue;
                // The do-while runs at least once and visits every element child of FwVersions,
                // each of which is treated as one firmware version.
                do
                {
                    // IOMDevData reads everything in its constructor while the navigator still
                    // rests on this element, before MoveToNext shifts that same navigator on.
                    IOMDevData iomDevData = new IOMDevData (categoryName, FwVersionNav);
                    KeyValuePair <string, string> kvp = new KeyValuePair <string, string> (categoryName, FwVersionNav.GetAttribute (ATTRIBUTE_ID, ""));
                    // Two firmware elements with the same Id in one category make Add throw
                    // ArgumentException, which aborts the whole load.
                    _iomDevicesData.Add (kvp, iomDevData);
                } while (FwVersionNav.MoveToNext (XPathNodeType.Element));

            }
        }
        #endregion
    }
}
