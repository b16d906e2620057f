/*
 * Loads an APD application description from a file or stream and turns it into an IApplication.
 * The XML is parsed once into an XPathDocument, and its version is read from Configuration/Tool. A
 * composite builder is created by the virtual DoCreateBuilder, and pLoadApplicationParts runs one
 * section parser for each builder interface the composite exposes. DoCreateApplication then
 * assembles the application from the builders' results. Subclasses change which sections are
 * parsed by overriding DoCreateBuilder, since parsing and assembly both check which builders are
 * present. Any failure during loading is rethrown as ApplicationLoadException.
 */
using System.Collections.Generic;
using System.IO;
using System.Security;
using System.Xml.XPath;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Application.Data;
using JALBERIO.FX.Common;
using JALBERIO.FX.Applications.Data;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Manager providing capabilities to manage APDs (loading/saving)
    /// </summary>
    public class CommProApdManagerBase
    {


        /// <summary>
        /// Gets the Apd Version that is contained in the apd file that has been loaded into oXPathDocument
        /// </summary>
        /// <param name="oXPathDocument"></param>
        /// <returns></returns>
        public static System.Version GetApdVersion(XPathDocument oXPathDocument)
        {

            System.Version oVersion = null;

            // Extract informations from the file
            XPathNavigator oNavigatorMain = oXPathDocument.CreateNavigator();
            // The version text is the inner XML of the Tool element under the Configuration root;
            // a missing element leaves oVersion null.
            oNavigatorMain = oNavigatorMain.SelectSingleNode("Configuration/Tool");

            if (oNavigatorMain != null)
            {
                // retrieve xpath datas
                string sXpathData = oNavigatorMain.InnerXml;
                // Takes whatever follows the last space as the version, so "Tool 5.1" gives "5.1".
                // With no space, LastIndexOf returns -1 and Substring(0) keeps the whole text.
                int nIndex = sXpathData.LastIndexOf(' ');
                sXpathData = sXpathData.Substring(nIndex + 1);                

                // System.Version throws on text that is not a valid version string, which
                // LoadApplication then wraps in ApplicationLoadException.
                oVersion = new System.Version(sXpathData);
            }

            // The contract check covers the case where the Tool element was absent.
            Utilities.DesignByContract.Check.Assert(oVersion != null, "ApdManager.GetApdVersion() - Version not found");

            return oVersion;
        }


        /// <summary>
        /// creation of application.
        /// </summary>
        /// <param name="oUnknownBuilder">Builder built.</param>
        /// <param name="oVersion">APD Version</param>
        /// <param name="oParseContext">APD ParseContext</param>
        /// <returns>application instance.</returns>
        protected virtual IApplication DoCreateApplication(IUnknownBuilder oUnknownBuilder, System.Version oVersion, IParseContext oParseContext)
        {
            // Assembly order matters: the header builds the application, device applications are
            // collected, then the network profile is loaded, the optional N2 profile is applied,
            // devices are attached, and the firmware database is loaded last.
            IApplicationHeader header = oUnknownBuilder.QueryInterface<IApplicationHeaderBuilder>().GetResult();
            IApplicationFactory oApplicationFactory = FactoryRepository.GetFactory<IApplicationFactory>();
            IApplication iRequestedApplication = oApplicationFactory.CreateApplication(header);
            IDeviceAppsBuilder iDeviceAppsBuilder = oUnknownBuilder.QueryInterface<IDeviceAppsBuilder>();

            IEnumerable<IDeviceApplication> list = iDeviceAppsBuilder.GetDeviceApplications();
            iRequestedApplication.LoadProfile(oUnknownBuilder.QueryInterface<INetworkProfileBuilder>().GetResult());
            // The N2 profile is optional. It is applied only when an N2 profile builder is found
            // and returns a non-null profile. DoCreateBuilder here registers no N2ProfileBuilder,
            // while CommProN2ApdManagerBase's override does.
            IN2ProfileBuilder n2builder = oUnknownBuilder.QueryInterface<IN2ProfileBuilder>();
            if (n2builder != null)
            {
                JALBERIO.Common.Network.N2.IN2Profile n2 = n2builder.GetResult();

                if (n2 != null)
                {
                    iRequestedApplication.NetworkProfile.SetProtocolProfile(n2);
                }
            }
            foreach (IDeviceApplication iDeviceApplication in list)
            {
                // Each device application gets its back-reference to the owning application before
                // it is added to that application's collection.
                iDeviceApplication.SetApplication(iRequestedApplication);
                iRequestedApplication.DeviceApplications.Add(iDeviceApplication);
            }
            IFwDatabase iDatabase = oUnknownBuilder.QueryInterface<IFwDatabaseBuilder>().GetResult();
            iRequestedApplication.LoadFwDatabase(iDatabase);
            return iRequestedApplication;

        }


        /// <summary>
        /// creation of empty builder.
        /// </summary>
        /// <returns>empty builder</returns>
        protected virtual IUnknownBuilder DoCreateBuilder()
        {
            // Each builder receives the composite in its constructor and the local reference is
            // dropped. Later lookups reach the builders only through QueryInterface on the
            // returned composite.
            ICompositeBuilder oCompositeBuilder = new CompositeBuilder();
            new ApplicationHeaderBuilder(oCompositeBuilder);
            new CommProDeviceAppsBuilder(oCompositeBuilder);
            new NetworkProfileBuilder(oCompositeBuilder);
            new FwDatabaseBuilder(oCompositeBuilder);
            return oCompositeBuilder;
        }


        /// <summary>
        /// load an application from disk.
        /// </summary>
        /// <param name="strFileName">path to application file</param>
        /// <param name="oParseContext">Parsing context information</param>
        /// <param name="oParseEventHandler">Parsing event handler for providing progression notifications</param>
        /// <returns>the loaded application</returns>
        public IApplication LoadApplication(string strFileName, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            IApplication oApplication = null;
            try
            {

                // A missing file throws FileNotFoundException here, and the catch below wraps it
                // like any other failure.
                FileInfo oFileInfo = new FileInfo(strFileName);
                if (!oFileInfo.Exists)
                {
                    throw new FileNotFoundException("Unable to Load application", strFileName);
                }
                using (Stream iStream = oFileInfo.OpenRead())
                {
                    // The stream is closed when the using block ends, before FileName is set.
                    // Errors from the stream overload arrive already wrapped in
                    // ApplicationLoadException and get wrapped a second time by this method.
                    oApplication = LoadApplication(iStream, oParseContext, oParseEventHandler);
                }
                if (oApplication != null)
                {
                    // Only this file-path overload records FileName on the application; the stream
                    // overload leaves it unset.
                    oApplication.FileName = strFileName;
                }
            }
            catch (System.Exception exc)
            {
                string strMessage = "An error occured loading the application " + strFileName;
                throw new ApplicationLoadException(strMessage, exc);
            }
            return oApplication;
        }


        /// <summary>
        /// load an application from disk.
        /// </summary>
        /// <param name="apdStream">path to application file</param>
        /// <param name="oParseContext">Parsing context information</param>
        /// <param name="oParseEventHandler">Parsing event handler for providing progression notifications</param>
        /// <returns>the loaded application</returns>
        public IApplication LoadApplication(Stream apdStream, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            IApplication oApplication = null;
            System.Version oVersion = null;

            try
            {
                // The whole stream is read into one XPathDocument, which serves both version
                // detection and every section parser.
                XPathDocument oXPathDocument = new XPathDocument(apdStream);
                oVersion = GetApdVersion(oXPathDocument);

                IUnknownBuilder oBuilder = this.DoCreateBuilder();

                pLoadApplicationParts(oXPathDocument, oVersion, oBuilder, oParseContext, oParseEventHandler);

                // The builder is created and fully parsed before DoCreateApplication reads its
                // results.
                oApplication = DoCreateApplication(oBuilder, oVersion, oParseContext);

                // ParsingCompleted, with value 0, is raised only after the application was created
                // without an exception.
                if (oParseEventHandler != null)
                {
                    // parsing has finished
                    oParseEventHandler.HandleEvent(eParseEvent.ParsingCompleted, 0);
                }
            }
            catch (System.Exception exc)
            {
                string strMessage = "An error occured loading the application";
                throw new ApplicationLoadException(strMessage, exc);
            }

            return oApplication;

        }


        /// <summary>
        /// Parse the application
        /// </summary>
        /// <param name="oXPathDocument">application XML document</param>
        /// <param name="oVersion">Apd Version</param>
        /// <param name="oBuilder">Object handling parsing of all sections</param>
        /// <param name="oParseContext">Parsing context data</param>
        /// <param name="oParseEventHandler">Handles any events that are generated during parsing</param>
        protected void pLoadApplicationParts(XPathDocument oXPathDocument, System.Version oVersion, IUnknownBuilder oBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // Sections are parsed in a fixed order: header, network profile, N2 profile, device
            // applications, then the firmware database (Export section). A section is parsed only
            // if the builder exposes the matching interface.
            ISectionParser oParser = null;

            if (oBuilder.QueryInterface<IApplicationHeaderBuilder>() != null)
            {
                // For most sections the registry picks the parser by section ID and APD version.
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.ApplicationHeader, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            if (oBuilder.QueryInterface<INetworkProfileBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.NetworkProfile, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            if (oBuilder.QueryInterface<IN2ProfileBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.N2Profile, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            if (oBuilder.QueryInterface<IDeviceAppsBuilder>() != null)
            {
                // Different type of Parser here 
                oParser = new CommProDeviceAppsParserV5(); 
                // Device applications always use CommProDeviceAppsParserV5, whatever the APD
                // version, instead of a registry lookup.
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }

            if (oBuilder.QueryInterface<IFwDatabaseBuilder>() != null)
            {
                oParser = ParserRegistry.GetInstance().Find(eApdSectionID.Export, oVersion);
                oParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
            }
        }
    }
}
