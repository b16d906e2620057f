/*
 * Loads the BACnet configuration XML once through a lazily created single instance, then answers
 * questions about supported devices, per-object-type instance limits and settings. The constructor
 * reads the file named by the database connection object, flattens each Devices child into
 * "type|version" strings and reads the CheckMissingLink flag from Settings. BuildObjectsLimit must
 * be called for a device name before GetObjectLimit returns anything but zero, because the limits
 * array starts zeroed and is filled only from the ObjectsInstance node. IsDeviceSupported and
 * BuildObjectsLimit query the loaded document on each call instead of using a cached list.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;

using JALBERIO.Common.Devices;
using JALBERIO.Common.Network.BACnet;
using Db = JALBERIO.Common.DBConnections;
using BACCore = JALBERIO.BACnet.Core;
using JALBERIO.BACnet.Core;


namespace JALBERIO.FX.Profiles.BACnet.Configuration
{
    public class BACnetConfiguration : IBACnetConfig
    {
        #region Private members

        private const string XML_DEVICES_NODE   = "Devices";
        private const string XML_FIRMWARE_NODE  = "Firmware";
        private const string XML_SETTINGS_NODE = "Settings";

        private const string XML_OBJS_INSTANCE_NODE = "ObjectsInstance";
        private const string XML_NAME_ATTR          = "Name";
        private const string XML_ID_ATTR            = "Id";
        private const string XML_MAX_ATTR           = "Max";
        private const string XML_TYPE_ATTR          = "Type";
        private const string XML_VERSION_ATTR       = "Version";

        private const string XML_CHECK_MISSING_LINK_ATTR = "CheckMissingLink";

        private XmlDocument _doc = new XmlDocument();
        private List<string> _devicesList;

        /// <summary>
        /// One slot per value of eBACnetObjectTypes, indexed by the numeric type id; slots that
        /// BuildObjectsLimit never sets stay 0.
        /// </summary>
        private int[]      _objectsLimit = new int[Enum.GetValues(typeof(BACCore.eBACnetObjectTypes)).Length];

        private bool _checkMissingLink;

        /// <summary>
        /// Created on the first GetInstance call, so the XML file is read only once for the life of
        /// the process.
        /// </summary>
        private static BACnetConfiguration m_oInstance = null;

        #endregion


        #region Constructor

        private BACnetConfiguration()
        {
            // If the file cannot be read or parsed, this throws before GetInstance assigns the
            // instance, so the next GetInstance call tries again.
            _doc.Load(Db.GetInstance().BACnetConfigurationFile);
            XmlNode oDevicesList    = _doc.DocumentElement.SelectSingleNode(XML_DEVICES_NODE);
            XmlNode oSettings       = _doc.DocumentElement.SelectSingleNode(XML_SETTINGS_NODE);

            // Both the Devices and Settings nodes must exist under the root element, because each
            // helper reads attributes from the node it is given.
            _buildDevicesList(oDevicesList);
            _readSettings(oSettings);
        }

        public static BACnetConfiguration GetInstance()
        {
            if (m_oInstance == null)
            {
                m_oInstance = new BACnetConfiguration();
            }
            return m_oInstance;
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Compares the device's Name with the Type attribute of each Device child of Devices,
        /// exactly and case-sensitively. A null name becomes empty, so it matches only a Device
        /// whose Type is empty. Version children are ignored here, unlike in GetSupportedDevice.
        /// </summary>
        public bool IsDeviceSupported(IDevice oDevice)
        {
            XmlNode devicesNode = _doc.DocumentElement.SelectSingleNode(XML_DEVICES_NODE);
            string deviceType = ((IBaseDevice)oDevice).Name ?? string.Empty;
            foreach (XmlNode deviceNode in devicesNode.SelectNodes("Device"))
            {
                XmlNode typeAttr = deviceNode.Attributes.GetNamedItem(XML_TYPE_ATTR);
                if (typeAttr != null && typeAttr.Value == deviceType)
                {
                    return true;
                }
            }
            return false;
        }

        public int GetObjectLimit(int objTypeId)
        {
            eBACnetObjectTypes objType = (eBACnetObjectTypes)objTypeId;
            return (GetObjectLimit(objType));            
        }

        /// <summary>
        /// Copies the Id/Max pairs from every ObjectsInstance child whose Name equals deviceName; a
        /// limit node with Id="2" and Max="50" sets the slot for type 2 to 50. Earlier values are
        /// not cleared, so a second call for another device keeps any slots that device does not
        /// list. Each child needs a Name attribute, each limit node needs Id and Max, and an Id
        /// beyond the enum count throws IndexOutOfRangeException.
        /// </summary>
        public void BuildObjectsLimit(string deviceName)
        {
            XmlNode objsInstances = _doc.DocumentElement.SelectSingleNode(XML_OBJS_INSTANCE_NODE);
            XmlNode oDeviceNode;
            int objId, objMax;

            foreach (XmlNode oNode in objsInstances.ChildNodes)
            {
                oDeviceNode = (XmlNode)oNode;
                if (oDeviceNode.Attributes.GetNamedItem(XML_NAME_ATTR).Value == deviceName)
                {
                    foreach (XmlNode oLimitNode in oDeviceNode.ChildNodes)
                    {
                        objId  = Convert.ToInt32(oLimitNode.Attributes.GetNamedItem(XML_ID_ATTR).Value);
                        objMax = Convert.ToInt32(oLimitNode.Attributes.GetNamedItem(XML_MAX_ATTR).Value);
                        _objectsLimit[objId] = objMax;
                    }
                }
            }
        }

        /// <summary>
        /// Joins with '/' every "type|version" entry whose type part equals deviceName. With
        /// entries A|1, A|2 and B|1, the name A gives "A|1/A|2". Returns null when nothing matches.
        /// The type part is cut at the last '|', so a type that itself contains '|' is still
        /// compared whole.
        /// </summary>
        public string GetSupportedDevice(string deviceName)
        {
            string query = null;
            foreach (string SD in _devicesList)
            {
                if (deviceName == SD.Substring(0, SD.LastIndexOf("|")))
                {
                    if (query != null)
                    {
                        query += "/";
                    }
                    query += SD;
                }
            }
            return (query);
        }

        /// <summary>
        /// An id outside the enum count throws IndexOutOfRangeException from the array access.
        /// </summary>
        public int GetObjectLimit(eBACnetObjectTypes objType)
        {
            return (_objectsLimit[(int)objType]);
        }
      

        #endregion

        #region Private methods

        /// <summary>
        /// Each Devices child adds one entry per version child node, so a device with no version
        /// children adds nothing and GetSupportedDevice cannot find it.
        /// </summary>
        private void _buildDevicesList(XmlNode devsNode)
        {
            const char HEADER_SEPARATOR_CHAR = '|';
            string strNode = null;

            _devicesList = new List<string>();
            foreach (XmlNode node in devsNode.ChildNodes)
            {
                strNode = node.Attributes.GetNamedItem(XML_TYPE_ATTR).Value;
                foreach (XmlNode oVersionNode in node.ChildNodes)
                {
                    string version = oVersionNode.Attributes.GetNamedItem(XML_VERSION_ATTR).Value;
                    _devicesList.Add(strNode + HEADER_SEPARATOR_CHAR + version);
                }
            }
        }

        private void _readSettings(XmlNode settingsNode)
        {
            // The attribute holds an integer, and any non-zero value turns the check on: "1" gives
            // true and "0" gives false. A non-numeric value throws FormatException.
            int checkMissingLink = Convert.ToInt32(settingsNode.Attributes.GetNamedItem(XML_CHECK_MISSING_LINK_ATTR).Value);

            _checkMissingLink = Convert.ToBoolean(checkMissingLink);
        }
        #endregion

        #region Public members

        public bool CheckMissingLink
        {
            get { return _checkMissingLink; }
        }

        #endregion
    }
}
