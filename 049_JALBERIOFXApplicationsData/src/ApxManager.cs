/*
 * Saves application templates to XML and loads them back, either as a full template or as only its
 * conditions. Save builds a TemplateInfo node (revision, GUID, conditions) and passes it to the
 * base class's pSaveApplication. Loading reads the stream into an XPathDocument, reads the
 * document version, and creates a composite builder with template and condition builders added.
 * Section parsers from ParserRegistry then fill those builders for that version.
 * DoCreateApplication, or DoCreateConditionContainer, then pulls each builder's result and
 * assembles the object, and any event handler is sent READY_TO_USE.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using System.IO;
using System.Collections.Generic;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Resources;
using JALBERIO.FX.Common;
using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Events;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Services;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Macro;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Conditions;

namespace JALBERIO.FX.Applications.Data
{
	public class ApxManager : ApdManager
	{
		/// <summary>
		/// Writes the template together with its conditions and with key remapping on; if
		/// pSaveApplication returns null, no file is written.
		/// </summary>
		public static void Save(IApplicationTemplate oFxApp, string strFileName, eFileFormat eFormat)
		{
			XmlNode oTemplateNode = SaveTemplateNode(oFxApp,true);
			XmlDocument oXmlDoc = ApdManager.pSaveApplication(oFxApp, eFormat,null,oTemplateNode, true);

			if (oXmlDoc != null)
			{
				oXmlDoc.Save(strFileName);
			}
		}

		/// <summary>
		/// Produces a TemplateInfo element carrying Revision and GUID attributes, plus, when
		/// requested and present, a Conditions child holding one Condition per condition, each with
		/// a Name attribute and an Expression child. The element belongs to its own new
		/// XmlDocument, not to the caller's document.
		/// </summary>
		public static XmlNode SaveTemplateNode(IApplicationTemplate oFxApp, bool saveConditions)
		{
			XmlDocument strObjs = new XmlDocument();

			strObjs.LoadXml("<TemplateInfo></TemplateInfo>");

			XmlElement oTemplateInfo = strObjs.DocumentElement;
			oTemplateInfo.SetAttribute("Revision", oFxApp.Revision);
			oTemplateInfo.SetAttribute("GUID", oFxApp.Guid);

			if ((saveConditions) && (oFxApp.Conditions != null))
			{
				XmlElement oConditionsNode = XmlUtility.AddNode(strObjs,oTemplateInfo, "Conditions");
				foreach (ICondition oCondition in oFxApp.Conditions.Conditions)
				{
					XmlElement oConditionNode = XmlUtility.AddNode(strObjs,oConditionsNode,"Condition");
					oConditionNode.SetAttribute("Name",oCondition.Name);
					XmlUtility.AddNode(strObjs,oConditionNode,"Expression",oCondition.Expression);
				}
			}
			return oTemplateInfo;
		}

		/// <summary>
		/// Returns a new MemoryStream positioned at the start; the caller owns it and should
		/// dispose it.
		/// </summary>
		public static Stream Serialize(IApplication oFxApp, eFileFormat eFormat,XmlNode oXmlNodeExport,XmlNode oTemplateInfoNode, bool bRemapKeys)
		{
			Stream oStream = null;
			XmlDocument oXmlDoc = ApdManager.pSaveApplication(oFxApp, eFormat,oXmlNodeExport,oTemplateInfoNode, bRemapKeys);

			// UTF-8 encoding keeps every character of the XML, so names and expressions
			// round-trip through this stream.
			oStream = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(oXmlDoc.OuterXml));
			return oStream;
		}

		/// <summary>
		/// Reader settings used for every load: DTD declarations are skipped and no external
		/// resource is resolved while reading.
		/// </summary>
		private static XmlReaderSettings pCreateReaderSettings()
		{
			XmlReaderSettings oSettings = new XmlReaderSettings();
			oSettings.DtdProcessing = DtdProcessing.Ignore;
			oSettings.XmlResolver = null;
			return oSettings;
		}

		#region LoadTemplateApplication()

		public IApplicationTemplate LoadTemplateApplication(Stream oStream, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			IApplicationTemplate oFxApp = null;
			Version oVersion = null;

			XPathDocument oXPathDocument;
			// The whole document is loaded into memory, so the reader can be closed before parsing
			// starts.
			using (XmlReader oReader = XmlReader.Create(oStream, pCreateReaderSettings()))
			{
				oXPathDocument = new XPathDocument(oReader);
			}

			// Retrieve source document version
			oVersion = ApdManager.GetApdVersion(oXPathDocument);

			// Create builder for the application parts, and associates the builder
			// to application specific classes, which are parsed from XML document.
			IUnknownBuilder oBuilder = this.DoCreateBuilder();
			// Application sections are parsed first, then template info and conditions, and all of
			// them fill the same composite builder before any result is read.
			this.pLoadApplicationParts(oXPathDocument, oVersion, oBuilder,oParseContext,oParseEventHandler);
			this.pLoadTemplateParts(oXPathDocument, oVersion, oBuilder, oParseContext, oParseEventHandler);
			IApplication oBaseApp = this.DoCreateApplication(oBuilder,oVersion,oParseContext);

			// Fails through Check.Ensure if DoCreateApplication gives anything other than an
			// IApplicationTemplate.
			Check.Ensure(oBaseApp is IApplicationTemplate);
			oFxApp = oBaseApp as IApplicationTemplate;

			// Send document ready to use
			if (oParseEventHandler != null)
			{
				oParseEventHandler.HandleEvent(eParseEvent.READY_TO_USE, 0);
			}

			return oFxApp;
		}

        /// <summary>
        /// Throws FileNotFoundException before opening the file if it is missing.
        /// </summary>
        public IApplicationTemplate LoadTemplateApplication(string strFileName, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			IApplicationTemplate oFxApp = null;

			FileInfo oFileInfo = new FileInfo(strFileName);
			if(!oFileInfo.Exists)
			{
				throw new FileNotFoundException("Unable to Load application template ", strFileName);
			}

			using (Stream oStream = oFileInfo.OpenRead())
			{
				oFxApp = this.LoadTemplateApplication(oStream, oParseContext, oParseEventHandler);
			}

            // FileName is set only after the stream is closed, and only on a successful load.
            if (oFxApp != null)
            {
                (oFxApp as IApplication).FileName = strFileName;
            }

			return oFxApp;
		}

		/// <summary>
		/// Loads only the header, network profile and conditions sections, so the returned
		/// container carries the file's conditions without building device applications.
		/// </summary>
		public IConditionContainer LoadConditionContainer(string strFileName, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			IConditionContainer oConditionContainer = null;

			FileInfo oFileInfo = new FileInfo(strFileName);
			if(!oFileInfo.Exists)
			{
				throw new FileNotFoundException();
			}

			Version oVersion = null;

			using (Stream oStream = oFileInfo.OpenRead())
			{
				XPathDocument oXPathDocument;
				using (XmlReader oReader = XmlReader.Create(oStream, pCreateReaderSettings()))
				{
					oXPathDocument = new XPathDocument(oReader);
				}
				// Retrieve source document version
				oVersion = ApdManager.GetApdVersion(oXPathDocument);

				// Create builder for the application parts, and associates the builder
				// to application specific classes, which are parsed from XML document.
				IUnknownBuilder oBuilder = this.DoCreateBuilder();
				this.pLoadConditionsParts(oXPathDocument, oVersion, oBuilder,oParseContext,oParseEventHandler);
				// Runs while the file stream is still open; the XPathDocument already holds the
				// whole document.
				oConditionContainer = this.DoCreateConditionContainer(oBuilder,oVersion,oParseContext);

				// Send document ready to use
				if (oParseEventHandler != null)
				{
					oParseEventHandler.HandleEvent(eParseEvent.READY_TO_USE, 0);
				}
			}

			return oConditionContainer;
		}
		/// <summary>
		/// TemplateInfoBuilder and ConditionsBuilder are handed the composite at construction;
		/// TemplateInfoBuilder registers its interfaces there through UnknownBuilder, which is how
		/// QueryInterface finds it later, so the locals need no further use.
		/// </summary>
		protected override IUnknownBuilder DoCreateBuilder()
		{
			ICompositeBuilder oCompositeBuilder = base.DoCreateBuilder() as ICompositeBuilder;
			TemplateInfoBuilder oTemplateInfoBuilder = new TemplateInfoBuilder(oCompositeBuilder);
			ConditionsBuilder oConditionsBuilder = new ConditionsBuilder(oCompositeBuilder);

			return oCompositeBuilder;
		}

		/// <summary>
		/// Assembles the template from each builder's result: the header creates the template, the
		/// address book, hardware resources, services, continuations and network profile are loaded
		/// into it, and device applications get their events, trends and displays.
		/// </summary>
		protected override IApplication DoCreateApplication(IUnknownBuilder oUnknownBuilder, Version oVersion, IParseContext oParseContext)
		{
			// Build ApplicationHeader
			IApplicationHeader oFxAppHeader = oUnknownBuilder.QueryInterface<IApplicationHeaderBuilder>().GetResult();
			IApplicationFactory oAppFactory = FactoryRepository.GetFactory<IApplicationFactory>();
			IApplicationTemplate oFxApp = oAppFactory.CreateApplicationTemplate(oFxAppHeader);

			IDeviceAppsBuilder oDeviceAppBuilder = oUnknownBuilder.QueryInterface<IDeviceAppsBuilder>();
			IEnumerable<IDeviceApplication> aoDeviceApps = oDeviceAppBuilder.GetDeviceApplications();

			// Events, trends and displays are keyed by device application key, and each is matched
			// to an application in the loop below.
			IDictionary<string, IList<IEvent>> adicEvents = oUnknownBuilder.QueryInterface<IEventsBuilder>().GetResult();
			IDictionary<string, ITrendContainer> adicTrends = oUnknownBuilder.QueryInterface<ITrendsBuilder>().GetResult();
			IDictionary<string, IDisplays> adicDisplays = oUnknownBuilder.QueryInterface<IDisplaysBuilder>().GetResult();
			IAddressBook oFxAddressBook = oUnknownBuilder.QueryInterface<IAddressBookBuilder>().GetResult();
			IHWResources oFxResources = oUnknownBuilder.QueryInterface<IHwResourcesBuilder>().GetResult();
			IServices oFxServices = oUnknownBuilder.QueryInterface<IServicesBuilder>().GetResult();

			oFxApp.LoadAddressBook(oFxAddressBook);
			oFxApp.LoadHwResources(oFxResources);
			oFxApp.LoadServices(oFxServices);

			(oFxApp as IContainerElement).LoadContinuations(oDeviceAppBuilder.GetContinuations());

			// Build Profiles
			oFxApp.LoadProfile(oUnknownBuilder.QueryInterface<INetworkProfileBuilder>().GetResult());
			// Each protocol profile is set only if its builder produced one; a document without
			// N2, LON or BACnet data leaves that slot untouched.
			IN2Profile oFxN2Profile = oUnknownBuilder.QueryInterface<IN2ProfileBuilder>().GetResult();

			if (null != oFxN2Profile)
			{
				oFxApp.NetworkProfile.SetProtocolProfile(oFxN2Profile);
			}

			ILONProfile oFxLonProfile = oUnknownBuilder.QueryInterface<ILONProfileBuilder>().GetResult();

			if (null != oFxLonProfile)
			{
				oFxApp.NetworkProfile.SetProtocolProfile(oFxLonProfile);
			}

			JALBERIO.FX.Profiles.BACnet.Interfaces.IBACnetProfile bacProfile = oUnknownBuilder.QueryInterface<IBACnetProfileBuilder>
				().GetResult();
			if (null != bacProfile)
			{
				oFxApp.NetworkProfile.SetProtocolProfile(bacProfile);
			}

			// Put content into Device Application
			foreach (IDeviceApplication oDeviceApp in aoDeviceApps)
			{
				// Each device application is linked to the template before being added to its
				// collection.
				oDeviceApp.SetApplication(oFxApp);
				oFxApp.DeviceApplications.Add(oDeviceApp);

				if (adicEvents.ContainsKey(oDeviceApp.Key))
				{
					oDeviceApp.LoadEvents(adicEvents[oDeviceApp.Key]);
				}

				if (adicTrends.ContainsKey(oDeviceApp.Key))
				{
					oDeviceApp.LoadTrends(adicTrends[oDeviceApp.Key]);
				}

				// Only the Locale and Remote settings are copied onto the device application's own
				// Displays; the parsed IDisplays object is not kept.
				if (adicDisplays.ContainsKey(oDeviceApp.Key))
				{
					IDisplays oDisplays = adicDisplays[oDeviceApp.Key];
					oDeviceApp.Displays.Locale = oDisplays.Locale;
					oDeviceApp.Displays.Remote = oDisplays.Remote;
				}
			}

			INetworkStructure oFxNetworkStructure = oUnknownBuilder.QueryInterface<IDeviceNetworkStructureBuilder>().GetResult();
			oFxApp.LoadNetworkStructure(oFxNetworkStructure);

			// Only documents with major version below 6 are calibrated: version 5.2 is, while 6.0
			// and later are loaded as stored.
			if (oVersion.Major < 6)
			{
				EuristicGraphicalCalibrator.Calibrate(oFxApp as IContainerElement);
			}

			// Template info is optional; with no TemplateInfo section the builder returns null and
			// revision and GUID stay unset.
			ITemplateInfo oTemplInfo = oUnknownBuilder.QueryInterface<ITemplateInfoBuilder>().GetResult();
			if (oTemplInfo != null)
			{
				oFxApp.LoadTemplateInfo(oTemplInfo.Revision,oTemplInfo.Guid);
			}

			IConditionContainer oConditions = oUnknownBuilder.QueryInterface<IConditionsBuilder>().GetResult();
			oFxApp.LoadConditions(oConditions);

			return oFxApp;
		}

		/// <summary>
		/// Returns only the parsed conditions; the header is still read and an application is
		/// created from it through the factory.
		/// </summary>
		protected IConditionContainer DoCreateConditionContainer(IUnknownBuilder oUnknownBuilder, Version oVersion, IParseContext oParseContext)
		{
			IConditionContainer oConditionContainer = null;

			// Build ApplicationHeader
			IApplicationHeader oFxAppHeader = oUnknownBuilder.QueryInterface<IApplicationHeaderBuilder>().GetResult();
			IApplicationFactory oAppFactory = FactoryRepository.GetFactory<IApplicationFactory>();
			oAppFactory.CreateApplication(oFxAppHeader);

			oConditionContainer = oUnknownBuilder.QueryInterface<IConditionsBuilder>().GetResult();

			return oConditionContainer;
		}

		/// <summary>
		/// Each section is parsed only if the builder chain answers QueryInterface for that
		/// section's builder; ParserRegistry picks the parser for the document version.
		/// </summary>
		private void pLoadConditionsParts(XPathDocument oXPathDocument, Version oVersion, IUnknownBuilder oBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			ISectionParser oSectionParser = null;

			// Parse for application common data
			oSectionParser = null;
			if (oBuilder.QueryInterface<IApplicationHeaderBuilder>() != null)
			{
				oSectionParser = ParserRegistry.GetInstance().Find(eApdSectionID.ApplicationHeader, oVersion);
				oSectionParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
			}

			// Parse for profile data
			oSectionParser = null;
			if (oBuilder.QueryInterface<INetworkProfileBuilder>() != null)
			{
				oSectionParser = ParserRegistry.GetInstance().Find(eApdSectionID.NetworkProfile, oVersion);
				oSectionParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
			}
			// Parse for conditions group data
			oSectionParser = null;
			if (oBuilder.QueryInterface<IConditionsBuilder>() != null)
			{
				oSectionParser = ParserRegistry.GetInstance().Find(eApdSectionID.Conditions, oVersion);
				oSectionParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
			}
		}

		/// <summary>
		/// Parses template info and then conditions into the same builder that
		/// pLoadApplicationParts filled.
		/// </summary>
		private void pLoadTemplateParts(XPathDocument oXPathDocument, Version oVersion, IUnknownBuilder oBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			ISectionParser oSectionParser = null;
			// Parse for Template info data
			oSectionParser = null;
			if (oBuilder.QueryInterface<ITemplateInfoBuilder>() != null)
			{
				oSectionParser = ParserRegistry.GetInstance().Find(eApdSectionID.Template, oVersion);
				oSectionParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
			}
			// Parse for conditions group data
			oSectionParser = null;
			if (oBuilder.QueryInterface<IConditionsBuilder>() != null)
			{
				oSectionParser = ParserRegistry.GetInstance().Find(eApdSectionID.Conditions, oVersion);
				oSectionParser.Parse(oXPathDocument, oBuilder, oParseContext, oParseEventHandler);
			}
		}

		#endregion
	}
}
