/*
 * Holds the parts of one loaded application, which a loader sets one by one through the Load
 * methods and callers read through read-only properties. The profile, address book, services,
 * resources, firmware database, network structure and statistics start null until loaded. The
 * device applications, gateway list, graphic objects and continuations start as empty objects.
 * CDBFormat, Inputs, Outputs and AppElements are recomputed on every read from the loaded firmware
 * database, network profile and device applications. AddInternalObject links each device
 * application back to this application, and the template subclass adds revision, guid and
 * conditions through its own Load methods.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Conditions;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// The FX application the application factory creates: the root container of the device
    /// applications, whose interface points are the items of the network profile.
    /// </summary>
    public class FxApplication : IApplication, IContainerElement
    {
        #region Fields

        private IApplicationHeader m_oHeader;
        /// <summary>
        /// Created with the object, so CDBFormat, AppElements and AddInternalObject never meet a
        /// null collection, even before anything is loaded.
        /// </summary>
        private IDeviceApplications m_oDeviceApplications = new global::DeviceApplications();
        private INetworkProfile m_oNetworkProfile;
        private IAddressBook m_oAddressBook;
        private IServices m_oServices;
        private IHWResources m_oResources;
        private IFwDatabase m_oFwDatabase;
        private INetworkStructure m_oNetworkStructure;
        /// <summary>
        /// Starts empty, and LoadGatewayDevices keeps it from ever becoming null.
        /// </summary>
        private IList<IGatewayDevice> m_oGatewayDevices = new List<IGatewayDevice>();
        /// <summary>
        /// LoadGraphicObjects stores the caller's list itself, so later calls to AddGraphicObject
        /// and RemoveGraphicObject change that same list.
        /// </summary>
        private IList<IGraphicObject> m_oGraphicObjects = new List<IGraphicObject>();
        private IContinuations m_oContinuations = new JALBERIO.FX.Common.Drawing.Continuations();
        /// <summary>
        /// Stays null until the first read of Statistics builds one, unless LoadStatistics supplies
        /// one first.
        /// </summary>
        private IContainerElementStatistics m_oStatistics;
        private string m_strFileName;
        private string m_strKey = "";
        /// <summary>
        /// Copied from the header once, in the constructor; after that it is independent of the
        /// header, so LoadHeader leaves it unchanged.
        /// </summary>
        private string m_strDescription;

        #endregion

        public FxApplication(IApplicationHeader oHeader)
        {
            m_oHeader = oHeader;
            // A null header is accepted: Name and UserName then return null, and setting UserName
            // does nothing.
            if (oHeader != null)
            {
                m_strDescription = oHeader.Description;
            }
        }

        #region IApplication Members

        public string Name
        {
            get { return (m_oHeader != null) ? m_oHeader.Name : null; }
        }

        public IFwDatabase FwDatabase
        {
            get { return m_oFwDatabase; }
        }

        public IDeviceApplications DeviceApplications
        {
            get { return m_oDeviceApplications; }
        }

        public INetworkProfile NetworkProfile
        {
            get { return m_oNetworkProfile; }
        }

        public IAddressBook AddressBook
        {
            get { return m_oAddressBook; }
        }

        public IServices Services
        {
            get { return m_oServices; }
        }

        public IHWResources Resources
        {
            get { return m_oResources; }
        }

        /// <summary>
        /// The loaded firmware database gives the format; without one it follows the device
        /// applications: one controller is a stand-alone database, several a distributed one.
        /// </summary>
        public eCDBApplicationFormat CDBFormat
        {
            get
            {
                // A loaded firmware database wins even if the device applications suggest
                // otherwise. Without one, 0 device applications give Unknown, 1 gives Standalone
                // and 3 give Distributed.
                if (m_oFwDatabase != null)
                {
                    return m_oFwDatabase.DBFormat;
                }
                if (m_oDeviceApplications.Count == 0)
                {
                    return eCDBApplicationFormat.Unknown;
                }
                return (m_oDeviceApplications.Count == 1) ? eCDBApplicationFormat.Standalone : eCDBApplicationFormat.Distributed;
            }
        }

        public IApplicationHeader Header
        {
            get { return m_oHeader; }
        }

        public INetworkStructure NetworkStructure
        {
            get { return m_oNetworkStructure; }
        }

        /// <summary>
        /// No elements factory is attached to a loaded application.
        /// </summary>
        public IApplicationElementsFactory ApplicationElementFactory
        {
            get { return null; }
        }

        public string FileName
        {
            get { return m_strFileName; }
            set { m_strFileName = value; }
        }

        public IList<IGatewayDevice> GatewayDevices
        {
            get { return m_oGatewayDevices; }
        }

        public void LoadProfile(INetworkProfile NetProfile)
        {
            // Must run before AddInterfacePoint or RemoveInterfacePoint, because both call
            // straight into the profile.
            m_oNetworkProfile = NetProfile;
        }

        public void LoadHeader(IApplicationHeader header)
        {
            // Name follows the new header, but Description keeps the text copied from the
            // constructor's header.
            m_oHeader = header;
        }

        public void LoadAddressBook(IAddressBook oAddressBook)
        {
            m_oAddressBook = oAddressBook;
        }

        public void LoadHwResources(IHWResources oHwResources)
        {
            m_oResources = oHwResources;
        }

        public void LoadServices(IServices oServices)
        {
            m_oServices = oServices;
        }

        public void LoadFwDatabase(IFwDatabase oFwDatabase)
        {
            m_oFwDatabase = oFwDatabase;
        }

        public void LoadGatewayDevices(IList<IGatewayDevice> oGatewayDeviceList)
        {
            // A file without gateway section gives no list: the application keeps an empty one.
            m_oGatewayDevices = oGatewayDeviceList ?? new List<IGatewayDevice>();
        }

        public void LoadNetworkStructure(INetworkStructure oNetworkStructure)
        {
            m_oNetworkStructure = oNetworkStructure;
        }

        #endregion

        #region IApplicationElement Members

        public string UserName
        {
            get { return Name; }
            // Writes through to the header, so Name returns the new value afterwards; with no
            // header the value is dropped.
            set { if (m_oHeader != null) m_oHeader.Name = value; }
        }

        public string Description
        {
            get { return m_strDescription; }
            set { m_strDescription = value; }
        }

        public string Key
        {
            get { return m_strKey; }
            set { m_strKey = value; }
        }

        public string SwID
        {
            get { return null; }
        }

        /// <summary>
        /// The network items that feed the device applications: the volatile inputs and every
        /// permanent item.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> Inputs
        {
            get
            {
                // A new list is built on each read, so profile changes show on the next read, and
                // a missing profile gives an empty list. Example: volatile A (Input), B (Output)
                // and permanent P give Inputs [A, P] and Outputs [B].
                List<IApplicationItem> oInputs = new List<IApplicationItem>();
                if (m_oNetworkProfile != null)
                {
                    foreach (INetworkItem oItem in m_oNetworkProfile.VolatilesItems)
                    {
                        if (oItem.Direction == eDirection.Input) oInputs.Add(oItem);
                    }
                    foreach (INetworkItem oItem in m_oNetworkProfile.PermanentItems)
                    {
                        oInputs.Add(oItem);
                    }
                }
                return new ReadOnlyList<IApplicationItem>(oInputs);
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> Outputs
        {
            get
            {
                // Only volatile items can be outputs; permanent items count as inputs only, so
                // they never appear here.
                List<IApplicationItem> oOutputs = new List<IApplicationItem>();
                if (m_oNetworkProfile != null)
                {
                    foreach (INetworkItem oItem in m_oNetworkProfile.VolatilesItems)
                    {
                        if (oItem.Direction == eDirection.Output) oOutputs.Add(oItem);
                    }
                }
                return new ReadOnlyList<IApplicationItem>(oOutputs);
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> Attributes
        {
            // Always a new, empty list.
            get { return new ReadOnlyList<IApplicationItem>(new List<IApplicationItem>()); }
        }

        /// <summary>
        /// The application is the root: it has no container.
        /// </summary>
        public IContainerElement Container
        {
            get { return null; }
            // The assignment is ignored, so Container stays null for this root element.
            set { }
        }

        #endregion

        #region IContainerElement Members

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationElement> AppElements
        {
            get
            {
                List<IApplicationElement> oElements = new List<IApplicationElement>();
                // Each device application is cast to IApplicationElement; one that does not
                // implement it throws InvalidCastException.
                foreach (IDeviceApplication oDeviceApp in m_oDeviceApplications)
                {
                    oElements.Add((IApplicationElement)oDeviceApp);
                }
                return new ReadOnlyList<IApplicationElement>(oElements);
            }
        }

        public IList<IGraphicObject> GraphicElements
        {
            get { return m_oGraphicObjects; }
        }

        public IContinuations Continuations
        {
            get { return m_oContinuations; }
        }

        public void AddGraphicObject(IGraphicObject obj)
        {
            m_oGraphicObjects.Add(obj);
        }

        public void RemoveGraphicObject(IGraphicObject obj)
        {
            m_oGraphicObjects.Remove(obj);
        }

        public void AddInternalObject(IApplicationElement obj)
        {
            // Throws InvalidCastException if obj is not an IDeviceApplication. SetApplication runs
            // before the add, so the device application already refers to this container once it
            // is in the collection.
            IDeviceApplication oDeviceApp = (IDeviceApplication)obj;
            oDeviceApp.SetApplication(this);
            m_oDeviceApplications.Add(oDeviceApp);
        }

        public void RemoveInternalObject(IApplicationElement obj)
        {
            // The application reference set by AddInternalObject is not cleared here.
            m_oDeviceApplications.Remove((IDeviceApplication)obj);
        }

        public void AddInterfacePoint(IApplicationItem item)
        {
            // Interface points live in the network profile, so LoadProfile must have run, and the
            // item must be an INetworkItem.
            m_oNetworkProfile.AddItem((INetworkItem)item);
        }

        public void RemoveInterfacePoint(IApplicationItem item)
        {
            m_oNetworkProfile.RemoveItem((INetworkItem)item);
        }

        public void LoadContinuations(IContinuations oContinuations)
        {
            m_oContinuations = oContinuations;
        }

        public void LoadGraphicObjects(IList<IGraphicObject> oGraphicObjectList)
        {
            m_oGraphicObjects = oGraphicObjectList;
        }

        public IContainerElementStatistics Statistics
        {
            get
            {
                // Built lazily from this container on first read and cached afterwards.
                if (m_oStatistics == null)
                {
                    m_oStatistics = new JALBERIO.FX.Common.ContainerElementStatistics(this);
                }
                return m_oStatistics;
            }
        }

        public void LoadStatistics(IContainerElementStatistics oStatistics)
        {
            // Replaces any statistics already built; loading null makes the next read of
            // Statistics build a new one.
            m_oStatistics = oStatistics;
        }

        #endregion
    }

    /// <summary>
    /// An application loaded from a template (.apx): the application plus the template's
    /// revision, guid and conditions.
    /// </summary>
    public class FxApplicationTemplate : FxApplication, IApplicationTemplate
    {
        /// <summary>
        /// Guid, Revision and Conditions stay null until LoadTemplateInfo and LoadConditions are
        /// called.
        /// </summary>
        private string m_strGuid;
        private string m_strRevision;
        private IConditionContainer m_oConditions;

        public FxApplicationTemplate(IApplicationHeader oHeader) : base(oHeader)
        {
        }

        public string Guid
        {
            get { return m_strGuid; }
        }

        public string Revision
        {
            get { return m_strRevision; }
        }

        public IConditionContainer Conditions
        {
            get { return m_oConditions; }
        }

        public void LoadConditions(IConditionContainer c)
        {
            m_oConditions = c;
        }

        public void LoadTemplateInfo(string revision, string guid)
        {
            // The revision comes first and the guid second, so swapping the arguments swaps the
            // two properties.
            m_strRevision = revision;
            m_strGuid = guid;
        }
    }
}
