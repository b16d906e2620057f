/*
 * Device describes one controller model assembled from several sources. Constructor arguments
 * supply identity, size limits, ports, channels and object identifiers. XML elements supply event,
 * trend and notification settings, and service, hardware resource, trend and event configuration
 * objects are injected afterwards through the Load, Add and Set methods. Many properties return a
 * stored value; others derive their answer on each read by scanning the XML settings, counting
 * channels by type and direction, walking the SNVT list or asking a factory from
 * FactoryRepository. The constructor used decides what exists: the two-argument one leaves the
 * display lists, channels, objects and settings null, so readers that depend on them need the full
 * constructor or later setter calls.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml;

using JALBERIO.Common.Devices;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Network.BACnet;
using JALBERIO.Common.Events;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.FX.Common;
using JALBERIO.Utilities;

namespace JALBERIO.FX.Devices
{
    [Serializable]
    public class Device : BaseDevice, JALBERIO.Common.Devices.IDevice 
    {
        #region Private Data

        protected const string NO_CATEGORY = "NoCategoryAvailable";
        /// <summary>
        /// SystemEventSupported uses this as a relative XPath under the event settings element, so
        /// it matches a direct child named exactly "SystemEvents", case-sensitive, unlike the
        /// upper-cased names compared elsewhere.
        /// </summary>
        protected const string XML_ELEM_SYSTEM_EVENTS = "SystemEvents";

        protected string _msFWVersion;
        protected string _msFamilyID;
        protected short _mshMaxNumObjects;
        protected short _mshMaxNumNV;
        /// <summary>
        /// MaxNumCP is also reported as MaxNumPermanentPoints, and MaxNumNV as
        /// MaxNumVolatilePoints; there are no separate fields for those.
        /// </summary>
        protected short _mshMaxNumCP;
        protected IFwDimension _moFWDimension;

        protected List<HWPort> _moHWPorts;

        /// <summary>
        /// Because these elements are not serialized, a deserialized Device has null settings:
        /// SupportsEvents and SupportsTrends report false, the MaxNum readers return 0 and
        /// TrendSamplePeriod returns -1.
        /// </summary>
        [NonSerialized]
        protected XmlElement _moEventSettings;
        [NonSerialized]
        protected XmlElement _moTrendSettings;

        protected IServices m_oServices = null;
        protected ITrendsConfig m_oTrendsConfig = null;
        protected IEventsConfig m_oEventsConfig = null;
        protected IHWResources m_oHWResources = null;

        /// <summary>
        /// This stays null until SetSupportedSNVTs runs. SupportedSchedulers and IsTypeSupported
        /// enumerate it without a null check, so that call must come first.
        /// </summary>
        protected ITypeInfoList _moSupportedSNVT = null;

        /// <summary>
        /// The full constructor creates these lists. LocaleDisplays and RemoteDisplays hand out the
        /// lists themselves, so templates a caller adds through them are the ones GetDisplay
        /// searches.
        /// </summary>
        private List<IDisplayTemplate> _moLocaleDisplays;
        private List<IDisplayTemplate> _moRemoteDisplays;

        private List<string> _moObjects;

        private eDeviceType _moDeviceType;
        private int _maxIOMChannels;

        protected bool _mbIsMaster;
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceTemplate> _slaves;

        /// <summary>
        /// A value of -1 means the count has not been taken yet. The first read of the matching
        /// NumberOf property replaces it with the count, and later reads return that cached value.
        /// </summary>
        private int _nOfAIChannels = -1;
        private int _nOfAOChannels = -1;
        private int _nOfDIChannels = -1;
        private int _nOfDOChannels = -1;

        private int _MaxSlaves;
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> _SupportedChannels;

        /// <summary>
        /// Enumerated Hardware resources types ("DX_...", "Logical .....", "Phiysicals ...", "CC_...")
        /// </summary>
        private VariableTypes m_oHwEnumTypeList;
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INotificationTag> m_notificationTag;
        private XmlElement m_oNotificationTagSettings;

        private bool _isConfigurableMethodTarget = false;

        /// <summary>
        /// Specifies if the device is an IOM device (see HW_DX_INTEGER_COUNT primitive blocks).
        /// </summary>
        private bool _isIOMDevice;
        private bool _isVirtualDevice;
        #endregion

        #region Constructor
        public Device(string Name, string FWVersion, eDeviceType devType,
                        string Category, bool isIOMDev, bool isVirtualDevice, IFwDimension FwDimension,
                        Icon Icon, string Description,
                        string FamilyID, short MaxNumObjects, List<HWPort> HWPorts,
                        short MaxNumNV, short MaxNumCP,
                        List<string> objectsList, int numIOMChannels, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oChannels, bool canBeConfigurableMethodTarget) : base(Name, Category, Description, Icon)
        {
            // This is the constructor every complete device goes through. The channel list,
            // objects list and HWPorts are kept by reference, and any of them may be null, as the
            // XML-builder constructor passes for channels and objects.
            _isConfigurableMethodTarget = canBeConfigurableMethodTarget;
            this._isVirtualDevice = isVirtualDevice;
            this._isIOMDevice = isIOMDev;
            this._moDeviceType = devType;
            // The master flag is derived once, here, from the device type. The two-argument
            // constructor does not assign it, so a device built that way reports IsMaster false
            // whatever its type.
            _mbIsMaster = (this._moDeviceType == eDeviceType.MASTER);

            _moObjects = objectsList;
                  
            _msFWVersion = FWVersion;
            _msFamilyID = FamilyID;

            _moFWDimension = FwDimension;
            _mshMaxNumObjects = MaxNumObjects;
            _mshMaxNumNV = MaxNumNV;
            _mshMaxNumCP = MaxNumCP;
            _moHWPorts = HWPorts;

            // Each device gets its own empty display lists; nothing in this class fills them.
            _moLocaleDisplays = new List<IDisplayTemplate>();
            _moRemoteDisplays = new List<IDisplayTemplate>();

            this._SupportedChannels = oChannels;
            this._maxIOMChannels = numIOMChannels;
            
        }
        /// <summary>
        /// Minimal device: only the name and firmware version are stored, and the type is resolved
        /// from the name. Category and description are empty and the icon is null. Display lists,
        /// channels, objects, ports and every setting stay null until setters supply them.
        /// </summary>
        public Device(string Name, string FWVersion)
            : base(Name, string.Empty, string.Empty, null)
        {
            _msFWVersion = FWVersion;
            _moDeviceType = FXPlatform.RetriveDeviceType(Name);
        }

        /// <summary>
        /// Device read by the XML builder of the VB tools: no channels, objects or slaves; the type
        /// is resolved from the name as in the minimal constructor.
        /// </summary>
        public Device(string Name, string FWVersion, string Category, IFwDimension FwDimension, Icon Icon,
                        string Description, string FamilyID, short MaxNumObjects, List<HWPort> HWPorts,
                        short MaxNumNV, short MaxNumCP)
            : this(Name, FWVersion, FXPlatform.RetriveDeviceType(Name), Category, false, false, FwDimension, Icon,
                   Description, FamilyID, MaxNumObjects, HWPorts, MaxNumNV, MaxNumCP, null, 0, null, false)
        {
        }

        /// <summary>
        /// Only callers inside this assembly can set the slave limit; the constructors leave it 0.
        /// </summary>
        internal void SetMaxSlaves(int max) {
            this._MaxSlaves = max;
        }

        /// <summary>
        /// This writes the same field as AddHwResources, so whichever of the two runs last decides
        /// SupportedHwResources.
        /// </summary>
        internal void LoadHwResources(IHWResources oHWResources) {
            this.m_oHWResources = oHWResources;
        }
        /// <summary>
        /// This shares its field with AddServices, so the later call replaces the earlier value.
        /// </summary>
        internal void LoadServices(IServices oServices) {
            this.m_oServices = oServices;
        }
        internal void LoadTrendsConfig(ITrendsConfig oTrendsConfig) 
        {
            this.m_oTrendsConfig = oTrendsConfig;
        }
        internal void LoadEventsConfig(IEventsConfig oEventsConfig) 
        {
            this.m_oEventsConfig = oEventsConfig;
        }

        /// <summary>
        /// Each call replaces the previous list with a new TypeInfoList parsed from the string. The
        /// string format is whatever TypeInfoList accepts.
        /// </summary>
        public void SetSupportedSNVTs(string snvts)
        {
            this._moSupportedSNVT = new TypeInfoList(snvts);
        }
        #endregion

        #region IDevice Members

        public override string ToString()
        {
            // For example, a name "Dev1" and firmware version "2.0" give "Dev1 (2.0)".
            return this.Name + " (" + this._msFWVersion + ")";
        }

        #region additonal methods
        /// <summary>
        /// The element is kept by reference and read lazily by SupportsEvents,
        /// SystemEventSupported, MaxNumEvents and MaxNumDisplayEvents; passing null turns all of
        /// them off.
        /// </summary>
        public void SetEventSettings(XmlElement eventNode)
        {
            _moEventSettings = eventNode;
        }

        /// <summary>
        /// It is read lazily by SupportsTrends, TrendSamplePeriod and MaxNumTrends; null makes them
        /// report no trend support.
        /// </summary>
        public void SetTrendSettings(XmlElement trendNode)
        {
            _moTrendSettings = trendNode;
        }

        /// <summary>
        /// Builds the default notification tags from the NotificationTags node of the firmware
        /// version; no node gives no tags.
        /// </summary>
        public void SetNotificationSettings(XmlNode notificationNode)
        {
            // A node that is not an XmlElement is stored and parsed as null, the same as passing
            // no node.
            this.m_oNotificationTagSettings = notificationNode as XmlElement;
            this.m_notificationTag = new ReadOnlyList<INotificationTag>(
                new Parsers.DeviceParser5(null).pParseEventNotificationTags(notificationNode as XmlElement));
        }
        public void SetSlavesList(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceTemplate> oSlaves) {
            this._slaves = oSlaves;
        }
        /// <summary>
        /// This writes the same field as LoadServices; a later call overwrites the earlier one.
        /// </summary>
        public void AddServices(IServices services) {
            this.m_oServices = services;
        }
        public void AddHwResources(IHWResources hwResources) {
            this.m_oHWResources = hwResources;
        }
        /// <summary>
        /// The answer depends entirely on the list from SetSupportedSNVTs; the ID is looked up
        /// through ContainsType.
        /// </summary>
        public bool IsTypeSupported(string typeID) {
            return this._moSupportedSNVT.ContainsType(typeID);
        }
        #endregion

        public List<HWPort> HWPorts
        {
            get { return _moHWPorts; }
        }
       
        public XmlElement EventSettings
        {
            get { return _moEventSettings; }
        }

        public XmlElement TrendSettings
        {
            get { return _moTrendSettings; }
        }

        public bool SystemEventSupported {
            get {

                if (_moEventSettings != null && _moEventSettings.SelectSingleNode(XML_ELEM_SYSTEM_EVENTS) != null)
                    return true;
                else return false;
            }
        }

        public Int16 TrendSamplePeriod {
            get 
            {
                XmlElement elemNode = null;
                // The search needs every child of the settings node and of the TRENDPARAMETERS
                // node to be an element, because each foreach casts its items to XmlElement.
                if (this._moTrendSettings == null) return -1;
                // The first direct child whose upper-cased name is TRENDPARAMETERS is used; others
                // are ignored.
                foreach (XmlElement child in this._moTrendSettings.ChildNodes)
                    if (child.Name.ToUpper() == "TRENDPARAMETERS")
                    {
                        elemNode = child;
                        break;
                    }

                // The marker stays set across groups, so after a NAME of "Sample Period" the next
                // DEFAULTVALUE element in document order is used, even if it belongs to a later
                // parameter group.
                bool bMarkerFound = false;
                if (elemNode != null)
                    foreach (XmlElement child in elemNode)
                        foreach (XmlElement child1 in elemNode)
                        {
                            // For example, a group holding <Name>sample
                            // period</Name><DefaultValue>60</DefaultValue> returns 60, since both
                            // the tag name and the text are compared upper-cased.
                            foreach (XmlElement child2 in child1)
                            {
                                if (!bMarkerFound)
                                {
                                    if (child2.Name.ToUpper() == "NAME" & child2.InnerText.ToUpper() == "SAMPLE PERIOD")
                                        bMarkerFound = true;
                                }
                                else
                                {
                                    if (child2.Name.ToUpper() == "DEFAULTVALUE")
                                    {
                                        // Int16.Parse throws when the text is not a number or lies
                                        // outside -32768..32767.
                                        return Int16.Parse(child2.InnerText);
                                    }
                                }
                            }
                        }
                // The value -1 covers both no trend settings and no matching entry, so callers
                // cannot tell them apart.
                return -1;
            }
        }
		
		public bool IsConfigurableMethodTarget
        {
            get
            {
                return this._isConfigurableMethodTarget;
            }
        }

        public IFwDimension FwDimension
        {
            get
            {
                return this._moFWDimension;
            }
        }
        /// <summary>
        /// The NotificationTags node the default tags were built from (the trends plug-in builds its own tags from it).
        /// </summary>
        public XmlElement NotificationTagSettings
        {
            get { return this.m_oNotificationTagSettings; }
        }
        /// <summary>
        /// Setting this replaces the tags built by SetNotificationSettings. NotificationTagSettings
        /// still returns the node they came from.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INotificationTag> DefaultNotificationTags { 
            get {
                return this.m_notificationTag;
            } set { 
                this.m_notificationTag = value;             
            }
        }
        #endregion

        #region IDevice Members

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceTemplate> SupportedSlaves
        {
            get { return this._slaves; }
        }
        public String FamilyId { 
            get { 
                return this._msFamilyID;
            } 
        }
        public IHWResources SupportedHwResources
        {
            get { 
                return this.m_oHWResources;
            }
        }
        public IServices SupportedServices
        {
            get { 
                return this.m_oServices;
            }
        }

        public int MaxRoomSensorInstances {
            get {
                // This is recomputed on every read: it resolves the object factory, creates a new
                // configuration and asks it for this device's limit.
                JALBERIO.Common.Objects.IObjectFactory factory = FactoryRepository.GetFactory<JALBERIO.Common.Objects.IObjectFactory>();
                JALBERIO.Common.Objects.IObjectConfiguration config = factory.CreateConfiguration();
                return config.GetRoomSensorMaxInstances(this);
            }
        }

        public int MaxNumDisplayEvents
        {
            get { 
                int max = 0;
                // When no event settings exist the result is 0. Otherwise it is the value of the
                // first direct child named MAXNUMFORDISPLAY in any case, and int.Parse throws if
                // that text is not an integer.
                if (this._moEventSettings == null) return 0;
                foreach (XmlElement node in this._moEventSettings.ChildNodes)
                {
                    if (node.Name.ToUpper() == "MAXNUMFORDISPLAY")
                    {  
                        max = int.Parse(node.InnerText);
                        break;
                    }
                }
                return max;
            }
        }

        public short MaxNumNV
        {
            get { return this._mshMaxNumNV; }
        }

        public short MaxNumCP
        {
            get { return this._mshMaxNumCP; }
        }

        public eSchedulersSupportings SupportedSchedulers
        {
            get {
                // Zero means no scheduler flags. Each matching type ID ORs in one flag, so a list
                // containing 40051 and 40070 yields AS | IOM, and duplicate IDs change nothing.
                eSchedulersSupportings result = 0;
                foreach (ITypeInfo snvtType in this._moSupportedSNVT) {
                    if (snvtType.Id == 40050 || snvtType.Id == 40051)
                        result = result | eSchedulersSupportings.AS;
                    if (snvtType.Id == 40060 || snvtType.Id == 40061)
                        result = result | eSchedulersSupportings.AS_WS;
                    if (snvtType.Id == 40070)
                        result = result | eSchedulersSupportings.IOM;
                }
                return result;
            }
        }
        public string FWVersion
        {
            get { return this._msFWVersion; }
        }

        public eDeviceType DeviceType
        {
            get { return this._moDeviceType; }
        }

        /// <summary>
        /// Specifies if the device is a virtual devices.
        /// </summary>
        public bool IsVirtualDevice
        {
            get { return this._isVirtualDevice; }
        }

        /// <summary>
        /// Specifies if the device is an IOM device (see HW_DX_INTEGER_COUNT primitive blocks).
        /// </summary>
        public bool IsIOMDevice
        {
            get { return this._isIOMDevice; }
        }


        /// <summary>
        /// The null check returns the same field either way; the caller gets the live list, or null
        /// for a device from the two-argument constructor.
        /// </summary>
        public IList<IDisplayTemplate> LocaleDisplays
        {
            get
            {
                if (this._moLocaleDisplays != null)
                    return this._moLocaleDisplays;
                else
                    return null;
            }
        }

        public IList<IDisplayTemplate> RemoteDisplays
        {
            get
            {
                if (this._moRemoteDisplays != null)
                    return this._moRemoteDisplays;
                else
                    return null;
            }
        }

        public bool SupportsEvents
        {
            get
            {
                if (_moEventSettings == null)
                    return false;
                else return true;
            }
        }

        public bool SupportsTrends
        {
            get
            {
                if (_moTrendSettings == null)
                    return false;
                else return true;
            }
        }

        /// <summary>
        /// Local mode searches the local list, and every other mode searches the remote list. The
        /// first template whose name and firmware version both match exactly is returned; null
        /// means no match.
        /// </summary>
        public IDisplayTemplate GetDisplay(eFXDisplayMode mode, string name, string fwVersion)
        {
            IList<IDisplayTemplate> displayTemplates = null;
            IDisplayTemplate ret = null;
            if (mode == eFXDisplayMode.Local)
                displayTemplates = _moLocaleDisplays;
            else
                displayTemplates = _moRemoteDisplays;

            // The list is enumerated directly, so a device built with the two-argument
            // constructor, whose lists are null, cannot answer here.
            foreach (IDisplayTemplate display in displayTemplates)
            {
                if (display.Name == name && display.FWversion == fwVersion)
                {
                    ret = display; break;
                }
            }
            return ret;
        }

        /// <summary>
        /// The tag must upper-case to exactly MAXNUM, so a MaxNumForDisplay element is not taken
        /// for this count; with no settings or no such child the result is 0.
        /// </summary>
        public int MaxNumEvents
        {
            get
            {
                int max = 0;
                if (this._moEventSettings == null) return 0;
                foreach (XmlElement node in this._moEventSettings.ChildNodes)
                {
                    if (node.Name.ToUpper() == "MAXNUM")
                    {
                        max = int.Parse(node.InnerText);
                        break;
                    }
                }
                return max;
            }
        }

        public short MaxNumPermanentPoints
        {
            get { return this._mshMaxNumCP; }
        }

        public short MaxNumVolatilePoints
        {
            get { return this._mshMaxNumNV; }
        }

        /// <summary>
        /// The same MAXNUM lookup runs against the trend settings element, with the same 0 default
        /// and int.Parse failure on non-numeric text.
        /// </summary>
        public int MaxNumTrends
        {
            get
            {
                int max = 0;
                if (this._moTrendSettings == null) return 0;
                foreach (XmlElement node in this._moTrendSettings.ChildNodes)
                {
                    if (node.Name.ToUpper() == "MAXNUM")
                    {
                        max = int.Parse(node.InnerText);
                        break;
                    }
                }
                return max;
            }
        }

        public bool IsMaster
        {
            get
            {
                return this._mbIsMaster;
            }
        }

        /// <summary>
        /// Object identifiers are matched with a case-sensitive Contains, and a device with no
        /// objects list reports false rather than throwing.
        /// </summary>
        public bool SupportsGateway
        {
            get
            {
                return (this._moObjects != null && this._moObjects.Contains("O_GATEWAY_ID"));
            }
        }

        public bool SupportsXtXp
        {
            get
            {
                return (this._moObjects != null && this._moObjects.Contains("O_XT9100_ID"));
            }
        }

        public int MaxNumObjects
        {
            get { return this._mshMaxNumObjects; }
        }

        public IList<string> Objects
        {
            get
            {
                return this._moObjects;
            }
        }

        public ITypeInfoList SupportedSNVTs
        {
            get { return this._moSupportedSNVT; }
        }

        public int MaxSlaves
        {
            get { return this._MaxSlaves; }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> SupportedChannels
        {
            get { return this._SupportedChannels; }
        }

        /// <summary>
        /// The analog-input count is taken once, on the first read, from the channel list given at
        /// construction. It assumes that list is not null, since enumerating null throws.
        /// </summary>
        public int NumberOfAIChannels
        {
            get
            {
                if (this._nOfAIChannels == -1)
                {
                    this._nOfAIChannels = 0;

                    foreach (IChannel oChannel in this._SupportedChannels)
                    {
                        if (oChannel.ChannelType == eChannelType.Analog && oChannel.ChannelDirection == eChannelDirection.Input)
                            this._nOfAIChannels++;
                    }
                }

                return this._nOfAIChannels;
            }
        }

        /// <summary>
        /// This is the numIOMChannels constructor argument, kept as given; the XML-builder
        /// constructor passes 0.
        /// </summary>
        public int MaxNumberOfExternalIOChannels
        {
            get
            {
                return this._maxIOMChannels;
            }
        }

        /// <summary>
        /// This counts analog outputs with the same lazy caching as NumberOfAIChannels; channels
        /// whose type or direction is Unknown, Universal or UNKNOWN fall into none of the four
        /// counts.
        /// </summary>
        public int NumberOfAOChannels
        {
            get
            {
                if (this._nOfAOChannels == -1)
                {
                    this._nOfAOChannels = 0;

                    foreach (IChannel oChannel in this._SupportedChannels)
                    {
                        if (oChannel.ChannelType == eChannelType.Analog && oChannel.ChannelDirection == eChannelDirection.Output)
                            this._nOfAOChannels++;
                    }
                }

                return this._nOfAOChannels;
            }
        }

        /// <summary>
        /// This counts digital inputs once and caches the result.
        /// </summary>
        public int NumberOfDIChannels
        {
            get
            {
                if (this._nOfDIChannels == -1)
                {
                    this._nOfDIChannels = 0;

                    foreach (IChannel oChannel in this._SupportedChannels)
                    {
                        if (oChannel.ChannelType == eChannelType.Digital && oChannel.ChannelDirection == eChannelDirection.Input)
                            this._nOfDIChannels++;
                    }
                }

                return this._nOfDIChannels;
            }
        }

        /// <summary>
        /// This counts digital outputs once; later reads return the cached value.
        /// </summary>
        public int NumberOfDOChannels
        {
            get
            {
                if (this._nOfDOChannels == -1)
                {

                    this._nOfDOChannels = 0;

                    foreach (IChannel oChannel in this._SupportedChannels)
                    {
                        if (oChannel.ChannelType == eChannelType.Digital && oChannel.ChannelDirection == eChannelDirection.Output)
                            this._nOfDOChannels++;
                    }
                }
                return this._nOfDOChannels;
            }
        }

        /// <summary>
        /// This stays null until SetHwEnumTypeList has been called.
        /// </summary>
        public IEnumerable<IType> HardwareEnumTypeList {
            get {
                return this.m_oHwEnumTypeList;
            }
        }

        public ITrendsConfig TrendsConfiguration {
            get { 
                return this.m_oTrendsConfig;
            }
        }

        public IEventsConfig EventsConfiguration {
            get { 
                return this.m_oEventsConfig;
            }
        }
        #endregion

        #region IDevice Members

        /// <summary>
        /// Each supported profile resolves its network factory from FactoryRepository, creates a
        /// fresh configuration and lets it judge this device, so the answer lives in that
        /// configuration and not in this class.
        /// </summary>
        public bool IsProtocolSupported(eProtocolProfiles ProtocolProfile)
        {
            bool retVal = false;
            switch (ProtocolProfile) { 
                case eProtocolProfiles.N2Open:
                    IN2Factory factoryN2 = FactoryRepository.GetFactory<IN2Factory>();
                    IN2Configuration configN2 = factoryN2.CreateN2Configuration();
                    retVal = configN2.IsDeviceSupported(this);
                    break;
                case eProtocolProfiles.LonBACnet:
                    ILONFactory factoryLon = FactoryRepository.GetFactory<ILONFactory>();
                    ILONConfig configLon = factoryLon.CreateLonConfig();
                    retVal = configLon.IsDeviceSupported(this);
                    break;
                case eProtocolProfiles.BACnetIP:
                    IBACnetFactory factoryBACnet = FactoryRepository.GetFactory<IBACnetFactory>();
                    IBACnetConfig configBACnet = factoryBACnet.CreateBACnetConfig();
                    retVal = configBACnet.IsDeviceSupported(this);
                    break;
                default:
                    // Any profile value not listed above throws instead of returning false.
                    throw new NotImplementedException("Case not implemented.");
            }

            return retVal;
        }

        #endregion

        /// <summary>
        /// This replaces the hardware enum type list that HardwareEnumTypeList returns.
        /// </summary>
        internal void SetHwEnumTypeList(JALBERIO.Common.Types.VariableTypes oTypeList) {
            this.m_oHwEnumTypeList = oTypeList;

        }
    }
}
