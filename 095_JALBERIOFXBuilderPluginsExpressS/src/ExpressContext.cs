using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.XPath;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.ConfiguarableMethod;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Common;
using JALBERIO.FX.Applications.Data;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Application.Data;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.Common.Conditions;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// Manages the contexts of express plug-in, can be considered incapculation of express application.
    /// </summary>
    public class ExpressContext
    {
        private static List<DeviceIOMCouple> m_DevList = new List<DeviceIOMCouple>();

        /// <summary>
        /// Initial values pushed in the wizrad out of user choice.
        /// </summary>
        public class ContextInitialValues
        {
            private const string K_DISPLAY_LOCAL = "None";
            private const string K_DISPLAY_REMOTE = "MUI_V3";
            private const eProtocolProfiles K_PROTOCOL = eProtocolProfiles.N2Open;
            
            private string m_DisplayLocal;
            private string m_DisplayRemote;
            private eProtocolProfiles m_Protocol;

            /// <summary>
            /// Constructor.
            /// </summary>
            public ContextInitialValues()
            {
                m_DisplayLocal = K_DISPLAY_LOCAL;
                m_DisplayRemote = K_DISPLAY_REMOTE;
                m_Protocol = K_PROTOCOL;
            }

            /// <summary>
            /// Returns the requested local display, or empty string if requesting it twice.
            /// </summary>
            /// <returns></returns>
            public string PopLocalDisplay()
            {
                // Each value is handed out once; later calls get an empty string, so callers can
                // tell whether the default was already applied.
                string sLocalDisplay = m_DisplayLocal;
                m_DisplayLocal = "";
                return sLocalDisplay;
            }

            /// <summary>
            /// Returns the requested remote display, or empty string if requesting it twice.
            /// </summary>
            /// <returns></returns>
            public string PopRemoteDisplay()
            {
                string sRemoteDisplay = m_DisplayRemote;
                m_DisplayRemote = "";
                return sRemoteDisplay;
            }

            /// <summary>
            /// Returns the requested protocol, or none value if requesting it twice.
            /// </summary>
            /// <returns></returns>
            public eProtocolProfiles PopProtocol()
            {
                eProtocolProfiles enProtocol = m_Protocol;
                // After the first pop the protocol reads as None.
                m_Protocol = eProtocolProfiles.None;
                return enProtocol;
            }
        }

        private ContextInitialValues m_InitialValues;

        private string m_OriginalApxXml;

        // Local contextes
        private IContextActionView              m_ContextView;

        // Objects contexts
        private IApplicationTemplate            m_ApplicationTemplate;

        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple>  m_PlatformIOM_DeviceCouples;
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple>  m_ApprovedDevices;
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExclusionInfo>   m_RejectedDevices;

        private HwObjectsContainer              m_hwObjectContainer;

        private DeviceIOMCouple                 m_SelectedDeviceIOM;

        private string                          m_selectedLocalDisplay;
        private string                          m_selectedRemoteDisplay;
        private eProtocolProfiles               m_selectedProtocol;

        private IWorkflowResult                 m_WorkflowResult;

        private string                          m_CandidateFileName;
        private string                          m_CandidateDestinationPath;

        private IExternalDeviceRepository       m_extDevRepository;

        private List<Distillers.DistillingMessages> m_DistillMessages;

        /// <summary>
        /// Structure holding predifined IOM models.
        /// </summary>
        public struct IOMObjectsTemplates
        {
            /// <summary>
            /// IomAI.
            /// </summary>
            public IAppObject IomAI;
            /// <summary>
            /// IomAO.
            /// </summary>
            public IAppObject IomAO;
            /// <summary>
            /// IomDI.
            /// </summary>
            public IAppObject IomDI;
            /// <summary>
            /// IomDO.
            /// </summary>
            public IAppObject IomDO;
        }

        private IOMObjectsTemplates m_IomObjectsTemplates;

        private eMeasureSystem m_CurrentUomSystem;

        // Backup for restore on verify.
        private string                          m_SavedApplication;

        private ChannelsDeployer.Memento        m_ChannelMemento;


        private Dictionary<System.Type, object> m_StoredElements;

        /// <summary>
        /// Hack for taking track of Virtual Device.
        /// Equivalent to a static member but this way it's possible
        /// to feed UI combo with choosable IOMDevice/IOM combinations starting
        /// from this virtual device always available in backoffice repository.
        /// </summary>
        private DeviceIOMCouple                 m_PlatformGenericDevice;

        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkItem>     m_OriginalPermanentItems;

        private IConditionContainer             m_OriginalConditions;

        // Map for mapping new synthed keys with their respectives original names.
        private Dictionary<string, short> m_originalMappingChannel;

        private static ExpressContext           m_CurrentInstance;

        /// <summary>
        /// It return the singleton.
        /// </summary>
        /// <returns></returns>
        public static ExpressContext GetInstance()
        {
            // Lazy creation with no locking; intended for the UI thread.
            if ( m_CurrentInstance == null )
            {
                m_CurrentInstance = new ExpressContext();
            }

            return m_CurrentInstance;
        }

        /// <summary>
        /// Default constructor.
        /// </summary>
        private ExpressContext()
        {
            // The static m_DevList is filled here, once per singleton; Initialize wraps the same
            // list rather than copying it, so Platform_IOM_Device_Couples reflects it.
            FXPlatform fxp = FXPlatform.GetInstance();
            m_extDevRepository = fxp.ExternalDeviceRepository;

            DeviceIOMCouple dc = null;
            foreach ( IDevice device in fxp.SupportedFXDevices )
            {
                // Every supported device gets a couple with no IOM first, followed by its IOM
                // combinations.
                dc = new DeviceIOMCouple(device, null);
                if ( device.IsVirtualDevice )
                {
                    // If several devices are virtual, the last one wins.
                    m_PlatformGenericDevice = dc;
                }

                m_DevList.Add(dc);
                pAddIOMCobinations(m_DevList, device, fxp.SupportedIOM);
            }
        }

        /// <summary>
        /// Initializa the express context in according with view and server contextes.
        /// </summary>
        /// <param name="oView"></param>
        /// <param name="outputPath"></param>
        public void Initialize(IContextActionView oView, string outputPath)
        {
            m_InitialValues = new ContextInitialValues();
            m_ContextView = oView;
            m_CandidateDestinationPath = outputPath;
            // Initialize resets stored elements and messages but keeps the static device list
            // built by the constructor.
            m_StoredElements = new Dictionary<System.Type, object>();

            m_DistillMessages = new List<Distillers.DistillingMessages>();

            m_PlatformIOM_DeviceCouples = new ReadOnlyList<DeviceIOMCouple>(m_DevList);
            m_WorkflowResult = new CancelWorkflowResult();
        }

        /// <summary>
        /// Expose the initial values as read property.
        /// </summary>
        public ContextInitialValues InitialValues
        {
            get 
            { 
                return m_InitialValues; 
            }
        }

        /// <summary>
        /// Exposure of original conditions for detecting changings.
        /// </summary>
        public IConditionContainer OriginalConditions
        {
            get
            {
                return m_OriginalConditions;
            }
        }
        
        /// <summary>
        /// Exposure of original permanent items cllection for detecting changings.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkItem> OriginalPermanentItems
        {
            get
            {
                return m_OriginalPermanentItems;
            }
        }

        /// <summary>
        /// Exposure of generic device couple as read only property.
        /// </summary>
        public DeviceIOMCouple PlatformGenericDevice
        {
            get
            {
                return m_PlatformGenericDevice;
            }
        }
        
        /// <summary>
        /// Exposes the current unit of measure system.
        /// </summary>
        public JALBERIO.Common.UoM.eMeasureSystem CurrentUomSystem
        {
            get
            {
                return m_CurrentUomSystem;
            }
        }
        
        /// <summary>
        /// Pushes distiller messages.
        /// Actually implemented for distillers.
        /// </summary>
        /// <param name="oMessages"></param>
        public void PushMessages(object oMessages)
        {
            if (oMessages is JALBERIO.FXBuilder.Plugins.Express.Server.Distillers.DistillingMessages)
            {
                m_DistillMessages.Add((oMessages as JALBERIO.FXBuilder.Plugins.Express.Server.Distillers.DistillingMessages));
            }
        }

        /// <summary>
        /// Pops distiller messages.
        /// Actually implemented for distillers.
        /// </summary>
        /// <param name="oMessages"></param>
        public void PopMessages(object oMessages)
        {
            if (oMessages is Distillers.DistillingMessages)
            {
                m_DistillMessages.Remove((oMessages as Distillers.DistillingMessages));
            }
        }

        /// <summary>
        /// Returns the external device it looks for.
        /// Searchs for a proper device with specific external device FIrmware id and channel direction.
        /// </summary>
        /// <param name="chDir"></param>
        /// <param name="fwId"></param>
        /// <returns></returns>
        public IExternalDeviceType GetAnalogExternalDevice(eChannelDirection chDir, int fwId)
        {
            IExternalDeviceType retDevice = null;

            // No break, so if several repository types match, the last one is returned; null when
            // none match.
            foreach (IExternalDeviceType extD in m_extDevRepository.ExternalDeviceTypes)
            {
                if (extD.MappedChannelInfo.Type == eChannelType.Analog && extD.MappedChannelInfo.Direction == chDir)
                {
                    // Assumes every analog type implements IAnalogExternalDeviceType; otherwise
                    // analogExt is null and the next line throws.
                    IAnalogExternalDeviceType analogExt = extD as IAnalogExternalDeviceType;
                    if (analogExt.FwId == fwId)
                    {
                        retDevice = analogExt;
                    }
                }
            }

            return retDevice;
        }

        /// <summary>
        /// Set the network item indexes in order to create a correct binary config.
        /// </summary>
        public void SetNetworkItemsIndexes()
        {
            // Volatile and permanent items are numbered separately, each from zero in collection
            // order. A short counter wraps past 32767 items.
            short n = 0;
            foreach (IApplicationItem item in m_ApplicationTemplate.NetworkProfile.VolatilesItems)
            {
                item.ExportIndex = n++;
            }

            n = 0;
            foreach (IApplicationItem item in m_ApplicationTemplate.NetworkProfile.PermanentItems)
            {
                item.ExportIndex = n++;
            }
        }

        #region Context public members

        /// <summary>
        /// Exposes WorkflowResult.
        /// </summary>
        public IWorkflowResult WorkflowResult
        {
            get
            {
                return m_WorkflowResult;
            }
            set
            {
                m_WorkflowResult = value;
            }
        }

        /// <summary>
        /// Exposes the application template as read/write property.
        /// </summary>
        public JALBERIO.Common.Application.IApplicationTemplate ApplicationTemplate
        {
            get
            {
                return m_ApplicationTemplate;
            }
            set
            {
                // Setting a template resets the original channel mapping and the hardware object
                // container, and pushes m_CurrentUomSystem into the new template, so the unit
                // system must be set before assignment.
                m_ApplicationTemplate = value;
                m_originalMappingChannel = new Dictionary<string, short>();
                m_hwObjectContainer = new HwObjectsContainer(this);
                
                string strFileName = m_ApplicationTemplate.FileName;
                string sDevice = m_ApplicationTemplate.Header.Device;
                m_CandidateFileName = System.IO.Path.GetFileNameWithoutExtension(strFileName);

                ResetUomSystem();
            }
        }

        /// <summary>
        /// Resets the hardware objects.
        /// </summary>
        public void RefreshHwObjects()
        {
            m_hwObjectContainer = new HwObjectsContainer(this);
        }
        
        /// <summary>
        /// Exposes the selected deviceIOM couple as read/write property.
        /// </summary>
        public DeviceIOMCouple SelectedDeviceIOM
        {
            get
            {
                return m_SelectedDeviceIOM;
            }
            set
            {
                m_SelectedDeviceIOM = value;
            }
        }
        
        /// <summary>
        /// Exposes the selected local display as read/write property.
        /// </summary>
        public string SelectedLocalDisplay
        {
            get
            {
                return m_selectedLocalDisplay;
            }
            set
            {
                m_selectedLocalDisplay = value;
            }
        }

        /// <summary>
        /// Exposes the selected remote display as read/write property.
        /// </summary>
        public string SelectedRemoteDisplay
        {
            get
            {
                return m_selectedRemoteDisplay;
            }
            set
            {
                m_selectedRemoteDisplay = value;
            }
        }

        /// <summary>
        /// Exposes the selected protocol as read/write property.
        /// </summary>
        public eProtocolProfiles SelectedProtocol
        {
            get
            {
                return m_selectedProtocol;
            }
            set
            {
                m_selectedProtocol = value;
            }
        }

        /// <summary>
        /// Exposes the selected HW object container.
        /// </summary>
        public HwObjectsContainer HwObjectContainer
        {
            get
            {
                return m_hwObjectContainer;
            }
        }

        /// <summary>
        /// Exposes the IOM capables models with Virtual Device as a unique FxDevice capable to support it,
        /// and its corresponding IOMobjects the couple supports.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> Platform_IOM_Device_Couples
        {
            get
            {
                return m_PlatformIOM_DeviceCouples;
            }
        }

        /// <summary>
        /// Exposes the capable Fx Devices couples with IOMs after FxFilter pruning.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> Approved_IOM_Device_Couples
        {
            get
            {
                return m_ApprovedDevices;
            }
            set
            {
                m_ApprovedDevices = value;
            }
        }

        /// <summary>
        /// Exposes the rejected Fx devices FxFilters.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExclusionInfo> RejectedDevices
        {
            get
            {
                return m_RejectedDevices;
            }
            set
            {
                m_RejectedDevices = value;
            }
        }

        /// <summary>
        /// Exposes the candidate file ( still to be created ).
        /// </summary>
        public string CandidateFileName
        {
            get
            {
                return m_CandidateFileName;
            }
            set
            {
                m_CandidateFileName = value;
            }
        }

        /// <summary>
        /// Exposes the destination path for exporting application.
        /// </summary>
        public string CandidateExportPath
        {
            get
            {
                return m_CandidateDestinationPath;
            }
        }

        #endregion        

        #region Context public methods

        /// <summary>
        /// Load the context application from an xml file.
        /// </summary>
        /// <param name="apxFile">The candidate apx fiel to load</param>

        public void LoadApplicationTemplate(string apxFile, string UoMSystem, string apdToSync)
        {
            m_InitialValues = new ContextInitialValues();

            m_ContextView.ShowWaitDialog();
            
            // Must come before the template assignment below, whose setter applies this unit
            // system. Enum.Parse throws if the text names no eMeasureSystem member.
            m_CurrentUomSystem = (eMeasureSystem)Enum.Parse(typeof(eMeasureSystem), UoMSystem);
            
            m_OriginalApxXml = apxFile;
            
            ApxManager apxManager = new ApxManager();
            IParseContext context = new ParseContext(true);
            ApplicationTemplate = apxManager.LoadTemplateApplication(apxFile, context, new ParseEventHandler());
            
            if (!string.IsNullOrEmpty(apdToSync))
            {
                // Applied after the template is loaded but before the originals are captured, so
                // the synced values count as the starting point for change detection.
                pInitializePermanentValues(ApplicationTemplate, apdToSync);
            }
            
            m_OriginalPermanentItems = ApplicationTemplate.NetworkProfile.PermanentItems;
            m_OriginalConditions = ApplicationTemplate.Conditions;

            pInitializeIOMObjects();

            m_ContextView.HideWaitDialog();
        }

        /// <summary>
        /// Restore original template.
        /// </summary>
        public void RestoreOriginalApplication()
        {
            m_InitialValues = new ContextInitialValues();

            m_ContextView.ShowWaitDialog();

            ApxManager apxManager = new ApxManager();
            IParseContext context = new ParseContext(true);
            IApplicationTemplate appTemplate = apxManager.LoadTemplateApplication(m_OriginalApxXml, context, new ParseEventHandler());
            
            KeyRetriever keyHook = new KeyRetriever();
            // Values are taken from the current template before it is replaced below.
            keyHook.LoadNetworkProfile(m_ApplicationTemplate.NetworkProfile);
            foreach (INetworkItem ni in appTemplate.NetworkProfile.PermanentItems)
            {
                IApplicationItem item = keyHook.GetItem(ni.Key);
                if (item != null)
                {
                    ni.Value = item.Value;
                }
            }

            // Assigning through the property rebuilds the channel map and hardware objects and
            // reapplies the current unit system.
            ApplicationTemplate = appTemplate;

            m_ContextView.HideWaitDialog();
        }                

        /// <summary>
        /// Exposes IOM templates object.
        /// </summary>
        public IOMObjectsTemplates IomObjectsTemplates
        {
            get
            {
                return m_IomObjectsTemplates;
            }
        }

        /// <summary>
        /// Saves the current application for restoring after verify.
        /// </summary>
        public void StoreCurrentApplication()
        {
            XmlNode templateSource = ApxManager.SaveTemplateNode(m_ApplicationTemplate, true);

            // Save also manually remapped channels.

            MemoryStream mStream = ApxManager.Serialize(m_ApplicationTemplate, eFileFormat.WCIIaSsc5XP, null, templateSource, true) as MemoryStream;

            // Replace remapped connection with new synthed keys.
            // Add to proper list of options original composite key.
            Dictionary<string, short> mtmpChannels = new Dictionary<string, short>();
            // Remapped keys get new synthesized names; the stored original channel for each
            // direction suffix "@0" and "@1" is moved under the new key so GetChannelOriginalValue
            // still finds it after restore.
            foreach ( string sKey in ApplicationKeysRemapper.GetRemappedKeys() )
            {
                string sNewKey = ApplicationKeysRemapper.GetNewKey(sKey);
                for ( int i = 0; i < 2; i++ )
                {
                    string sOldFullKey = sKey + "@" + i;
                    string sNewFullKey = sNewKey + "@" + i;
                    if ( m_originalMappingChannel.ContainsKey(sOldFullKey) )
                    {
                        short n = m_originalMappingChannel[sOldFullKey];
                        m_originalMappingChannel.Remove(sOldFullKey);
                        // Collected separately because m_originalMappingChannel cannot be modified
                        // while new entries could clash with old keys still being processed;
                        // existing entries under the new key are kept rather than overwritten.
                        mtmpChannels.Add(sNewFullKey, n);
                    }
                }
            }

            foreach ( string sKey in mtmpChannels.Keys )
            {
                if ( !m_originalMappingChannel.ContainsKey(sKey) )
                {
                    m_originalMappingChannel.Add(sKey, mtmpChannels[sKey]);
                }
            }

            m_SavedApplication = "";
            // Disposing the reader also closes mStream, which is not used again.
            using ( StreamReader sr = new StreamReader(mStream) )
            {
                m_SavedApplication = sr.ReadToEnd();
            }
        }

        /// <summary>
        /// Reloads the saved application previously verified.
        /// </summary>
        public void RestorePreviousApplication()
        {
            m_ContextView.ShowWaitDialog();

            ApxManager apxManager = new ApxManager();
            IParseContext context = new ParseContext(true);
            // The saved text is read back as UTF-8, so every character of the saved XML
            // round-trips.
            Stream saved = new MemoryStream(Encoding.UTF8.GetBytes(m_SavedApplication));
            IApplicationTemplate appTemplate = apxManager.LoadTemplateApplication(saved, context, new ParseEventHandler());
            // The reloaded template keeps the candidate name instead of the name from the stream.
            appTemplate.FileName = m_CandidateFileName;

            // Permanent item values from the template being replaced are copied over by key, so
            // user-set values survive the reload; items with no matching key keep the reloaded
            // value.
            KeyRetriever keyHook = new KeyRetriever();
            keyHook.LoadNetworkProfile(m_ApplicationTemplate.NetworkProfile);
            foreach (INetworkItem ni in appTemplate.NetworkProfile.PermanentItems)
            {
                IApplicationItem item = keyHook.GetItem(ni.Key);
                if (item != null)
                {
                    ni.Value = item.Value;
                }
            }

            ApplicationTemplate = appTemplate;

            m_ContextView.HideWaitDialog();

        }

        #endregion

        #region Private methods

        private void pInitializePermanentValues(IApplicationTemplate appTemplate, string apdToSync)
        {
            XPathDocument xploc;
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.DtdProcessing = DtdProcessing.Ignore;
            settings.XmlResolver = null;
            // DTDs are ignored and no resolver is set, so external entities in the file are not
            // fetched.
            using (XmlReader reader = XmlReader.Create(apdToSync, settings))
            {
                xploc = new XPathDocument(reader);
            }
            XPathNavigator xpnav = xploc.CreateNavigator();
            XPathNodeIterator xpi_items = xpnav.Select("Configuration/TemplateInfo/PermanentItems/Item");
            if (xpi_items != null)
            {
                while (xpi_items.MoveNext())
                {
                    XPathNavigator xpicurr = xpi_items.Current;

                    xpicurr.GetAttribute("Key", "");
                    string name = xpicurr.GetAttribute("Name", "");
                    string sValue = xpicurr.GetAttribute("Value", "");
                    // Items are matched by Name, not Key; unmatched names are ignored, and if
                    // several items share a name only the first is updated.
                    INetworkItem item = appTemplate.NetworkProfile.PermanentItems.Find(delegate(INetworkItem ni) { return ni.Name == name; });


                    if (item != null)
                    {
                        item.Value = item.Type.CreateValue(sValue);
                    }
                }
            }
        }

        /// <summary>
        /// Sets the unit system on the header, every numeric item in the element tree, the BACnet
        /// profile if used, and any local or remote display that can synchronize. Assumes at least
        /// one device application exists.
        /// </summary>
        private void ResetUomSystem()
        {
            m_ApplicationTemplate.Header.UnitSystem = m_CurrentUomSystem;

            pSetApplicationElementUnitSystem(m_CurrentUomSystem, m_ApplicationTemplate as IApplicationElement);
            // Only a profile with the BACnet flag is cast; the cast throws if that profile does
            // not implement the synchronization interface.
            if ((m_ApplicationTemplate.NetworkProfile.UsedProtocolsFlag & eProtocolProfiles.BACnet) == eProtocolProfiles.BACnet)
            {
                ICFMUnitOfMeasureSynchronizable profile = (ICFMUnitOfMeasureSynchronizable)m_ApplicationTemplate.NetworkProfile.GetProtocolProfile(eProtocolProfiles.BACnet);
                profile.SynchronizeOnUomMeasureChanging(m_CurrentUomSystem);
            }
            ICFMUnitOfMeasureSynchronizable localDisplay = m_ApplicationTemplate.DeviceApplications[0].Displays.Locale as ICFMUnitOfMeasureSynchronizable;
            if (localDisplay != null)
            {
                localDisplay.SynchronizeOnUomMeasureChanging(m_CurrentUomSystem);
            }
            ICFMUnitOfMeasureSynchronizable remoteDisplay = m_ApplicationTemplate.DeviceApplications[0].Displays.Remote as ICFMUnitOfMeasureSynchronizable;
            if (remoteDisplay != null)
            {
                remoteDisplay.SynchronizeOnUomMeasureChanging(m_CurrentUomSystem);
            }
        }

        private void pSetApplicationElementUnitSystem(eMeasureSystem oCurrentUomSystem, IApplicationElement oAppElement)
        {
            pSetItemsUnitSystem(oCurrentUomSystem, oAppElement.Inputs);
            pSetItemsUnitSystem(oCurrentUomSystem, oAppElement.Outputs);
            pSetItemsUnitSystem(oCurrentUomSystem, oAppElement.Attributes);

            IContainerElement cElement = oAppElement as IContainerElement;
            if (cElement != null)
            {
                foreach (IApplicationElement element in cElement.AppElements)
                {
                    pSetApplicationElementUnitSystem(oCurrentUomSystem, element);
                }
            }
        }

        /// <summary>
        /// Walks struct fields recursively; items with a null value are skipped, and non-numeric,
        /// non-struct types are left alone.
        /// </summary>
        private void pSetItemsUnitSystem(eMeasureSystem ms, System.Collections.IEnumerable oItems)
        {
            if (oItems != null)
            {
                foreach (IApplicationItem item in oItems)
                {
                    if (item.Value != null)
                    {
                        if (item.Type is INumericType)
                        {
                            (item.Value as INumericValue).System = ms;
                        }
                        else if (item.Type is IStructType)
                        {
                            pSetItemsUnitSystem(ms, (item as IStructItem).Fields);
                        }
                    }
                }
            }
        }

        private void pInitializeIOMObjects()
        {
            IObjectFactory factory = FactoryRepository.GetFactory<IObjectFactory>();
            m_IomObjectsTemplates = new IOMObjectsTemplates();

            m_IomObjectsTemplates.IomAI = factory.CreateAppObject("O_IOM_AI_ID");
            m_IomObjectsTemplates.IomAO = factory.CreateAppObject("O_IOM_AO_ID");
            m_IomObjectsTemplates.IomDI = factory.CreateAppObject("O_IOM_DI_ID");
            m_IomObjectsTemplates.IomDO = factory.CreateAppObject("O_IOM_DO_ID");
        }

        /// <summary>
        /// Enumerates every IOM combination whose total physical channels fit within
        /// oDevice.MaxNumberOfExternalIOChannels, one depth at a time. Devices with a maximum of
        /// zero or less get no combinations, only the bare couple added by the caller.
        /// </summary>
        private void pAddIOMCobinations(List<DeviceIOMCouple> oDevList, IDevice oDevice, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IIOMModel> oSupportedIOMs)
        {
            int nMaxCh = oDevice.MaxNumberOfExternalIOChannels;
            int addedChannels = 0;

            if (nMaxCh > 0)
            {
                int restorePoint = 0;
                int deepness = 1;
                // Outer loop, restore point is a break point if no iom have been added.
                // 'deepness' is the deepness of recursion.
                do
                {
                    // Snapshot of the list size; if the pass leaves it unchanged, deeper passes
                    // would also fit nothing.
                    restorePoint = oDevList.Count;
                    foreach (IIOMModel iom in oSupportedIOMs)
                    {
                        List<IIOMModel> iomList = new List<IIOMModel>();
                        addedChannels = iom.NumberOfPhisicalChannels;

                        if (addedChannels <= nMaxCh)
                        {
                            // 'deepness' is the table index.
                            // 1 mean that each m_iomplCombinations table value have only 1 iom inserted (but the corresponding combination can be valid).
                            // If there are still chnnell after the prevoius combination added it hava to check for more iom inserted.
                            // If not the case further combinations would be useless.
                            this.pRecursiveAdding(1, deepness, oDevice, oSupportedIOMs, oDevList, iomList, iom, addedChannels);
                        }
                    }
                    deepness++;
                } while (oDevList.Count > restorePoint);
            }
        }

        /// <summary>
        /// Builds multi-IOM combinations: each call adds oIOMModel to oIOMs and tries every
        /// supported IOM at the next level while addedChannels stays within the device maximum.
        /// Combinations are ordered, so the same IOMs in a different order are separate lists;
        /// duplicates are dropped only if DeviceIOMCouple equality says so.
        /// </summary>
        private void pRecursiveAdding(int level, int deepness, 
                                      IDevice oDevice,
                                      JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IIOMModel> oSupportedIOMs,
                                      List<DeviceIOMCouple> oDevList,
                                      List<IIOMModel> oIOMs,
                                      IIOMModel oIOMModel,
                                      int addedChannels)
        {
            // Base case, trivial solution.
            if (deepness == 1)
            {
                pAddToList(oDevList, oDevice, oIOMModel, ref oIOMs, ref addedChannels);
                return;
            }

            // Prepare the list.
            oIOMs = new List<IIOMModel>(oIOMs);
            oIOMs.Add(oIOMModel);

            // Inductive case.
            int nDevMaxChannels = oDevice.MaxNumberOfExternalIOChannels;
            foreach (IIOMModel iom in oSupportedIOMs)
            {
                // Each sibling is tested against the same running total plus its own channels.
                int nChannels = addedChannels + iom.NumberOfPhisicalChannels;

                if ( nChannels <= nDevMaxChannels )
                {
                    if ( level == deepness - 1 )
                    {
                        // Last level of the recursion.
                        pAddToList(oDevList, oDevice, iom, ref oIOMs, ref nChannels);
                    }
                    else
                    {
                        // Inductive loop.
                        // 'level' is the recursion sentry, it increased by one.
                        pRecursiveAdding(level + 1, deepness, oDevice, oSupportedIOMs, oDevList, oIOMs, iom, nChannels);
                    }
                }
            }
        }

        /// <summary>
        /// Adds a couple for the current IOM list, then undoes the addition: channels are
        /// subtracted and oIOMs is replaced by a fresh copy without oIOMModel. The copy matters
        /// because the couple just created keeps a reference to the old list, and later mutation
        /// would change it.
        /// </summary>
        private void pAddToList(List<DeviceIOMCouple> oDevList,
                                        IDevice oDevice,
                                      IIOMModel oIOMModel,
                                      ref List<IIOMModel> oIOMs,
                                      ref int addedChannels)
        {
            oIOMs.Add(oIOMModel);
            DeviceIOMCouple devComb = new DeviceIOMCouple(oDevice, oIOMs);
            if (!oDevList.Contains(devComb))
                oDevList.Add(devComb);

            addedChannels -= oIOMModel.NumberOfPhisicalChannels;
            // Copying before Remove keeps the list held by devComb intact; removing from the
            // shared list would alter a couple already stored in oDevList.
            oIOMs = new List<IIOMModel>(oIOMs);
            oIOMs.Remove(oIOMModel);
        }

        /// <summary>
        /// Returns the first supported IOM that fits in the remaining channels, in list order, not
        /// the best fit.
        /// </summary>
        private bool pGetNextIOM(ref IIOMModel oOtherIOMModel, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IIOMModel> oSupportedIOMs, int maxChannels, int addedChannels)
        {
            int remainingChannels = maxChannels - addedChannels;
            bool bflag = false;
            foreach (IIOMModel mod in oSupportedIOMs)
            {
                if (mod.NumberOfPhisicalChannels <= remainingChannels)
                {
                    oOtherIOMModel = mod;
                    bflag = true;
                    break;
                }
            }

            return bflag;
        }

        /// <summary>
        /// Bridge method for enabling the Workflow for BACnet channel.
        /// </summary>
        /// <param name="channelType"></param>
        /// <param name="channelDirection"></param>
        /// <param name="oSetupValue"></param>
        /// <returns></returns>
        public bool IsDeviceValidSetup(eChannelType channelType, eChannelDirection channelDirection, IEnumValue oSetupValue)
        {
            // Non-analog channels are always accepted. Analog channels need a supported channel of
            // the same direction on the selected device with an external type whose FwId equals
            // the setup value.
            bool bEnable = false;
            if (channelType == eChannelType.Analog)
            {
                IDevice oDev = m_SelectedDeviceIOM.FxDevice;
                JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> filtered = oDev.SupportedChannels.FindAll(delegate(IChannel ch) { return ch.ChannelType == channelType && ch.ChannelDirection == channelDirection; });
                foreach (IChannel ch in filtered)
                {
                    foreach (IAnalogExternalDeviceType analogBacnet in ch.SupportedExternalDeviceTypes)
                    {
                        if (analogBacnet.FwId == (oSetupValue.ToState() as INameValueCouple<int, string>).Value)
                        {
                            return true;
                        }
                    }
                }
            }
            else
            {
                bEnable = true;
            }

            return bEnable;
        }

        /// <summary>
        /// Retrieve best candidate device.
        /// </summary>
        /// <returns></returns>
        public DeviceIOMCouple GetDefaultTargetDevice()
        {
            DeviceIOMCouple oRetVal = null;

            // Prefers couples without IOMs, and among those the first whose device name starts
            // with "FX07" after sorting; otherwise the first sorted couple with IOMs. Returns null
            // when nothing is approved. Approved_IOM_Device_Couples must have been set first.
            if (Approved_IOM_Device_Couples.Count > 0)
            {
                oRetVal = Approved_IOM_Device_Couples[0];
                // Both lists are sorted with the same comparer, so index 0 is the preferred entry
                // of each group.
                List<DeviceIOMCouple> lstNodeExps = new List<DeviceIOMCouple>(Approved_IOM_Device_Couples.FindAll(delegate(DeviceIOMCouple d) { return d.NumberOfIOM == 0; }));
                List<DeviceIOMCouple> lstIOMax = new List<DeviceIOMCouple>(Approved_IOM_Device_Couples.FindAll(delegate(DeviceIOMCouple d) { return d.NumberOfIOM != 0; }));
                lstNodeExps.Sort(new DeviceIOMCouple.DeviceConfigurationComparer());
                lstIOMax.Sort(new DeviceIOMCouple.DeviceConfigurationComparer());

                if (lstNodeExps != null && lstNodeExps.Count > 0)
                {
                    oRetVal = lstNodeExps[0];
                    foreach (DeviceIOMCouple cidevice in lstNodeExps)
                    {
                        if (cidevice.FxDevice.Name.StartsWith("FX07"))
                        {
                            oRetVal = cidevice;
                            break;
                        }
                    }
                }
                else if (lstIOMax != null && lstIOMax.Count > 0)
                {
                    oRetVal = lstIOMax[0];
                }
            }

            return oRetVal;
        }

        /// <summary>
        /// Clears the stored object of the given type
        /// </summary>
        /// <param name="type"></param>
        public void ClearStoredElement(System.Type type)
        {
            if ( m_StoredElements.ContainsKey(type) )
            {
                m_StoredElements.Remove(type);
            }
        }

        /// <summary>
        /// Store objects of particular type
        /// </summary>
        /// <param name="oObjToStore">
        /// Object instance
        /// </param>
        public void StoreElement(Object oObjToStore)
        {
            if ( oObjToStore != null )
            {
                System.Type oType = oObjToStore.GetType();
                if ( m_StoredElements.ContainsKey(oType) )
                {
                    // Elements are keyed by their runtime type, so storing a second object of the
                    // same type replaces the first.
                    m_StoredElements[oType] = oObjToStore;
                }
                else
                {
                    m_StoredElements.Add(oType, oObjToStore);
                }
            }
        }

        /// <summary>
        /// Restore objects of the given type
        /// </summary>
        /// <param name="type"></param>
        /// <returns>
        /// A stored object result is null if type does not exist.
        /// </returns>
        public Object RestoreElement(System.Type type)
        {
            Object oRetVal = null;
            m_StoredElements.TryGetValue(type, out oRetVal);

            return oRetVal;
        }

        /// <summary>
        /// Store the actual deployed channels.
        /// </summary>
        public void StoreChannelMemento()
        {
            m_ChannelMemento = new ChannelsDeployer.Memento();
            m_ChannelMemento.Store(this);            
        }

        /// <summary>
        /// Restore previously deployed channels.
        /// </summary>
        public void RestoreChannelMemento()
        {
            // Throws if StoreChannelMemento was never called.
            m_ChannelMemento.Restore(this);
        }

        /// <summary>
        /// Add to original previously connected channels.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="ch"></param>
        internal void AddChannelOriginalValue(string key, Int16 ch)
        {
            // The first value recorded for a key is kept; later calls do not overwrite it.
            if ( !m_originalMappingChannel.ContainsKey(key) )
            {
                m_originalMappingChannel.Add(key, ch);
            }
        }

        /// <summary>
        /// Retrieve the original connection for a synthed key.
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public Int16 GetChannelOriginalValue(string key)
        {
            Int16 nRetVal = 0;
            // A missing key yields 0, which cannot be told apart from a stored channel 0.
            m_originalMappingChannel.TryGetValue(key, out nRetVal);

            return nRetVal;
        }

        /// <summary>
        /// Remove both in and out ordinal for originla channel mapping.
        /// </summary>
        /// <param name="key"></param>
        internal void RemoveOriginalChannelMappingObject(string key)
        {
            // Keys are stored with suffixes "@0" and "@1", one per direction; removing missing
            // keys is harmless.
            for (int i = 0; i < 2; i++)
            {
                m_originalMappingChannel.Remove(key + "@" + i);
            }
        }

        #endregion
    }
}
