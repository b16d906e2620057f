using System;
using System.IO;
using System.Text;
using System.Collections.Generic;
using System.Xml.XPath;
using System.Xml;
using System.IO.Compression;

using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FX.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Application.Serializers;
using JALBERIO.Common.Macro;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Resources;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Events;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Services;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Network;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Provides the ability to load and save an application file (FX 2000 Apd format).
    /// </summary>
    public class ApdManager
    {
        #region GetApdVersion()

        /// <summary>
        /// Returns the Project version
        /// </summary>
        /// <param name="oXPathDocument">Xml input stream</param>
        /// <returns>Project version</returns>
        public static Version GetApdVersion(XPathDocument oXPathDocument)
        {
            // The version is the text after the last space of Configuration/Tool, so only the
            // trailing token is parsed; with no space, LastIndexOf returns -1 and the whole text
            // is parsed. A missing node leaves null and fails the assertion, and a malformed token
            // makes the Version constructor throw.
            Version oVersion = null;
            XPathNavigator oXpCounterNav = oXPathDocument.CreateNavigator();

            // Now try to load the project version.
            oXpCounterNav = oXpCounterNav.SelectSingleNode("Configuration/Tool");
            if (oXpCounterNav != null)
            {
                // InnerXml is used, not Value, so any markup inside the Tool element would become
                // part of the parsed token.
                String strVersion = oXpCounterNav.InnerXml;
                int nPosLastSpaceChar = strVersion.LastIndexOf(' ');

                // The string should now be : 5.0.0.0
                strVersion = strVersion.Substring(nPosLastSpaceChar + 1);
                oVersion = new Version(strVersion);
            }

            // FX-PACK cannot be created with < 5.0.0.0
            Check.Assert(null != oVersion, "ApdManager.GetApdVersion() - Version not found");

            return oVersion;
        }

        #endregion GetApdVersion()

        #region Serializer

        /// <summary>
        /// Saves an application to a FX2000 Apd file.
        /// </summary>
        /// <param name="oFxApp">The application to save.</param>
        /// <param name="strFileName">The filename to save.</param>
        public static void Save(IApplication oFxApp, string strFileName)
        {
            // The single-argument overload always writes the JCIXL format, adds no export or
            // template node and remaps keys.
            Save(oFxApp, strFileName, eFileFormat.JCIXL, null);
        }

        /// <summary>
        /// Saves an application image to a stream.
        /// </summary>
        /// <param name="oFxApp">The application to save.</param>
        /// <param name="strFileName">The filename to save.</param>
        /// <param name="eFormat">The file format.</param>
        /// <param name="oXmlNodeExport">The node export tag (must be the OuterXml of this object).</param>
        public static void Save(IApplication oFxApp, string strFileName, eFileFormat eFormat, XmlNode oXmlNodeExport)
        {
            Save(oFxApp, strFileName, eFormat, oXmlNodeExport, null);
        }

        /// <summary>
        /// Saves an application image to a stream.
        /// </summary>
        /// <param name="oFxApp">The application to save.</param>
        /// <param name="strFileName">The filename to save.</param>
        /// <param name="eFormat">The file format.</param>
        /// <param name="oXmlNodeExport">The node export tag (must be the OuterXml of this object).</param>
        /// <param name="oTemplateInfoNode">The templateInfo node (must be the OuterXml of this object).</param>
        public static void Save(IApplication oFxApp, string strFileName, eFileFormat eFormat, XmlNode oXmlNodeExport, XmlNode oTemplateInfoNode)
        {

            // Keys are always remapped on this path; pSaveApplication is called with bRemapKeys
            // set to true.
            XmlDocument oXmlDocApp = pSaveApplication(oFxApp, eFormat, oXmlNodeExport, oTemplateInfoNode,true);

            // An eFormat that matches no case in pSaveApplication yields null, and then nothing is
            // written.
            if (oXmlDocApp != null)
            {
                oXmlDocApp.Save(strFileName);
            }
        }

        /// <summary>
        /// Serializes an application to a stream.
        /// </summary>
        /// <param name="oFxApp">The application to serialize.</param>
        /// <param name="eFormat">The file format.</param>
        /// <param name="oXmlNodeExport">The node export tag (must be the OuterXml of this object).</param>
        /// <param name="oTemplateInfoNode">The templateInfo node (must be the OuterXml of this object).</param>
        /// <returns>A stream with the fx application data.</returns>
        public static Stream Serialize(IApplication oFxApp, eFileFormat eFormat, XmlNode oXmlNodeExport, XmlNode oTemplateInfoNode)
        {
            Stream oStream = null;
            // The document is not null-checked here, so an unhandled eFormat throws on OuterXml.
            XmlDocument oXmlDocApp = pSaveApplication(oFxApp, eFormat, oXmlNodeExport, oTemplateInfoNode, true);

            // UTF-8 encoding keeps every character in the XML, and the XML
            // declaration is copied as it stands. The caller owns the returned MemoryStream.
            oStream = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(oXmlDocApp.OuterXml));

            return oStream;
        }

        #endregion Serializer

        #region Deserializer

        /// <summary>
        /// Creates an application image from the results of the builders.
        /// </summary>
        /// <param name="oUnknownBuilder">The builders holding the parsed sections.</param>
        /// <param name="oVersion">The version of the project file.</param>
        /// <param name="oParseContext">The parse context.</param>
        /// <returns>An IApplication.</returns>
        protected virtual IApplication DoCreateApplication(IUnknownBuilder oUnknownBuilder, Version oVersion, IParseContext oParseContext)
        {
            // Every builder queried here must be registered by DoCreateBuilder. QueryInterface
            // results are used without a null check, so an override that drops a builder fails at
            // this point.
            IApplicationHeader oHeader = oUnknownBuilder.QueryInterface<IApplicationHeaderBuilder>().GetResult();

            IApplicationFactory oAFactory = FactoryRepository.GetFactory<IApplicationFactory>();
            IApplication oApplication = oAFactory.CreateApplication(oHeader);
			
            // All still missing iterms
            //----------------------------
            IDeviceAppsBuilder oDeviceAppsBuilder = oUnknownBuilder.QueryInterface<IDeviceAppsBuilder>();
            IEnumerable<IDeviceApplication> oDeviceApps = oDeviceAppsBuilder.GetDeviceApplications();

            Dictionary<string, IList<IEvent>> oDeviceEvents = oUnknownBuilder.QueryInterface<IEventsBuilder>().GetResult();
            Dictionary<string, ITrendContainer> oDeviceTrends = oUnknownBuilder.QueryInterface<ITrendsBuilder>().GetResult();
            Dictionary<string, IDisplays> oDeviceDisplays = oUnknownBuilder.QueryInterface<IDisplaysBuilder>().GetResult();

            IAddressBook oAddressBook = oUnknownBuilder.QueryInterface<IAddressBookBuilder>().GetResult();
            IHWResources oHwResource = oUnknownBuilder.QueryInterface<IHwResourcesBuilder>().GetResult();
            IServices oServices = oUnknownBuilder.QueryInterface<IServicesBuilder>().GetResult();

            // The address book, resources and services are loaded before device applications are
            // added, so they are already in place when SetApplication attaches each device.
            oApplication.LoadAddressBook(oAddressBook);
            oApplication.LoadHwResources(oHwResource);
            oApplication.LoadServices(oServices);

            // The newt field is NON optional for N4 and WNE projects
            //-------------------------------------------------------
            IList<JALBERIO.Common.Devices.Gateway.IGatewayDevice> oGateway = oUnknownBuilder.QueryInterface<IGatewayDevicesBuilder>().GetResult();
            // Passed through even when null; the newt comment states it is required for N4 and WNE
            // projects.
            oApplication.LoadGatewayDevices(oGateway);

            // Continuatios are the macro-links betean macros uncluded into the same supervisor 
            //---------------------------------------------------------------------------------
            IContainerElement oApp = oApplication as IContainerElement;
            // The cast result is not checked, so the application factory must return an
            // IContainerElement.
            oApp.LoadContinuations(oDeviceAppsBuilder.GetContinuations());

            // GraphicObject are placed into the application but not into the supervisor tree.
            //--------------------------------------------------------------------------------
            oApp.LoadGraphicObjects(oDeviceAppsBuilder.GetGraphicObjects());

            // Load of the configured network structure
            //-----------------------------------------
            INetworkProfile oNetworkProfile = oUnknownBuilder.QueryInterface<INetworkProfileBuilder>().GetResult();
            // The network profile must be loaded before the protocol profiles, because they are
            // set on oApplication.NetworkProfile.
            oApplication.LoadProfile(oNetworkProfile);

            // Saved configured devices
            //--------------------------------------
            IN2Profile oN2Prof = oUnknownBuilder.QueryInterface<IN2ProfileBuilder>().GetResult();
            // Each protocol profile is optional; a null result means the section was absent, and
            // the current profile is left unchanged.
            if (oN2Prof != null)
            {
                oApplication.NetworkProfile.SetProtocolProfile(oN2Prof);
            }

            ILONProfile oLSynapse = oUnknownBuilder.QueryInterface<ILONProfileBuilder>().GetResult();
            if (oLSynapse != null)
            { 
                oApplication.NetworkProfile.SetProtocolProfile(oLSynapse);            
            }
               
            Profiles.BACnet.Interfaces.IBACnetProfile oBACnetProfile = oUnknownBuilder.QueryInterface<IBACnetProfileBuilder>().GetResult();
            if (oBACnetProfile != null)
            {
                oApplication.NetworkProfile.SetProtocolProfile(oBACnetProfile);
            }

            // Load of Device specific: macros, alarms and trends
            //------------------------------------------------------------
            foreach (IDeviceApplication oDeviceApp in oDeviceApps)
            {
                // The owner is set before the device is added to DeviceApplications and before its
                // events, trends and displays are loaded.
                oDeviceApp.SetApplication(oApplication);
                
                // Add the Device to the logical Tree
                //----------------------------------
                oApplication.DeviceApplications.Add(oDeviceApp);

                // Alarms
                //--------------------
                if (oDeviceEvents.ContainsKey(oDeviceApp.Key))
                {
                    // Events, trends and displays are matched by the device key from the file. A
                    // device with no entry simply gets none, and entries whose key matches no
                    // device are dropped.
                    oDeviceApp.LoadEvents(oDeviceEvents[oDeviceApp.Key]);
                }

                // Trends associated
                //--------------------
                if (oDeviceTrends.ContainsKey(oDeviceApp.Key))
                {
                    oDeviceApp.LoadTrends(oDeviceTrends[oDeviceApp.Key]);
                }

                // Are there any displays ?
                //--------------------------
                if (oDeviceDisplays.ContainsKey(oDeviceApp.Key))
                {
                    IDisplays oDisplays = oDeviceDisplays[oDeviceApp.Key];
                    // Assign the local Locale and the Remote diaplays to the current Device App
                    oDeviceApp.Displays.Locale = oDisplays.Locale;
                    oDeviceApp.Displays.Remote = oDisplays.Remote;
                }
            }

            // Load of configured network structure
            //-------------------------------------
            INetworkStructure oLogicalStructure = oUnknownBuilder.QueryInterface<IDeviceNetworkStructureBuilder>().GetResult();
            // The network structure is loaded after all devices are attached.
            oApplication.LoadNetworkStructure(oLogicalStructure);

            // Calibrate X,Y coordinates of all the graphical objects (c#).
            //-------------------------------------------------------------
            // Note : the c# "coordinate system" appears to be mirrored 
            // in the X axis related to the vbVersion. Also, the situation 
            // for the c# generated UI seems even more complicated, since
            // offsets seems to change between the design and run-time.
            //
            // In order to correctly render the documents saved by vb, it
            // is necessary to move the elements on the X axis (horizontal).
            // From several tests it seems also that the y axis can be left unchanged.
            // Unfortunatly, the calibration parameters are derived empirically,
            // by comparing the display in the vb and c# editors.
            // ----------
            if (oVersion.Major < 6)
            {
                // Only files from before major version 6 are shifted. Saving in the WCIIaSsc5XP
                // format reverses this with DeCalibrate.
                EuristicGraphicalCalibrator.Calibrate(oApplication as IContainerElement);
            }

            return oApplication;
        }
   
        /// <summary>
        /// Creates a defualt unknown builders. Kind of parsers chain.
        /// </summary>
        /// <returns>U n known builder with the required items.</returns>
        protected virtual IUnknownBuilder DoCreateBuilder()
        {
            // Each builder registers itself with the composite in its constructor, so the new
            // objects need not be stored. pLoadApplicationParts runs a section only when its
            // builder interface can be queried.
            ICompositeBuilder oBuilder = new CompositeBuilder();

            // The Section: // [CONFIGURATION].
            new ApplicationHeaderBuilder(oBuilder);

            // The Section: [ProjectProfile].
            new NetworkProfileBuilder(oBuilder);

            // The Section: [N2_DEVICES]  optional
            new N2ProfileBuilder(oBuilder);

            // The section [GATEWAY]  optional
            new GatewayDevicesBuilder(oBuilder);

            // The section [LON_PROFILE] optional
            new LONProfileBuilder(oBuilder);
            
            // The Section: [BACnetProfile] FHT10
            new BACnetProfileBuilder(oBuilder);

            // The Section: All Sxx Sections.
            new DeviceAppsBuilder(oBuilder);
            
            // The Section: Alarms xx
            new EventsBuilder(oBuilder);

            // The Section: All the device's trends.
            new TrendsBuilder(oBuilder);

            // The Section: All DisplayLocal sections.
            new DisplaysBuilder(oBuilder);

            // The Section: HWResources
            new HwResourcesBuilder(oBuilder);

            // The Section: Services
            new ServicesBuilder(oBuilder);
           
            // The section: Addressbook.
            new AddressBookBuilder(oBuilder);
            
            // The Section: All devices (logical tree)
            new DeviceNetworkStructureBuilder(oBuilder);
            
            return oBuilder;
        }

        /// <summary>
        /// Creates an application image from a file.
        /// </summary>
        /// <param name="strFileName">The path of the FX Project file.</param>
        /// <param name="oParseContext">The parse context passed by the loading context.</param>
        /// <param name="oParseEventHandler">The parsing Event Handler.</param>
        /// <returns>An IApplication.</returns>
        public IApplication LoadApplication(String strFileName, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            IApplication oApplication = null;
            FileInfo oInfo = new FileInfo(strFileName);

            if (!oInfo.Exists)
                throw new FileNotFoundException("Unable to Load application", strFileName);

            // The file length is clamped to Int32.MaxValue so that the cast to the FileStream
            // buffer size cannot overflow. For example, a 40 000-byte file gives a 40 000-byte
            // buffer. An empty file gives 0, which FileStream rejects as a buffer size.
            long nLen = System.Math.Min(Int32.MaxValue, oInfo.Length);

            // Allocate a buffer that approximately suit the apd size.
            using (Stream apdStream = new FileStream(strFileName, FileMode.Open, FileAccess.Read, FileShare.Read, (int)nLen))
            {
                // XPathDocument reads the whole stream inside the using block, so the file is
                // closed before the application is built.
                oApplication = LoadApplication(apdStream, oParseContext, oParseEventHandler);
            }

            // Save the filename within the application object.
            if (oApplication != null)
            {
                // FileName is set only on the path-based load; stream loads leave it unset.
                oApplication.FileName = strFileName;
            }

            return oApplication;
        }

        /// <summary>
        /// Loads an FXProj application (version >= 5) connecting a Stream
        /// </summary>
        /// <param name="apdStream">The Stream of the FXPRoj applocation.</param>
        /// <param name="oParseContext">The Parse Context</param>
        /// <param name="oParseEventHandler">The parsing Event Handler.</param>
        /// <returns>The loaded Application</returns>
        public IApplication LoadApplication(Stream apdStream, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            IApplication oApplication = null;

            // Retrieve the Apd version within the xml file
            // Read the version to discriminate 4.5 with elder versions
            Version vVersure = null;
            // The whole stream is parsed once, and every section parser shares the same document.
            XPathDocument oXPathDocument = new  XPathDocument(apdStream);

            // GetApdVersion asserts that the version exists; the same version then selects both
            // the parsers and the calibration.
            vVersure = ApdManager.GetApdVersion(oXPathDocument);
            
            // Prepare the parsing chain
            IUnknownBuilder oUnknownBuilder = DoCreateBuilder();

            // Launch the chain of parsers
            //----------------------------
            pLoadApplicationParts(oXPathDocument, vVersure, oUnknownBuilder, oParseContext, oParseEventHandler);
            
            // Create the application object
            oApplication = DoCreateApplication(oUnknownBuilder, vVersure, oParseContext);

            if (oParseEventHandler != null)
            {
                // PostProcessing is raised only after the application object is complete.
                oParseEventHandler.HandleEvent(eParseEvent.PostProcessing, 0);
            }

            return oApplication;
        }
        #endregion Serializer and Deserializer

        #region Private methods

        /// <summary>
        /// The calibration and key remapping on the FX5 path change oFxApp itself. Only the
        /// calibrator's locations are restored afterwards, so remapped keys and sort order stay on
        /// the live application.
        /// </summary>
        protected static XmlDocument pSaveApplication(IApplication oFxApp, eFileFormat eFormat, XmlNode oXmlNodeExport, XmlNode oTemplateInfoNode, bool bRemapKeys )
        {
            XmlDocument oXmlDocApp = null;
            IApplicationSerializer oSerializer = null;

            switch (eFormat)
            {
                case eFileFormat.WCIIaSsc5XP:
                    
                    // FX-PACK and all the FX 5.0.0.0 Framework generation format
                    // including FX-51 & FX12.
                    //---------------------------------------------------------
                    oSerializer = new JALBERIO.FX.Applications.Data.Serializers5.ApdApplicationSerializer5();
                    
                    // The Raw FX5 serializer require the BACnet/FHT10 device key to be included
                    // in the new Key closure, due to the addition of the BACnet/FHT10 SC subnet.
                    // Also FXPro uses the c#-Automatic Key closure every time the project is reloaded
                    // in order to avoid key misalignments
                    ApplicationKeysRemapper oKeyRemapper = new ApplicationKeysRemapper();

                    // A remapper is always created, but keys are remapped only when bRemapKeys is
                    // true.
                    if (bRemapKeys)
                    {
                        oKeyRemapper.RemapKeys(oFxApp);
                    }

                    // DeCalibrate moves the coordinates back to the older layout only for the
                    // Serialize call. RestoreLocations must follow, or the in-memory application
                    // keeps the shifted positions.
                    EuristicGraphicalCalibrator.DeCalibrate(oFxApp as IContainerElement);

                    oXmlDocApp = oSerializer.Serialize(oFxApp);
                    
                    // This is not reached if Serialize throws, and the de-calibrated locations
                    // then remain.
                    EuristicGraphicalCalibrator.RestoreLocations();

                    break;

                case eFileFormat.JCIXL:
                    
                    // Serialize the application into a Xml Document.
                    // This implementation make use of a serialzer that implements the right 
                    // serialization version.
                    oSerializer = new JALBERIO.FX.Applications.Data.Serializers.ApdApplicationSerializer();
                    oXmlDocApp = oSerializer.Serialize(oFxApp);
                    break;
            }

            if (oXmlDocApp != null)
            {
                // Assumes a Configuration root element exists; a null result would throw on the
                // inserts below.
                XmlNode oXmlNCon = oXmlDocApp.SelectSingleNode("Configuration");

                if (oXmlNodeExport != null)
                {
                    // If there is no Supervisor child, InsertAfter with a null reference places
                    // the export node first in Configuration.
                    oXmlNCon. InsertAfter(oXmlDocApp.ImportNode(oXmlNodeExport, true), oXmlNCon.SelectSingleNode("Supervisor"));
                }

                if (oTemplateInfoNode != null)
                {
                    // The template info node is always appended as the last child of
                    // Configuration.
                    oXmlNCon.AppendChild(oXmlDocApp.ImportNode(oTemplateInfoNode, true));
                }
            }

            return oXmlDocApp;
        }
        
        /// <summary>
        /// Load all the Apd section in from a Stream using all
        /// the registered parsers.
        /// </summary>
        /// <param name="oXPathDocument">The stream to load the Apd.</param>
        /// <param name="oBuilder">The builder's sequence</param>
        /// <param name="oParseContext">The Parse Context</param>
        /// <param name="oParseEventHandler">The parsing Event Handler.</param>
        protected void pLoadApplicationParts(XPathDocument oXPathDocument, Version oVersion, IUnknownBuilder oBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // The reaction of Apd components is based on natural options
            // expressed within the Stream content, so to simplify parsing
            // no flags are now passed to the parser.
            // Suppose a NIC dosent provide N2 parameters, the options in the stream
            // are zero, and to proper parser won't try to retrive parameters that
            // are not present.
            ISectionParser oParser = null;

            // Process the key [configuration]
            if (oBuilder.QueryInterface<IApplicationHeaderBuilder>() != null)
            {
                // Find is assumed to return a parser for every section and version; a null result
                // throws on Parse.
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.ApplicationHeader, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [ProjectProfile]
            if (oBuilder.QueryInterface<INetworkProfileBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.NetworkProfile, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [N2Devices]
            if (oBuilder.QueryInterface<IN2ProfileBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.N2Profile, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [LON_PROFILE]
            if (oBuilder.QueryInterface<ILONProfileBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.LONProfile, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [DeviceNetworkStructure]
            if (oBuilder.QueryInterface<IDeviceNetworkStructureBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.DeviceNetworkStructure, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [GatewayDevices]
            if (oVersion.Major >= 5)
            {
                if (oBuilder.QueryInterface<IGatewayDevicesBuilder>() != null)
                {
                    oParser = ParserRegistry.GetInstance().Find(eApdSectionID.GatewayDevices, oVersion);
                    oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
                }
            }

            // Process the key [HomeAutomation]
            if (oBuilder.QueryInterface<IDeviceAppsBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.DeviceApplications, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }
           
            // Process the key [Addressbook]
            if (oBuilder.QueryInterface<IAddressBookBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.AddressBook, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [Services]
            if (oBuilder.QueryInterface<IServicesBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.Services, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [HwResources]
            if (oBuilder.QueryInterface<IHwResourcesBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.HwResources, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }


            // Process the key [xEventsInformation]
            if (oBuilder.QueryInterface<IEventsBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.Events, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [xTrends]
            if (oBuilder.QueryInterface<ITrendsBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.Trends, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [BACnetProfile]
            if (oBuilder.QueryInterface<IBACnetProfileBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.BACnetProfile,oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [locale]
            if (oBuilder.QueryInterface<IDisplaysBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.Displays, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            // Process the key [FwDatabaseTemplate]
            if (oBuilder.QueryInterface<IFwDatabaseBuilder>() != null)
            {
                // DoCreateBuilder registers no IFwDatabaseBuilder, so this section runs only in
                // overrides that add one.
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.Export, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }
        }

        #endregion Private methods
    }
}
