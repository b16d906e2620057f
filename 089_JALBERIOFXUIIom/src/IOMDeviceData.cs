/*
 * Holds the object and setup tables of one IO module model at one firmware version, all read from
 * that version's XML element. The constructor stores the navigator and the version Id, then
 * _initDataStructure fills four dictionaries in a fixed order: supported objects from
 * SupportedObjects/Object, per-channel object lists whose names are looked up in the first table,
 * a fixed software-id map, and sensor types per object from SupportedSetup. All XML reading
 * happens during construction. Afterwards the properties hand out the same dictionary instances,
 * so every caller shares them. A missing SupportedObjects/Object or SupportedSetup node, or a
 * non-numeric Id, makes the constructor throw.
 */
namespace JALBERIO.FX.UI.Iom
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Text;
    using System.Xml.XPath;
    using JALBERIO.FX.Devices.Iom;

    #region public class IOMDeviceData

    public class IOMDeviceData
    {
        #region Constat & Fields

        #region "Constants Attributes"
        
        private const string NODE_XML_CATEGORY = "/Categories/Category";
        /// <summary>
        /// Paths without a leading slash are resolved relative to the firmware-version node given
        /// to the constructor, not to the document root.
        /// </summary>
        private const string NODE_XML_SUPPORTED_OBJECTS = "SupportedObjects";
        private const string NODE_XML_SUPPORTED_SETUP = "SupportedSetup";
        private const string NODE_XML_USER_INTERFACE_SETS_OF_VALUES = "/IOM/SetsOfValues";
        private const string NODE_XML_AP_POINT = "/Configuration/ApplicationProfile/ApPoint";
        private const string NODE_XML_SUPPORTED_OBJECT = "SupportedObjects/Object";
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

        /// <summary>
        /// Taken from the version node's Id attribute, the same value the manager uses as the
        /// second half of its lookup key.
        /// </summary>
        private string _fwVersion;
        /// <summary>
        /// Category name passed in by the manager.
        /// </summary>
        private string _iomType;
        /// <summary>
        /// Keyed by each supported object's numeric Id cast to ObjectType, so each Id can appear
        /// only once.
        /// </summary>
        private Dictionary<ObjectType, SupportedObjectData> _supportedObjectsHashTable;
        /// <summary>
        /// Holds exactly four lists, for UI, DI, AO and DO, each in the order the entries appear in
        /// the channel attribute.
        /// </summary>
        private Dictionary<ObjectTypeName, List<ChannelObjectData>> _ChannelsupportedObjectsHashTable;
        /// <summary>
        /// Fixed map from software-id strings to object types; it is not read from the XML.
        /// </summary>
        private Dictionary<string, ObjectType> _swIdHashTable;
        /// <summary>
        /// Only objects whose setup has a non-empty SensorType element get an entry, so the indexer
        /// throws KeyNotFoundException for the rest.
        /// </summary>
        private Dictionary<ObjectType, List<SetupData>> _setupSensorTypeHashTable;
        /// <summary>
        /// The manager advances this same navigator to later versions after the constructor
        /// returns, so only reads made during construction are tied to this version.
        /// </summary>
        private XPathNavigator _FwVersionNav;

        #endregion

        #endregion

        #region Properties
        /// <summary>
        /// Returns the live dictionary, not a copy; a change made by one caller is seen by every
        /// user of this instance.
        /// </summary>
        public Dictionary<ObjectType, SupportedObjectData> SupportedObjectsHashTable
        {
            get { return this._supportedObjectsHashTable; }            
        }

        public Dictionary<ObjectTypeName, List<ChannelObjectData>> ChannelsupportedObjectsHashTable
        {
            get { return this._ChannelsupportedObjectsHashTable; }
        }

        public Dictionary<string, ObjectType> SwIdHashTable
        {
            get { return this._swIdHashTable; }
        }

        public Dictionary<ObjectType, List<SetupData>> SetupSensorTypeHashTable
        {
            get { return _setupSensorTypeHashTable; }
            
        }
        #endregion
        #region Contructors

        public IOMDeviceData(string iomType, XPathNavigator FwVersionNav)
        {            
            this._FwVersionNav = FwVersionNav;
            this._iomType = iomType;
            // GetAttribute gives String.Empty when the element has no Id.
            this._fwVersion = FwVersionNav.GetAttribute(ATTRIBUTE_ID, string.Empty);
            // Must run after _FwVersionNav is set, because every read in it starts from that
            // navigator.
            this._initDataStructure();            
        }
        #endregion

        /// <summary>
        /// The cast to IomPoint throws InvalidCastException for any other IomPointAttribute. For
        /// example, an AI point on channel 3 named "Room Temp" gives "UI_AI3_RoomTemp" with
        /// fullName true and "UI_AI3" without it.
        /// </summary>
        private string _getPointName(IomPointAttribute iomP, bool fullName)
        {
            string result = string.Empty;
            string suffix = "";
            // Only spaces are removed; any other character in the name is kept in the suffix.
            if (fullName)
                suffix = "_" + ((IomPoint)iomP).Name.Replace(" ", "");

            switch (((IomPoint)iomP).ObjectTypeId)
            {
                case ObjectType.AI:
                    result = "UI_AI" + ((IomPoint)iomP).Channel + suffix;
                    break;

                case ObjectType.DI:
                    // A DI point whose type name is UI gets the UI_ prefix: channel 2 gives
                    // "UI_DI2", while a plain DI on channel 2 gives "DI2".
                    if (((IomPoint)iomP).ObjectTypeName.ToString().Equals("UI"))
                        result = "UI_DI" + ((IomPoint)iomP).Channel + suffix;
                    else
                        result = "DI" + ((IomPoint)iomP).Channel + suffix;
                    break;

                case ObjectType.DIIC:
                    result = "DI_IC" + ((IomPoint)iomP).Channel + suffix;
                    break;

                case ObjectType.AO:
                    result = "AO" + ((IomPoint)iomP).Channel + suffix;
                    break;

                case ObjectType.DO:
                    result = "DO" + ((IomPoint)iomP).Channel + suffix;
                    break;
            }

            // Object types without a case leave the result as String.Empty.
            return result;
        }

        private void _initDataStructure()
        {
            this._supportedObjectsHashTable = new Dictionary<ObjectType, SupportedObjectData>();
            // Selects the first Object only; the do-while below then walks its following siblings.
            // If no Object exists this is null, and the first GetAttribute throws.
            XPathNavigator FwCategory = this._FwVersionNav.SelectSingleNode(NODE_XML_SUPPORTED_OBJECT);
            int id;
            string index, keyId;
            SupportedObjectData objData;
            do
            {
                // Convert.ToInt32 throws FormatException on an empty or non-numeric Id.
                id = Convert.ToInt32(FwCategory.GetAttribute(ATTRIBUTE_ID, ""));
                index = FwCategory.GetAttribute(ATTRIBUTE_NAME, "");
                keyId = FwCategory.GetAttribute(ATTRIBUTE_KEY, "");
                objData = new SupportedObjectData(id, keyId, index);
                // Add throws ArgumentException when two objects share an Id.
                this._supportedObjectsHashTable.Add((ObjectType)id, objData);
            } while (FwCategory.MoveToNext());

            // Built after the supported-object table, because _getChannelObjectData resolves names
            // from it.
            this._ChannelsupportedObjectsHashTable = new Dictionary<ObjectTypeName, List<ChannelObjectData>>();
            XPathNodeIterator nodes = _FwVersionNav.Select(NODE_XML_SUPPORTED_OBJECTS);
            // Positions the iterator on the first SupportedObjects element; only that element's
            // four channel attributes are read.
            nodes.MoveNext();
            List<ChannelObjectData> listChannelO = _getChannelObjectData("UIChannel", nodes);
            this._ChannelsupportedObjectsHashTable.Add(ObjectTypeName.UI, listChannelO);
            listChannelO = _getChannelObjectData("DIChannel", nodes);
            this._ChannelsupportedObjectsHashTable.Add(ObjectTypeName.DI, listChannelO);
            listChannelO = _getChannelObjectData("AOChannel", nodes);
            this._ChannelsupportedObjectsHashTable.Add(ObjectTypeName.AO, listChannelO);
            listChannelO = _getChannelObjectData("DOChannel", nodes);
            this._ChannelsupportedObjectsHashTable.Add(ObjectTypeName.DO, listChannelO);

            this._swIdHashTable = new Dictionary<string, ObjectType>();
            this._swIdHashTable.Add("O_iom_ai_id", ObjectType.AI);
            this._swIdHashTable.Add("O_iom_di_id", ObjectType.DI);
            this._swIdHashTable.Add("O_inpcntx_id", ObjectType.DIIC);
            this._swIdHashTable.Add("O_iom_ao_id", ObjectType.AO);
            this._swIdHashTable.Add("O_iom_do_id", ObjectType.DO);

            this._setupSensorTypeHashTable = new Dictionary<ObjectType, List<SetupData>>();
            XPathNavigator setupFwNav = this._FwVersionNav.SelectSingleNode(NODE_XML_SUPPORTED_SETUP);
            // Takes only element children of SupportedSetup; if that node is missing, setupFwNav
            // is null and this call throws.
            XPathNodeIterator Objnodes = setupFwNav.SelectChildren(XPathNodeType.Element);
            ObjectType ObjId = ObjectType.AI;
            while (Objnodes.MoveNext())
            {
                ObjId = (ObjectType)Convert.ToInt32(Objnodes.Current.GetAttribute(ATTRIBUTE_ID, ""));
                // SelectSingleNode returns a separate navigator, so moving it through the sensor
                // children does not move Objnodes.Current.
                XPathNavigator SensorTypesList = Objnodes.Current.SelectSingleNode(NODE_XML_SENSORTYPE);
                if (SensorTypesList != null && SensorTypesList.MoveToFirstChild())
                {
                    List<SetupData> lstSensorType = new List<SetupData>();
                    do
                    {
                        // Skips non-element children such as comments, which would have no usable
                        // name or number.
                        if (SensorTypesList.NodeType == XPathNodeType.Element)
                        {
                            string sensorName = SensorTypesList.Name;
                            string SensorValue = SensorTypesList.Value;
                            // The element name becomes the sensor name and its text the number;
                            // for example, <X>5</X> gives SetupData("X", 5). Int32.Parse throws on
                            // non-numeric text.
                            SetupData sensorAtt = new SetupData(sensorName, Int32.Parse(SensorValue));
                            lstSensorType.Add(sensorAtt);
                        }

                    } while (SensorTypesList.MoveToNext());
                    // A second setup entry with the same object Id throws ArgumentException.
                    this._setupSensorTypeHashTable.Add(ObjId, lstSensorType);
                }
            }
        }

        /// <summary>
        /// Splits one comma-separated channel attribute into ordered entries, each tagged with its
        /// supported object's name. For example, "ai,do" gives ("ai", name of the object keyed
        /// "ai", 0) and ("do", name of the object keyed "do", 1).
        /// </summary>
        private List<ChannelObjectData> _getChannelObjectData(string channel, XPathNodeIterator nodes)
        {
            // A missing attribute yields String.Empty, which splits into a single empty key, so
            // the list still gets one entry at index 0.
            string channelObjData = nodes.Current.GetAttribute(channel, "");
            string[] channelSupObjArray = channelObjData.Split(',');
            List<ChannelObjectData> lstchannelObj = new List<ChannelObjectData>();
            int count = 0;
            foreach (string objKey in channelSupObjArray)
            {
                string byName = string.Empty;
                foreach (SupportedObjectData itemobjkey in this._supportedObjectsHashTable.Values)
                {
                    // Keys are compared without regard to case; the first match wins, and byName
                    // stays empty when no object has this key.
                    if (String.Compare(itemobjkey.ObjKeyId, objKey, true) == 0)
                    {
                        byName = itemobjkey.Name;
                        break;
                    }
                }
                ChannelObjectData ChannelO = new ChannelObjectData(objKey, byName, count);
                lstchannelObj.Add(ChannelO);
                // The counter is the entry's position in the attribute, starting from 0.
                count = ++count;
            }
            return lstchannelObj;
        }

        /// <summary>
        /// ASCIIEncoding turns any character outside ASCII into '?'. The caller owns the returned
        /// stream and should dispose it.
        /// </summary>
        private static Stream pConvertStringToMemoryStream(string strText)
        {
            ASCIIEncoding encoding = new ASCIIEncoding();
            Byte[] bytesArray;
            bytesArray = encoding.GetBytes(strText.ToCharArray());
            MemoryStream stream = new MemoryStream(bytesArray);
            // Puts the position at the first byte, so a reader starts at the beginning of the
            // text.
            stream.Seek(0, System.IO.SeekOrigin.Begin);
            return stream;
        }
    }

    #endregion
}
