using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Trends;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.FX.Applications.Ports;

using JALBERIO.FX.Common;
using JALBERIO.Utilities.Drawing;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Applications
{
    /// <summary>
    /// Serializable so a device application can be persisted; the device factory and statistics
    /// fields are NonSerialized and come back null after deserialization.
    /// </summary>
    [Serializable]
    public class DeviceApplication : BaseApplication, IDeviceApplication, IContainerElement, ICanvasElement, JALBERIO.Common.ICollectableElement
    {
        #region Definitions

        public const short START_EXEC_ORDER = 0;

        /// <summary>
        /// Orders device items by PositionIndex. It casts both arguments to IDeviceItem, so every
        /// item sorted with it must be a device item or the cast throws InvalidCastException.
        /// </summary>
        private class DeviceItemPositionComparer : IComparer<IApplicationItem>
        {
            public int Compare(IApplicationItem x, IApplicationItem y)
            {
                IDeviceItem a = (IDeviceItem)x;
                IDeviceItem b = (IDeviceItem)y;
               
                // Subtraction gives the sign of the order; it assumes position indexes stay small
                // enough that the difference cannot overflow int.
                return a.PositionIndex - b.PositionIndex;
            }
        }

        #endregion
        #region Fields (13) 

        private string m_strName;
        private string m_strKey;
        private string m_oldKey;
        private IProfile<IDeviceItem> m_oDeviceProfile;
        private IList<IEvent> m_oEvents;
        private ITrendContainer m_oTrends;
        private Ports.Ports m_oPorts = null;
        private IAppObjects m_oAppObjects;
        private int m_N2Address;
        private string m_strUserName;
        private string m_strDescription;
        private GraphicPoint m_Location;
        private IList<IGraphicObject> m_oGraphicObjectList;
        private IContinuations m_Continuations;
        private IDisplays m_Displays;
        private IApplication m_oApplication;
        private CloneByRefWrapper<IDevice> m_oDeviceWrapper = new CloneByRefWrapper<IDevice>();

        int m_PositionIndex;
        int m_ContainerIndex;
        private List<IIOMDevice> m_IOMList;

        /// <summary>
        /// Set only by pInitialize, so it stays null on an instance made by the copy constructor or
        /// by deserialization.
        /// </summary>
        [NonSerialized]private IDeviceFactory m_oDeviceFactory;
        [NonSerialized]private IContainerElementStatistics m_oStatistics;

        #endregion Fields 

        #region Constructors (2) 
        /// <summary>
        /// Creates an instance of the object
        /// </summary>
        /// <exception cref="NullReferenceException">The device could not be constructed</exception>
        /// <param name="strKey"></param>
        /// <param name="strUserName"></param>
        /// <param name="strDescription"></param>
        /// <param name="oDevice"></param>
        public DeviceApplication(string strKey, string strUserName
                                , string strDescription, IDevice oDevice)            
        {
            m_strKey = strKey;
            m_strName = oDevice.Name;

            m_strUserName = strUserName;
            m_strDescription = strDescription;
            m_IOMList = new List<IIOMDevice>();
            // Runs last so the device wrapper, profile, objects, graphics, continuations,
            // displays, events and ports all exist before the instance is used. oDevice.Name was
            // already read above, so a null device throws before this point.
            pInitialize(oDevice);
            
        }

        /// <summary>
        /// Creates the application of a device read from an application file; the builders set
        /// the key afterwards with SetKey.
        /// </summary>
        public DeviceApplication(IDevice oDevice)
            : this(null, null, null, oDevice)
        {
        }

        /// <summary>
        /// Creates the application of a device read from an application file, under the given name.
        /// </summary>
        public DeviceApplication(IDevice oDevice, string strName)
            : this(oDevice)
        {
            m_strName = strName;
        }

        /// <summary>
        /// Copy ctor
        /// </summary>
        /// <param name="oDevApp"></param>
        public DeviceApplication(DeviceApplication oDevApp)
        {
            m_strName = oDevApp.m_strName;
            m_strKey = oDevApp.m_strKey;
            m_oldKey = oDevApp.m_oldKey;
            // The device is shared by reference with the source through the wrapper, not cloned.
            m_oDeviceWrapper.Object = oDevApp.Device;
            // Statistics are shared with the source rather than rebuilt; the copy's statistics
            // object is the same instance.
            m_oStatistics = oDevApp.m_oStatistics;

            m_oDeviceProfile = CloningUtility.Clone(oDevApp.m_oDeviceProfile);
            m_oEvents = CloningUtility.Clone(oDevApp.m_oEvents);
            m_oTrends = CloningUtility.Clone(oDevApp.m_oTrends);
            m_oPorts = CloningUtility.Clone(oDevApp.m_oPorts);
            m_oAppObjects = CloningUtility.Clone(oDevApp.m_oAppObjects);
            m_N2Address = oDevApp.m_N2Address;
            m_Location = oDevApp.m_Location;
            m_PositionIndex = oDevApp.m_PositionIndex;
            m_ContainerIndex = oDevApp.m_ContainerIndex;
            m_IOMList = new List<IIOMDevice>(oDevApp.m_IOMList);
            m_strUserName = oDevApp.m_strUserName;
            m_strDescription = oDevApp.m_strDescription;
            m_oGraphicObjectList = CloningUtility.Clone(oDevApp.m_oGraphicObjectList);
            m_Continuations = CloningUtility.Clone(oDevApp.m_Continuations);
            // The cast requires the source displays to be a DisplaysContainer; any other IDisplays
            // implementation throws InvalidCastException here.
            m_Displays = (IDisplays)((DisplaysContainer)oDevApp.m_Displays).Clone();
            // The parent application is shared, not cloned, so the copy reports the same parent as
            // the source.
            m_oApplication = oDevApp.m_oApplication;
        }

        #endregion Constructors 

        #region Properties (17) 
        public Ports.Ports Ports
        {
            get
            {
                // Created lazily because deserialized or copied instances can arrive with a null
                // port list.
                if (m_oPorts == null) m_oPorts = new Ports.Ports();
                return m_oPorts;
            }
        }
        /// <summary>
        /// Loads the Graphic objects list
        /// </summary>
        /// <param name="oGraphicObjectList"></param>
        public void LoadGraphicObjects(IList<IGraphicObject> oGraphicObjectList)
        {
            m_oGraphicObjectList = oGraphicObjectList;
        }

        /// <summary>
        /// Gets the continuations
        /// </summary>
        public IContinuations Continuations
        {
            get { return m_Continuations; }
        }

        /// <summary>
        /// Returns the attributes Items
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> Attributes
        {
            // Unlike Inputs and Outputs, this does not check for a null profile, so it throws when
            // no profile is loaded.
            get { return new ReadOnlyList<IApplicationItem>(m_oDeviceProfile.Attributes); }
        }

        /// <summary>
        /// Gets the collection of input types
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> Inputs
        {
            get
            {
                List<IApplicationItem> oInputs = new List<IApplicationItem>();
                if (m_oDeviceProfile != null)
                {
                    // Inputs are the volatile items whose direction is Input plus every permanent
                    // item, whatever its direction. The result is sorted by position index.
                    foreach (IApplicationItem oItem in m_oDeviceProfile.VolatilesItems)
                    {
                        if (oItem.Direction == eDirection.Input) oInputs.Add(oItem);
                    }

                    foreach (IApplicationItem oItem in m_oDeviceProfile.PermanentItems)
                    {
                        oInputs.Add(oItem);
                    }
                }

                // Sorting casts each item to IDeviceItem, so profile items must implement it. With
                // no profile the list is empty.
                oInputs.Sort(new DeviceItemPositionComparer());

                return new ReadOnlyList<IApplicationItem>(oInputs);
            }
        }

        /// <summary>
        /// Gets the collection of output types
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> Outputs
        {
            get
            {
                List<IApplicationItem> oOutputs = new List<IApplicationItem>();
                if (m_oDeviceProfile != null)
                {
                    foreach (IApplicationItem oItem in m_oDeviceProfile.VolatilesItems)
                    {
                        if (oItem.Direction == eDirection.Output) oOutputs.Add(oItem);
                    }
                }

                oOutputs.Sort(new DeviceItemPositionComparer());

                return new ReadOnlyList<IApplicationItem>(oOutputs);
            }
        }

        /// <summary>
        /// Gets and sets the User Name
        /// </summary>
        public string UserName
        {
            get { return m_strUserName; }
            set { m_strUserName = value; }
        }

        /// <summary>
        /// Gets the application objects collections
        /// </summary>
        public IAppObjects AppObjects
        {
            get { return m_oAppObjects; }
        }


        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationElement> AppElements
        {
            get { return new ReadOnlyList<IApplicationElement>(m_oAppObjects); }            
        }

        /// <summary>
        /// Adds a new Interface point
        /// </summary>
        /// <param name="item"></param>
        public void AddInterfacePoint(IApplicationItem item)
        {
            // Attributes go to the profile's attribute list and must implement IMacroAttribute;
            // every other category must implement IDeviceItem, or the cast throws.
            if (item.ItemCategory == eItemCategory.Attribute)
            {
                m_oDeviceProfile.AddAttribute((IMacroAttribute)item);
            }
            else
            {
                m_oDeviceProfile.AddItem((IDeviceItem)item);
            }
        }

        /// <summary>
        /// Removes the specified item
        /// </summary>
        /// <param name="item">The item to remove</param>
        public void RemoveInterfacePoint(IApplicationItem item)
        {
            if (item.ItemCategory == eItemCategory.Attribute)
            {
                m_oDeviceProfile.RemoveAttribute((IMacroAttribute)item);
            }
            else
            {
                m_oDeviceProfile.RemoveItem((IDeviceItem)item);
            }
        }


        /// <summary>
        /// Removes And Internal object
        /// </summary>
        /// <param name="obj">The internal object to remove</param>
        public void RemoveInternalObject(IApplicationElement obj)
        {
            m_oAppObjects.Remove((IAppObject)obj);
        }

        /// <summary>
        /// Adds a new internal object
        /// </summary>
        /// <param name="obj"></param>
        public void AddInternalObject(IApplicationElement obj)
        {
            m_oAppObjects.Add((IAppObject)obj);
            // The object's container is set to this device application so it can resolve its
            // parent; RemoveInternalObject does not clear it.
            obj.Container = this;
        }

        /// <summary>
        /// Returns the Device application as the Container Element
        /// </summary>
        public IContainerElement Container
        {
            get { return m_oApplication as IContainerElement; }
            // The setter ignores its value; the container is always derived from the parent
            // application.
            set { }//do nothing
        }

        /// <summary>
        /// Adds a Graphic element
        /// </summary>
        /// <param name="obj"></param>
        public void AddGraphicObject(IGraphicObject obj)
        {
            m_oGraphicObjectList.Add(obj);
        }
        /// <summary>
        /// Gets the graphic Elements
        /// </summary>
        public IList<IGraphicObject> GraphicElements
        {
            get { return m_oGraphicObjectList; }
        }

        /// <summary>
        /// Removes the specified Graphic element
        /// </summary>
        /// <param name="obj"></param>
        public void RemoveGraphicObject(IGraphicObject obj)
        {
            m_oGraphicObjectList.Remove(obj);
        }


        public string SwID
        {
            get { return null; }
        }

        /// <summary>
        /// Loads the continuations of the application.
        /// </summary>
        /// <param name="oContinuations"></param>
        public void LoadContinuations(IContinuations oContinuations)
        {
            m_Continuations = oContinuations;
        }

        public void LoadStatistics(IContainerElementStatistics oStatistics)
        {
            m_oStatistics = oStatistics;
        }

        public IContainerElementStatistics Statistics
        {
            get
            {
                if (m_oStatistics == null)
                {
                    // Created lazily for instances whose statistics were never loaded, such as
                    // deserialized ones.
                    m_oStatistics = new Common.ContainerElementStatistics(this);
                }
                return m_oStatistics;
            }
        }

        /// <summary>
        /// Gets and sets the application location.
        /// </summary>
        public GraphicPoint Location
        {
            get { return m_Location; }
            set { m_Location = value; }
        }

        /// <summary>
        /// Initializes the device application according to the input device.
        /// </summary>
        /// <param name="oDevice">The physical device associated with the virtual device.</param>
        private void pInitialize(IDevice oDevice)
        {
            m_oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
            IProfileFactory oProfileFactory = FactoryRepository.GetFactory<IProfileFactory>();
            IObjectFactory oObjectFactory = FactoryRepository.GetFactory<IObjectFactory>();

            m_oDeviceWrapper.Object = oDevice;
            m_oDeviceProfile = oProfileFactory.CreateDeviceProfile();
            m_oAppObjects = oObjectFactory.CreateAppObjects();
            m_oGraphicObjectList = new List<IGraphicObject>();
            m_Continuations = new Common.Drawing.Continuations();
            m_Displays = new DisplaysContainer();
            m_oEvents = new List<IEvent>();
            m_oPorts = new Ports.Ports();
        }

        /// <summary>
        /// Resets the application children keys when the parent key changes. 
        /// <remarks>This functionality is needed to keep this feature consistent.</remarks>
        /// <remarks>In serialized files this functionality is resolved right after the XML deserialization process is finished.</remarks>
        /// </summary>
        private void pResetInnerKeys()
        {
            // Runs only after the key has changed at least once. Each child key is assumed to
            // start with the old key: the old prefix is cut off and the new key is put in front.
            // Example: old key "D1", new key "D12", child "D1.AI3" becomes "D12.AI3". A child key
            // shorter than the old key makes Substring throw ArgumentOutOfRangeException.
            if (!String.IsNullOrEmpty(m_oldKey))
            {
                int idx = m_oldKey.Length;
                foreach (IDeviceItem oDItem in m_oDeviceProfile.VolatilesItems)
                {
                    oDItem.Key = m_strKey + oDItem.Key.Substring(idx);
                }

                foreach (IDeviceItem oDItem in m_oDeviceProfile.PermanentItems)
                {
                    oDItem.Key = m_strKey + oDItem.Key.Substring(idx);
                }

                // Internal objects are renamed too, recursing into macro objects so nested keys
                // keep the same prefix.
                pResetInnerObjectKeys(idx, m_oAppObjects);
            }
        }

        /// <summary>
        /// Renames depth-first through macro objects. Every key at every depth must be at least
        /// oldKeyLen characters long. A null collection is skipped.
        /// </summary>
        private void pResetInnerObjectKeys(int oldKeyLen, IEnumerable<IAppObject> appObjects)
        {
            if (appObjects != null)
            {
                foreach (IAppObject oAppObject in appObjects)
                {
                    oAppObject.Key = m_strKey + oAppObject.Key.Substring(oldKeyLen);
                    if (oAppObject is IMacroObject)
                    {
                        pResetInnerObjectKeys(oldKeyLen, ((IMacroObject)oAppObject).AppObjects);
                    }
                }
            }
        }

        public int PositionIndex
        {
            get { return m_PositionIndex; }
            set { m_PositionIndex = value; }
        }

        public int ContainerIndex
        {
            get { return m_ContainerIndex; }
            set { m_ContainerIndex = value; }
        }

        #endregion Properties 

        #region Methods (1) 

        /// <summary>
        /// Uses the copy constructor: profile, events, trends, ports, objects, graphics and
        /// continuations are deep-cloned, while the device, statistics and parent application are
        /// shared.
        /// </summary>
        public object Clone()
        {
            return new DeviceApplication(this);
        }

        public IList<IIOMDevice> IOMs
        {
            get { return m_IOMList ; }
        }
        #endregion Methods 
        #region IDeviceApplication Members

        public string Key
        {
            get { return m_strKey; }
            // The old key is saved before the new one is stored because pResetInnerKeys needs both
            // the old prefix length and the new prefix. Setting the same value again still
            // rewrites each child key with an identical prefix.
            set
            {
                m_oldKey = m_strKey;
                m_strKey = value;
                pResetInnerKeys();
            }
        }

        public string Name
        {
            get { return m_strName; }
        }

        public string Description
        {
            get { return m_strDescription; }
            set { m_strDescription = value; }
        }

        public IApplication Application
        {
            get { return m_oApplication; }
        }

        public IProfile<IDeviceItem> Profile
        {
            get { return m_oDeviceProfile; }
        }

        /// <summary>
        /// Gets the device
        /// </summary>
        public IDevice Device
        {
            get { return m_oDeviceWrapper.Object; }
            set { m_oDeviceWrapper.Object = value; }
        }

        public int N2Address
        {
            get { return m_N2Address; }
            set { m_N2Address = value; }
        }

        public IDisplays Displays
        {
            get { return m_Displays; }
        }

        /// <summary>
        /// Retrieves the current device application events
        /// </summary>
        public IList<IEvent> Events
        {
            get { return m_oEvents; }
        }

        /// <summary>
        /// Gets the trend container object
        /// </summary>
        public ITrendContainer TrendContainer
        {
            get
            {
                // Created lazily through the trend factory when no trend container was loaded.
                if (m_oTrends == null)
                {
                    ITrendFactory oTrendFactory = FactoryRepository.GetFactory<ITrendFactory>();
                    m_oTrends = oTrendFactory.CreateTrendContainer();
                }
                return m_oTrends;
            }
        }

        /// <summary>
        /// Sets the key of a newly built application, before its objects and profile are loaded.
        /// </summary>
        public void SetKey(string strKey)
        {
            m_strKey = strKey;
        }

        /// <summary>
        /// Sets the name the user gave the application.
        /// </summary>
        public void SetName(string strName)
        {
            m_strUserName = strName;
        }

        /// <summary>
        /// Loads the application objects read from an application file.
        /// </summary>
        public void LoadObjects(IAppObjects oAppObjects)
        {
            LoadAppObjects(oAppObjects);
        }

        /// <summary>
        /// Loads a list of application objects in the application
        /// </summary>
        /// <param name="oAppObjects"></param>
        public void LoadAppObjects(IAppObjects oAppObjects) { m_oAppObjects = oAppObjects; }

        /// <summary>
        /// Loads a trend container in the application
        /// </summary>
        /// <param name="oTrendContainer"></param>
        public void LoadTrends(ITrendContainer oTrendContainer) { m_oTrends = oTrendContainer; }

        /// <summary>
        /// Loads a device profile
        /// </summary>
        /// <param name="Profile"></param>
        public void LoadProfile(IProfile<IDeviceItem> Profile) { m_oDeviceProfile = Profile; }

        /// <summary>
        /// Loads a list of events
        /// </summary>
        /// <param name="events"></param>
        public void LoadEvents(IList<IEvent> events) { m_oEvents = events; }

        /// <summary>
        /// Sets the parent application 
        /// </summary>
        /// <param name="oApplication"></param>
        public void SetApplication(IApplication oApplication)
        {
            // Container is derived from this value, so it stays null until the parent is set.
            m_oApplication = oApplication;
        }
        #endregion        
    }
}
