/*
 * Edits the application points of one selected device application in a modal form with two tree
 * grids: network items in the supervisor grid, and device items and objects in the internal grid.
 * Grid handlers change only working copies of the application, events, trends and conditions.
 * ApplyChanges deep-copies these into committed fields under a lock on the working application;
 * the first call comes from a background worker started when the form loads. The Xml*String
 * properties serialize the committed state, including data kept for the other device applications.
 * Type, persistency and type-override changes rebuild linked items, drop dependent data and undo
 * themselves when limits overflow.
 */
namespace JALBERIO.FX.UI.AppPointPlugIn
{
    using JALBERIO.FX.Application.Data;
    using JALBERIO.FX.Objects;
    using JALBERIO.FX.Trends;
    using JALBERIO.FX.Types;
    using System.Diagnostics;
    using System.IO;
    using System.ComponentModel;
    using System;
    using System.Collections.Generic;
    using System.Text;
    using System.Xml;
    using JALBERIO.FX.Events;
    using JALBERIO.Common.Network;
    using JALBERIO.Common.Events;
    using JALBERIO.FX.Devices;
    using JALBERIO.FX.Profiles;
    using JALBERIO.FX.Applications;
    using System.Drawing;
    using System.Collections;
    using JALBERIO.Common.Types;
    using JALBERIO.Common.Items;
	using JALBERIO.Common.Conditions;
	using System.Runtime.Serialization;
	using System.Runtime.Serialization.Formatters.Binary;
	using JALBERIO.Common.UoM;
	using JALBERIO.Common.Utilities;
	using System.Windows.Forms;
	using Application = JALBERIO.FX.Applications.Application;
	using Type = JALBERIO.Common.Types.Type;
	using BaseItem = JALBERIO.FX.Common.BaseItem;
	using DBConnections = JALBERIO.Common.DBConnections;

	/// <summary>
	/// Holds two copies of each edited object. The working copy (names with Temp) is what the grid
	/// handlers mutate. The committed copy is refreshed by ApplyChanges or the Load* methods and is
	/// read by the Xml*String properties and SaveToFile. Events and trends of device applications
	/// other than the selected one are kept per device key, so they can be written back next to the
	/// selected device's data.
	/// </summary>
	public class AppPointPlugInSvr
	{
		/// <summary>
		/// The path to the conditions profile.
		/// </summary>
		public const string XML_CONDITIONS_PROFILE = "//Configuration/Conditions";

		/// <summary>
		/// Cache of built devices shared by all instances. It is keyed by trimmed device name and
		/// firmware version and is filled lazily by GetDevice.
		/// </summary>
		private static Dictionary<string, Device> m_oDevicesDictionary = null;
		/// <summary>
		/// Each constructor sets this field, so GetInstance returns the most recently constructed
		/// server.
		/// </summary>
		private static AppPointPlugInSvr m_oInstance = null;
		/// <summary>
		/// Represents the delegate for the item changed event.
		/// </summary>
		/// <param name="strItemKey">The key of the item that has been changed.</param>
		/// <param name="eItemChangedContext">The event context associated with the item that has been changed.</param>
		/// <param name="oItemData">An eventual object containing the item's data.</param>
		/// <param name="nItemChangedEventHandlerRetValue">The eventual response returned from the event handler to the event's raiser.</param>
		public delegate void ItemChanged(string strItemKey, ItemChangedContext eItemChangedContext, object oItemData, out int nItemChangedEventHandlerRetValue);
		/// <summary>
		/// Occurs when an item has been changed.
		/// </summary>
		/// <returns>The key of the item that has been changed, the event context associated with the item that has been changed and an eventual object containing the item's data.</returns>
		public event ItemChanged OnItemChanged;

		/// <summary>
		/// Maximum length of a generated event name. Longer full item names are cut to their first
		/// 30 characters.
		/// </summary>
		private int K_MAX_EVENT_NAME_LENGTH = 30;
		/// <summary>
		/// The same cut applies to generated trend names; for example, a 42-character item name
		/// keeps only its first 30 characters.
		/// </summary>
		private int K_MAX_TREND_NAME_LENGTH = 30;

		private string m_strObjectsPath = null;
		/// <summary>
		/// Icon bitmaps of native objects, keyed by upper-case object name. The dictionary is
		/// created on first use by GetNativeObjectImage.
		/// </summary>
		private Dictionary<string, Bitmap> m_oImagesDictionary = null;
		/// <summary>
		/// True unless a marker file exists at construction. When false, a network item name needs
		/// to be unique only among items of the same kind (NVs or CPs).
		/// </summary>
		private bool m_bAbsoluteNameUniqueness = true;
		/// <summary>
		/// Records whether the last ApplyChanges call came from a user click. LaunchPlugIn treats a
		/// set flag as acceptance even when the dialog result is not OK.
		/// </summary>
		private bool m_bApplyPressed = false;
		private MeasureSystem m_eMeasureSystem;

		private AppPointPlugInFrm m_oPluginForm = null;
		private DeviceApplication m_oSelectedDevApp = null;
		/// <summary>
		/// Working application changed by grid edits. It is also the object locked while
		/// ApplyChanges copies it.
		/// </summary>
		private Application m_oTempFxApp = null;
		/// <summary>
		/// Committed deep copy of the working application, made by ApplyChanges and null until the
		/// first call. The trend and event handlers compare against it to decide whether earlier
		/// settings can be restored.
		/// </summary>
		private Application m_oFxApp = null;
		/// <summary>
		/// Working and committed condition containers. The committed one is a deep copy taken by
		/// ApplyChanges or LoadConditions, and it is what XmlConditionsString serializes.
		/// </summary>
		private IConditionContainer m_TempConditions = null;
		private IConditionContainer m_Conditions = null;
		private string m_strSelectedDevAppKey = null;
		/// <summary>
		/// Builds event collections from XML and saves them back. One instance serves the selected
		/// device and all the others.
		/// </summary>
		private ApxEventMngrAttrBase m_oEventManager = new ApxEventMngrAttrBase();
		private TrendMngrAttrBase m_oTrendManager = new TrendMngrAttrBase();
		private EventsCollection m_oEvents = null;
		private EventsCollection m_oTempEvents = null;
		private TrendsCollection m_oTrends = null;
		private TrendsCollection m_oTempTrends = null;
		private TypeInfoDictionary m_oTypeInfo = null;
		private TypeBuilderEx m_oTypeBuilder = null;
		private bool m_bForceJITCompile = false;
		/// <summary>
		/// Events of the other device applications, keyed by device application key. The Temp
		/// dictionary is pruned on type changes and deep-copied into the committed one by
		/// ApplyChanges.
		/// </summary>
		private Dictionary<string, EventsCollection> m_oTempDictOtherEvents = new Dictionary<string, EventsCollection>();
		private Dictionary<string, EventsCollection> m_oDictOtherEvents = new Dictionary<string, EventsCollection>();
		/// <summary>
		/// Trends of the other device applications, with the same working and committed roles as
		/// the event dictionaries above.
		/// </summary>
		private Dictionary<string, TrendsCollection> m_oTempDictOtherTrends = new Dictionary<string, TrendsCollection>();
		private Dictionary<string, TrendsCollection> m_oDictOtherTrends = new Dictionary<string, TrendsCollection>();
		/// <summary>
		/// Raw inner XML of each device's TrendEvent element, keyed by device key. It is never
		/// parsed; XmlTrendsString only copies it back into the Trends_Area element.
		/// </summary>
		private Dictionary<string, string> m_oDictTrendEvents = new Dictionary<string, string>();

		/// <summary>
		/// Set once by the full constructor from the selected device and the number of device
		/// applications. It decides which grids, rows and tooltips are shown.
		/// </summary>
		private PlugInTypes m_ePlugInType;

		/// <summary>
		/// Light constructor that sets up only the unit system, object path, type builders and
		/// working application. It picks no selected device and loads no events, trends or
		/// conditions, so members that use them need the Load* methods.
		/// </summary>
		public AppPointPlugInSvr(Object oFxApp, string strUnitSystem, string strFXBuilderRootDir)
		{
			m_bForceJITCompile = false;
			m_oInstance = this;
			m_eMeasureSystem = MeasureSystem.SI;
			// Any unit system string other than "US", including null, leaves the SI default.
			if (strUnitSystem == "US")
				m_eMeasureSystem = MeasureSystem.US;
			DBConnections oDBConnections = new DBConnections(strFXBuilderRootDir);
			m_strObjectsPath = oDBConnections.ObjectsPath;
			m_oTypeBuilder = TypeBuilderEx.GetInstance(oDBConnections.SNVTFile);
			m_oTypeInfo = TypeInfoDictionary.GetInstance(oDBConnections.TypeDefaultsFile);
			m_oTempFxApp = (Application)oFxApp;
		}

		/// <summary>
		/// Full constructor. It parses the events and trends XML of all devices, splitting the
		/// selected device's data from the others', builds the working conditions, resolves the
		/// selected device application and sets the plug-in type. The committed copies stay null
		/// until ApplyChanges, which runs when the form loads, or a Load* call.
		/// </summary>
		public AppPointPlugInSvr(Object oFxApp, string strSelectedDevAppKey, string strUnitSystem, string strFXBuilderRootDir, string strXmlEvents, string strXmlTrends, string strXmlConditions, bool bForceJITCompile)
		{
			m_bForceJITCompile = bForceJITCompile;
			// Name uniqueness is absolute unless the marker file is present.
			m_bAbsoluteNameUniqueness = !System.IO.File.Exists("C:\\NOT_UNIQUE_NAME.txt");
			XmlDocument oTrendsXmlDocument = null;
			bool bFound = false;
			string strKey = null;
			m_oInstance = this;
			m_eMeasureSystem = MeasureSystem.SI;
			if (strUnitSystem == "US")
				m_eMeasureSystem = MeasureSystem.US;
			DBConnections oDBConnections = new DBConnections(strFXBuilderRootDir);
			m_strObjectsPath = oDBConnections.ObjectsPath;
			m_oTypeBuilder = TypeBuilderEx.GetInstance(oDBConnections.SNVTFile);
			m_oTypeInfo = TypeInfoDictionary.GetInstance(oDBConnections.TypeDefaultsFile);
			m_oTempFxApp = (Application)oFxApp;
			// An empty or null conditions string gives an empty container from ConditionFactory.
			if (!string.IsNullOrEmpty(strXmlConditions)) {
				m_TempConditions = pCreateConditionArea(strXmlConditions, m_oTempFxApp.NetworkProfile);
			} else
				m_TempConditions = new ConditionFactory().CreateConditionContainer();
			oTrendsXmlDocument = new XmlDocument();
			// With no resolver, references to external resources inside the XML are not fetched.
			oTrendsXmlDocument.XmlResolver = null;
			bFound = false;
			// The expected shape is a root element whose children are device nodes, each with a
			// Key attribute and an optional Events element. A root with no children counts as no
			// events.
			if (strXmlEvents != "") {
				oTrendsXmlDocument.LoadXml(strXmlEvents);
				bFound = (oTrendsXmlDocument.DocumentElement.FirstChild != null);
			}
			if (bFound)
			{
				foreach (XmlNode oDevNode in oTrendsXmlDocument.DocumentElement.ChildNodes)
				{
					EventsCollection oOtherEvents = null;
					// A device node without a Key attribute throws when its value is read, and a
					// repeated key among the other devices makes Dictionary.Add throw.
					strKey = oDevNode.Attributes["Key"].Value;
					XmlNode oEventsNode = oDevNode.SelectSingleNode("Events");
					if (strKey != strSelectedDevAppKey)
					{
						// Other devices without an Events element still get an empty collection,
						// so XmlEventsString writes them back with an empty Events element.
						if (oEventsNode == null)
							oOtherEvents = new EventsCollection();
						else
							oOtherEvents = m_oEventManager.Build((XmlElement)oEventsNode);
						m_oTempDictOtherEvents.Add(strKey, oOtherEvents);
					}
					else
					{
						m_oTempEvents = m_oEventManager.Build((XmlElement)oEventsNode);
					}
				}
				// If the selected device was not listed, it starts with an empty event collection.
				if (m_oTempEvents == null)
					m_oTempEvents = new EventsCollection();
			}
			else
			{
				m_oTempEvents = new EventsCollection();
			}
			oTrendsXmlDocument = new XmlDocument();
			oTrendsXmlDocument.XmlResolver = null;
			bFound = false;
			if (strXmlTrends != "")
			{
				oTrendsXmlDocument.LoadXml(strXmlTrends);
				// bFound is set only when the root has at least one child.
				if (oTrendsXmlDocument.DocumentElement.FirstChild != null)
				{
					bFound = true;
				}
			}
			if (bFound)
			{
				foreach (XmlNode oDevNode in oTrendsXmlDocument.DocumentElement.ChildNodes)
				{
					TrendsCollection oTrendsArea = null;
					strKey = oDevNode.Attributes["Key"].Value;
					// The TrendEvent XML is kept for every device, the selected one included, and
					// it is stored before the device's trends are parsed.
					XmlNode oXmlTrendEventNode = oDevNode.SelectSingleNode("Trends_Area/TrendEvent");
					if (oXmlTrendEventNode != null)
					{
						m_oDictTrendEvents.Add(strKey, oXmlTrendEventNode.InnerXml);
					}
					XmlNode oXmlTrendsNode = oDevNode.SelectSingleNode("Trends_Area");
					// A device without a Trends_Area element gets no entry in the other-trends
					// dictionary, so XmlTrendsString will not write it back.
					if (oXmlTrendsNode != null)
					{
						if (strKey != strSelectedDevAppKey)
						{
							oTrendsArea = m_oTrendManager.Build((XmlElement)oXmlTrendsNode);
							m_oTempDictOtherTrends.Add(strKey, oTrendsArea);
						}
						else
						{
							m_oTempTrends = m_oTrendManager.Build((XmlElement)oXmlTrendsNode);
						}
					}
				}
				if (m_oTempTrends == null)
					m_oTempTrends = new TrendsCollection();
			}
			else
				m_oTempTrends = new TrendsCollection();

			m_strSelectedDevAppKey = strSelectedDevAppKey;
			// The device application is looked up by the part of the key before the first
			// separator, so a full item key resolves as well.
			m_oSelectedDevApp = pRetrieveDeviceApp(m_oTempFxApp, m_strSelectedDevAppKey);
			// The plug-in is Master when the selected device is a master device. Otherwise it is
			// StandAlone when this is the only device application, and Slave when there are
			// others. Example: two device applications with a non-master device selected give
			// Slave.
			if (this.IsMasterDevice((Device)m_oSelectedDevApp.Device)) {
				m_ePlugInType = PlugInTypes.Master;
			} else if (m_oTempFxApp.DeviceApplications.Count == 1) {
				m_ePlugInType = PlugInTypes.StandAlone;
			} else {
				m_ePlugInType = PlugInTypes.Slave;
			}
		}

		/// <summary>
		/// Gets the conditions dump as XML string.
		/// </summary>
		/// <returns>The conditions XML string.</returns>
		public string XmlConditionsString
		{
			// Serializes the committed conditions. These are null until ApplyChanges or
			// LoadConditions has run.
			get
			{
				ConditionAreaBuilder oConditionAreaBuilder = new ConditionAreaBuilder();
				XmlNode oConditionAreaElement = oConditionAreaBuilder.Save(this.m_Conditions);
				return oConditionAreaElement.OuterXml;
			}
		}

		/// <summary>
		/// Gets the trends dump as XML string.
		/// </summary>
		/// <returns>The trends XML string.</returns>
		public string XmlTrendsString
		{
			// Builds a Devices element with one Device element per device, each carrying a Key
			// attribute. The selected device comes first, then each other device in dictionary
			// order. Each Device element holds the node produced by SaveTrends in the current unit
			// system, "US" or "SI".
			get
			{
				XmlDocument oXmlDocument = new XmlDocument();
				XmlNode oDevicesNode = null;
				XmlNode oDeviceNode = null;
				XmlNode oTrendsNode = null;
				XmlNode oTrendEventNode = null;
				XmlAttribute oKeyAttr = null;
				XmlNode oXmlTrendsArea = null;

				oDevicesNode = (XmlNode)oXmlDocument.CreateElement("Devices");
				oXmlDocument.AppendChild(oDevicesNode);

				oDeviceNode = oXmlDocument.CreateElement("Device");
				oDevicesNode.AppendChild(oDeviceNode);

				oKeyAttr = oXmlDocument.CreateAttribute("Key");
				oKeyAttr.Value = m_strSelectedDevAppKey;
				oDeviceNode.Attributes.Append(oKeyAttr);

				/* Save trends of selected device */
				oTrendsNode = m_oTrendManager.SaveTrends(oXmlDocument, m_oTrends, this.m_eMeasureSystem == MeasureSystem.US ? "US" : "SI");
				oDeviceNode.AppendChild(oTrendsNode);

				/* If trend event has been requested save it also */
				if (m_oDictTrendEvents.ContainsKey(m_strSelectedDevAppKey))
				{
					// The saved TrendEvent XML goes inside the Trends_Area element that SaveTrends
					// produced, so this step relies on that element being a child of the device
					// node.
					oXmlTrendsArea = oDeviceNode.SelectSingleNode("Trends_Area");
					oTrendEventNode = oXmlDocument.CreateElement("TrendEvent");
					oXmlTrendsArea.AppendChild(oTrendEventNode);
					oTrendEventNode.InnerXml = m_oDictTrendEvents[m_strSelectedDevAppKey];
				}

				/* Save trends of all other devices */
				foreach (string strDevKey in m_oDictOtherTrends.Keys)
				{
					TrendsCollection oTrendsArea = m_oDictOtherTrends[strDevKey];
					oDeviceNode = oXmlDocument.CreateElement("Device");
					oDevicesNode.AppendChild(oDeviceNode);

					oKeyAttr = oXmlDocument.CreateAttribute("Key");
					oKeyAttr.Value = strDevKey;
					oDeviceNode.Attributes.Append(oKeyAttr);

					oTrendsNode = m_oTrendManager.SaveTrends(oXmlDocument, oTrendsArea, this.m_eMeasureSystem == MeasureSystem.US ? "US" : "SI");
					oDeviceNode.AppendChild(oTrendsNode);

					// If trend event has been requested save it also
					if (m_oDictTrendEvents.ContainsKey(strDevKey))
					{
						oXmlTrendsArea = oDeviceNode.SelectSingleNode("Trends_Area");
						oTrendEventNode = oXmlDocument.CreateElement("TrendEvent");
						oXmlTrendsArea.AppendChild(oTrendEventNode);
						oTrendEventNode.InnerXml = m_oDictTrendEvents[strDevKey];
					}
				}
				return oXmlDocument.OuterXml;
			}
		}

		/// <summary>
		/// Gets the events dump as XML string.
		/// </summary>
		/// <returns>The events XML string.</returns>
		public string XmlEventsString
		{
			// Same layout as XmlTrendsString, but with an Events element per device. m_oEvents
			// must already have been set by ApplyChanges or LoadEvents.
			get
			{
				XmlDocument oXmlDocument = new XmlDocument();
				XmlNode oDevicesNode = (XmlNode)oXmlDocument.CreateElement("Devices");
				XmlNode oDeviceNode = null;
				XmlNode oEventsNode = null;
				XmlAttribute oKeyAttr = null;
				XmlDocument oXmlDoc = null;
				XmlNode oTempNode = null;

				oXmlDocument.AppendChild(oDevicesNode);

				oDeviceNode = oXmlDocument.CreateElement("Device");
				oDevicesNode.AppendChild(oDeviceNode);

				oKeyAttr = oXmlDocument.CreateAttribute("Key");
				oKeyAttr.Value = m_strSelectedDevAppKey;
				oDeviceNode.Attributes.Append(oKeyAttr);

				oEventsNode = oXmlDocument.CreateElement("Events");
				oDeviceNode.AppendChild(oEventsNode);

				// With no events the Events element stays empty. Otherwise only the children of
				// the saved events area are copied in, not its own element. They are built in a
				// scratch document and moved in as text through InnerXml, so no node crosses
				// between documents.
				if (m_oEvents.Count > 0)
				{
					oXmlDoc = new XmlDocument();
					oTempNode = m_oEventManager.SaveEventsArea(oXmlDoc, m_oEvents);
					oEventsNode.InnerXml = oTempNode.InnerXml;
				}

				foreach (string strDevKey in m_oDictOtherEvents.Keys)
				{
					EventsCollection oEvents = m_oDictOtherEvents[strDevKey];
					oDeviceNode = oXmlDocument.CreateElement("Device");
					oDevicesNode.AppendChild(oDeviceNode);

					oKeyAttr = oXmlDocument.CreateAttribute("Key");
					oKeyAttr.Value = strDevKey;
					oDeviceNode.Attributes.Append(oKeyAttr);

					oEventsNode = oXmlDocument.CreateElement("Events");
					oDeviceNode.AppendChild(oEventsNode);

					if (oEvents.Count > 0)
					{
						oXmlDoc = new XmlDocument();
						oTempNode = m_oEventManager.SaveEventsArea(oXmlDoc, oEvents);
						oEventsNode.InnerXml = oTempNode.InnerXml;
					}
				}
				return oXmlDocument.OuterXml;
			}
		}

		/// <summary>
		/// Returns the committed application, which is null before the first ApplyChanges.
		/// </summary>
		public object FxApp
		{
			get
			{
				return m_oFxApp;
			}
		}

		public MeasureSystem MeasureSystem
		{
			get
			{
				return m_eMeasureSystem;
			}
		}

		public TypeBuilderEx TypeBuilder
		{
			get
			{
				return m_oTypeBuilder;
			}
		}

		public PlugInTypes PlugInType
		{
			get
			{
				return m_ePlugInType;
			}
		}

		/// <summary>
		/// True for five fixed numeric type IDs, false for any other. pSetDefault gives values of
		/// these types the whole type's default instead of setting each field, and rows of these
		/// types keep their fields out of the grids. The cast requires an AbstractType.
		/// </summary>
		public static bool IsScheduler(IType oType)
		{
			bool bRetVal = false;
			switch (((AbstractType)oType).NumericID)
			{
				case 40050:
				case 40051:
				case 40060:
				case 40061:
				case 40070:
					bRetVal = true;
					break;
			}
			return bRetVal;
		}

		/// <summary>
		/// Builds the type from its ID and returns its default value as text. In flat format an
		/// enum becomes its numeric value, and a struct becomes its leaf values separated by single
		/// spaces; otherwise the value's ToString is used. Example: a struct whose leaves print as
		/// 2 and 10.5 gives "2 10.5".
		/// </summary>
		public static string GetDefaultValue(string strTypeID, string strFXBuilderRootDir, bool bFlatFormat)
		{
			string strRetVal = null;
			// No field of this class is used, so this works before any instance exists; each call
			// opens its own DBConnections.
			DBConnections oDBConnections = new DBConnections(strFXBuilderRootDir);
			TypeBuilderEx oTypeBuilder = TypeBuilderEx.GetInstance(oDBConnections.SNVTFile);
			JALBERIO.Common.Types.Type oType = oTypeBuilder.Build(strTypeID);
			if (oType is IEnumType)
			{
				if (bFlatFormat)
				{
					JALBERIO.Common.Types.EnumValue oValue = (JALBERIO.Common.Types.EnumValue)((AbstractType)oType).GetDefault();
					strRetVal = oValue.ToNumeric().ToString();
				}
				else
				{
					strRetVal = ((AbstractType)oType).GetDefault().ToString();
				}
			}
			else if (oType is StructType)
			{
				if (bFlatFormat)
				{
					JALBERIO.Common.Types.StructValue oValue = (JALBERIO.Common.Types.StructValue)((AbstractType)oType).GetDefault();
					strRetVal = pGetFlatStringFromStructValue(oValue).Trim();
				}
				else
				{
					strRetVal = ((AbstractType)oType).GetDefault().ToString();
				}
			}
			else			
				strRetVal = ((AbstractType)oType).GetDefault().ToString();
			return strRetVal;
		}

		/// <summary>
		/// Returns the first type of the given type list, as looked up in the type defaults file.
		/// </summary>
		public static string GetDefaultType(string strTypeList, string strFXBuilderRootDir)
		{
			DBConnections oDBConnections = new DBConnections(strFXBuilderRootDir);
			TypeInfoDictionary oTypeInfo = TypeInfoDictionary.GetInstance(oDBConnections.TypeDefaultsFile);
			return oTypeInfo.GetFirstType(strTypeList);
		}

		/// <summary>
		/// Writes the bytes of the embedded startup resource to the file, creating it or
		/// overwriting it.
		/// </summary>
		public static void ExtractAPD(string strFileName)
		{
			FileStream stream = new FileStream(strFileName, FileMode.Create, FileAccess.Write);
			BinaryWriter writer = new BinaryWriter(stream);
			writer.Write(Resources.file_startup_apd);
			writer.Close();
		}

		/// <summary>
		/// Checks the persistent points number and type overflow.
		/// </summary>
		/// <returns>True if check has passed, false otherwise.</returns>
		public bool CheckLimits()
		{
			// The checks run in order and stop at the first failure. Each failing check has
			// already shown its own message.
			if (!pCheckPointsNumberLimits(m_oTempFxApp))
				return false;
			if (!pCheckTypeLimits(m_oTempFxApp))
				return false;
			// Checks volatile points for unsupported types
			foreach (NetworkNV oItem in m_oTempFxApp.NetworkProfile.NVs)
			{
				if (oItem.Type is StructType)
				{
					// Array-typed structs are rejected as network NVs, the same rule the
					// persistency handler applies when a CP is made volatile.
					if (((StructType)oItem.Type).IsArray)
					{
						System.Windows.Forms.MessageBox.Show("The type is not compatible with a volatile point.", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
						return false;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Returns a cached device for the name and firmware pair, building it from the device
		/// folder on first request. Example: name "ABC " with version " 2" and name "ABC" with
		/// version "2" share the key "ABC_2". The cache is static and never cleared, so a later
		/// call with another path still gets the device built first.
		/// </summary>
		public static Device GetDevice(string strDevName, string strFWVer, string strDevPath)
		{
			string strKey = strDevName.Trim() + "_" + strFWVer.Trim();
			if (m_oDevicesDictionary == null)
			{
				m_oDevicesDictionary = new Dictionary<string, Device>();
			}
			else
			{
				if (m_oDevicesDictionary.ContainsKey(strKey))
				{
					return m_oDevicesDictionary[strKey];
				}
			}
			DeviceBuilder oDeviceBuilder = new XmlDeviceBuilder(strDevPath);
			Device oTempDevice = oDeviceBuilder.Build(strDevName, strFWVer);
			m_oDevicesDictionary.Add(strKey, oTempDevice);
			return oTempDevice;
		}

		/// <summary>
		/// Returns the last constructed instance, or null if none exists. pPrintResult calls it to
		/// format type overrides.
		/// </summary>
		public static AppPointPlugInSvr GetInstance()
		{
			return m_oInstance;
		}

		/// <summary>
		/// Loads the trends into the plug-in manager.
		/// </summary>
		/// <param name="oTrends">The trends to be loaded.</param>
		public void LoadTrends(TrendsCollection oTrends)
		{
			// A null argument leaves both copies unchanged. The given collection itself becomes
			// the working copy, and the committed copy is a deep clone of it.
			if (oTrends == null) return;
			m_oTempTrends = oTrends;
			m_oTrends = pCloneTrends(m_oTempTrends);
		}

		/// <summary>
		/// Loads the events into the plug-in manager.
		/// </summary>
		/// <param name="oEvents">The events to be loaded.</param>
		public void LoadEvents(EventsCollection oEvents)
		{
			// Same handling as LoadTrends: null is ignored, the argument becomes the working
			// events, and a deep clone becomes the committed events.
			if (oEvents == null) return;
			m_oTempEvents = oEvents;
			m_oEvents = pCloneEvents(m_oTempEvents);
		}

		/// <summary>
		/// Loads the conditions into the plug-in manager.
		/// </summary>
		/// <param name="iConditionArea">The condition area that has to be loaded.</param>
		public void LoadConditions(IConditionContainer iConditionArea)
		{
			// Same handling for conditions: null is ignored, and otherwise the working container
			// is the argument and the committed one a clone of it.
			if (iConditionArea == null) return;
			m_TempConditions = iConditionArea;
			m_Conditions = pCloneConditions(m_TempConditions);
		}

		/// <summary>
		/// Checks whether a trend exists for item associated with the specified key.
		/// </summary>
		/// <param name="strKey">The key of the item to be checked.</param>
		/// <returns>True if a trend exists for the item, false otherwise.</returns>
		public bool TrendExists(string strKey)
		{
			// Searches the working trends, so the answer reflects edits not yet applied.
			return pGetTrendFromKey(this.m_oTempTrends, strKey) != null;
		}

		/// <summary>
		/// Checks whether an event exists for item associated with the specified key.
		/// </summary>
		/// <param name="strKey">The key of the item to be checked.</param>
		/// <returns>True if an event exists for the item, false otherwise.</returns>
		public bool EventExists(string strKey)
		{
			// Only UserEvent instances are matched, in the working events.
			return pGetUserEventFromKey(this.m_oTempEvents, strKey) != null;
		}

		/// <summary>
		/// Writes one fixed-width debug line: the item kind padded to 30, the key to 50, the name
		/// to 30, the type ID to 10 and the persistency to 10, then the value and the type-override
		/// text.
		/// </summary>
		private void pWriteLine(string strKey, string strName, string strItemType, string strSnvtID, bool bPermanent, string strValue, string strTypeOverride)
		{
			string strPersistency = bPermanent ? "PERMENENT" : "VOLATILE";
			Debug.WriteLine(strItemType.PadRight(30) + strKey.PadRight(50) + strName.PadRight(30) + strSnvtID.PadRight(10) + strPersistency.PadRight(10) + strValue + "  TYPE_OVERRIDE=" + strTypeOverride);
		}

		/// <summary>
		/// Renders the enum states as a bracketed list separated by bars, using each state's
		/// ToString. Example: three states s0, s1 and s2 give "[s0|s1|s2]".
		/// </summary>
		private string pConvertEnumTypeToString(EnumType oEnumType)
		{
			StringBuilder oEnum = new StringBuilder();
			oEnum.Append("[");
			int n = 0;
			foreach (State oState in oEnumType.States)
			{
				if (n > 0)
					oEnum.Append("|");
				oEnum.Append(oState.ToString());
				n++;
			}
			oEnum.Append("]");
			return oEnum.ToString();
		}

		/// <summary>
		/// Two enum types match when both are null, or when both have the same number of states and
		/// each pair of states at the same index has equal value and name. A null type never
		/// matches a non-null one, and state order matters.
		/// </summary>
		private bool pCompareEnumTypes(EnumType oEnumType_A, EnumType oEnumType_B)
		{
			
			if (oEnumType_A == null && oEnumType_B == null)
				return true;
			if (oEnumType_A != null && oEnumType_B != null)
			{
				if (oEnumType_A.States.Count != oEnumType_B.States.Count)					
					return false;
				int nMinStatesNum = oEnumType_A.States.Count;
				if (oEnumType_B.States.Count < nMinStatesNum)
					nMinStatesNum = oEnumType_B.States.Count;
				for (int n = 0; n < nMinStatesNum; n++)
				{
					if (oEnumType_A.States[n].Value != oEnumType_B.States[n].Value || oEnumType_A.States[n].Name != oEnumType_B.States[n].Name)
					{
						return false;
					}
				}
				return true;
			}
			else
				return false;
		}

		/// <summary>
		/// Debug dump of each network and device point of the given application. Device CPs that
		/// have a source are printed as volatile, with no value.
		/// </summary>
		private void pPrintResult(object oFxApp)
		{
			string strItemType = string.Empty;
			string strSnvtID = string.Empty;
			string strValue = string.Empty;
			bool bPermanent = false;
			string strTypeOverride = null;
			Debug.WriteLine("------------------------------------------------");

			/* Print network NVs and CPs */
			strItemType = "NETWORK_ITEM";
			Application oApp = (Application)oFxApp;
			foreach (NetworkItem oItem in oApp.NetworkProfile.NVs)
			{
				strSnvtID = ((AbstractType)oItem.Type).NumericID.ToString();
				strTypeOverride = AppPointPlugInSvr.GetInstance().TypeOverrideToString(oItem);
				pWriteLine(oItem.PointKey, oItem.Name, strItemType, strSnvtID, false, "", strTypeOverride);
			}
			foreach (NetworkItem oItem in oApp.NetworkProfile.CPs)
			{
				strSnvtID = ((AbstractType)oItem.Type).NumericID.ToString();
				strValue = ((NetworkCP)oItem).Value.ToString();
				strTypeOverride = AppPointPlugInSvr.GetInstance().TypeOverrideToString(oItem);
				pWriteLine(oItem.PointKey, oItem.Name, strItemType, strSnvtID, true, strValue, strTypeOverride);
			}

			/* Print devices items NVs and CPs */
			strItemType = "DEVICE_ITEM";
			foreach (DeviceApplication oDevApp in oApp.DeviceApplications)
			{
				foreach (DeviceNV oItem in oDevApp.Profile.VolatilesItems)
				{
					strSnvtID = ((AbstractType)oItem.Type).NumericID.ToString();
					strTypeOverride = AppPointPlugInSvr.GetInstance().TypeOverrideToString(oItem);
					pWriteLine(oItem.Key, oItem.Name, strItemType, strSnvtID, false, "", strTypeOverride);
				}
				foreach (DeviceCP oItem in oDevApp.Profile.PermanentItems)
				{
					strSnvtID = ((AbstractType)oItem.Type).NumericID.ToString();
					if (oItem.Source != null)
					{
						strValue = "";
						bPermanent = false;
					}
					else
					{
						strValue = ((DeviceCP)oItem).Value.ToString();
						bPermanent = true;
					}
					strTypeOverride = AppPointPlugInSvr.GetInstance().TypeOverrideToString(oItem);
					pWriteLine(oItem.Key, oItem.Name, strItemType, strSnvtID, bPermanent, strValue, strTypeOverride);
				}
			}
		}

		/// <summary>
		/// Describes the type overrides of a network item and, recursively, of its fields. A struct
		/// becomes "{...}" with the field texts joined by ";", and an enum override is appended as
		/// its state list. Example: a struct whose second of two fields overrides an enum with
		/// states A and B gives "{;[A|B]}". An item with neither gives "".
		/// </summary>
		public string TypeOverrideToString(NetworkItem oNetworkItem)
		{
			string strRetVal = "";
			if (oNetworkItem.Type is IStructType)
			{
				strRetVal += "{";
				int n = 0;
				foreach (NetworkItem oNetItem in oNetworkItem.Fields)
				{
					if (n > 0) strRetVal += ";";
					strRetVal += TypeOverrideToString(oNetItem);
					n++;
				}
				strRetVal += "}";
			}
			if (oNetworkItem.TypeOverride is IEnumType)
			{
				strRetVal += pConvertEnumTypeToString((EnumType)oNetworkItem.TypeOverride);
			}
			return strRetVal;
		}

		/// <summary>
		/// Same format as the network overload, applied to a device item and its fields.
		/// </summary>
		public string TypeOverrideToString(DeviceItem oDeviceItem)
		{
			string strRetVal = "";
			if (oDeviceItem.Type is IStructType)
			{
				strRetVal += "{";
				int n = 0;
				foreach (DeviceItem oDevItem in oDeviceItem.Fields)
				{
					if (n > 0) strRetVal += ";";
					strRetVal += TypeOverrideToString(oDevItem);
					n++;
				}
				strRetVal += "}";
			}
			if (oDeviceItem.TypeOverride is IEnumType)
			{
				strRetVal += pConvertEnumTypeToString((EnumType)oDeviceItem.TypeOverride);
			}
			return strRetVal;
		}

		/// <summary>
		/// Debug dump into a per-application folder under a fixed root. It binary-serializes the
		/// working conditions and the committed network profile, the selected device's events and
		/// trends, and each device's profile and objects. It then writes the events and trends XML
		/// to files and asks the shell to open each one. The committed application must exist, so
		/// ApplyChanges has to have run.
		/// </summary>
		public void SaveToFile()
		{
			int n = 0;
			string strFilePath = string.Empty;
			string strDirPath = string.Empty;
			BinaryFormatter oBinFormatter = null;
			System.IO.Stream oStream = null;

			if (!System.IO.Directory.Exists(@"C:\_APPD"))
				System.IO.Directory.CreateDirectory(@"C:\_APPD");
			strDirPath = Path.Combine(@"C:\_APPD", m_oFxApp.Name);
			if (!System.IO.Directory.Exists(strDirPath))
				System.IO.Directory.CreateDirectory(strDirPath);

			strFilePath = Path.Combine(strDirPath, "Conditions.appd");
			oBinFormatter = new BinaryFormatter();
			oStream = new FileStream(strFilePath, FileMode.Create, FileAccess.Write, FileShare.None);
			oBinFormatter.Serialize(oStream, m_TempConditions);
			oStream.Close();

			strFilePath = Path.Combine(strDirPath, "NET.appd");
			oBinFormatter = new BinaryFormatter();
			oStream = new FileStream(strFilePath, FileMode.Create, FileAccess.Write, FileShare.None);
			oBinFormatter.Serialize(oStream, m_oFxApp.NetworkProfile);
			oStream.Close();

			strFilePath = Path.Combine(strDirPath, "EVENTS_DEV_" + m_oSelectedDevApp.Key + ".appd");
			oBinFormatter = new BinaryFormatter();
			oStream = new FileStream(strFilePath, FileMode.Create, FileAccess.Write, FileShare.None);
			oBinFormatter.Serialize(oStream, m_oEvents);
			oStream.Close();

			strFilePath = Path.Combine(strDirPath, "TRENDS_DEV_" + m_oSelectedDevApp.Key + ".appd");
			oBinFormatter = new BinaryFormatter();
			oStream = new FileStream(strFilePath, FileMode.Create, FileAccess.Write, FileShare.None);
			oBinFormatter.Serialize(oStream, m_oTrends);
			oStream.Close();

			n = 0;
			foreach (DeviceApplication oDeviceApplication in m_oFxApp.DeviceApplications)
			{
				// File names carry a two-digit index and the device data separated by "$".
				// Example: index 3 gives "DEV_03$<app>$<device>$<key>$<firmware>$.appd".
				strFilePath = Path.Combine(strDirPath, "DEV_" + n.ToString("00") + "$" + oDeviceApplication.Name + "$" + oDeviceApplication.Device.Name + "$" + oDeviceApplication.Key + "$" + oDeviceApplication.Device.FWVersion + "$.appd");
				oBinFormatter = new BinaryFormatter();
				oStream = new FileStream(strFilePath, FileMode.Create, FileAccess.Write, FileShare.None);				
				oBinFormatter.Serialize(oStream, oDeviceApplication.Profile);
				oStream.Close();

				strFilePath = Path.Combine(strDirPath, "OBJ_" + n.ToString("00") + "$" + oDeviceApplication.Name + "$" + oDeviceApplication.Device.Name + "$" + oDeviceApplication.Key + "$" + oDeviceApplication.Device.FWVersion + "$.appd");
				if (oDeviceApplication.AppObjects != null)
				{
					oBinFormatter = new BinaryFormatter();
					oStream = new FileStream(strFilePath, FileMode.Create, FileAccess.Write, FileShare.None);
					oBinFormatter.Serialize(oStream, oDeviceApplication.AppObjects);
					oStream.Close();
				}
				else
				{
					// When a device has no objects, an object file left by an earlier dump is
					// deleted, so the folder matches the current state.
					if (System.IO.File.Exists(strFilePath))
						System.IO.File.Delete(strFilePath);
				}
				n++;
			}
			StreamWriter oSW = null;
			string strXmlDoc = null;
			oSW = new StreamWriter("C:\\Events.xml");
			strXmlDoc = this.XmlEventsString;
			oSW.Write(strXmlDoc);
			oSW.Close();
			// A failure to open the file is caught and ignored; the written file stays in place.
			try
			{
				if (strXmlDoc != "")
					System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("C:\\Events.xml"));
			}
			catch (Exception exc)
			{
				string strDbg = exc.Message;
			}
			oSW = new StreamWriter("C:\\Trends.xml");
			strXmlDoc = this.XmlTrendsString;
			oSW.Write(strXmlDoc);
			oSW.Close();
			try
			{
				if (strXmlDoc != "")
					System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("C:\\Trends.xml"));
			}
			catch (Exception exc)
			{
				string strDbg = exc.Message;
			}
		}

		/// <summary>
		/// Applies the changes made.
		/// </summary>
		public void ApplyChanges(bool bUserClick)
		{
			// Each call overwrites the flag, so a later call with false clears an earlier user
			// click.
			m_bApplyPressed = bUserClick;
			// The lock on the working application covers every copy made here. Grid handlers take
			// and release the same lock before editing, so they wait while a copy is in progress
			// and cannot change the source mid-clone.
			System.Threading.Monitor.Enter(m_oTempFxApp);
			// Every committed field is replaced by a fresh deep copy. Earlier committed objects
			// are dropped, not updated.
			m_oFxApp = pCloneFxApp(m_oTempFxApp);
		 	m_oEvents = pCloneEvents(m_oTempEvents);
			m_oTrends = pCloneTrends(m_oTempTrends);			
			m_Conditions = pCloneConditions(m_TempConditions);
			m_oDictOtherEvents = (Dictionary<string, EventsCollection>)pCloneObject(m_oTempDictOtherEvents);
			m_oDictOtherTrends = (Dictionary<string, TrendsCollection>)pCloneObject(m_oTempDictOtherTrends);
			System.Threading.Monitor.Exit(m_oTempFxApp);
		}

		/// <summary>
		/// Loads a 16x16 icon from the folder and file named after the upper-case object name under
		/// the objects path; for example, an object "Pid" maps to "PID\PID.ico". A found icon is
		/// cached by that name. A missing icon returns null and is looked up again on the next
		/// call. On the first load the caller gets a second bitmap converted from the icon, not the
		/// cached one.
		/// </summary>
		public Bitmap GetNativeObjectImage(NativeObject oNativeObject)
		{
			string strImgFile = oNativeObject.Name.ToUpper();
			if (m_oImagesDictionary == null)
			{
				m_oImagesDictionary = new Dictionary<string, Bitmap>();
			}
			else
			{
				if (m_oImagesDictionary.ContainsKey(strImgFile))
				{
					return m_oImagesDictionary[strImgFile];
				}
			}
			string strImgFilePath = Path.Combine(m_strObjectsPath, strImgFile + "\\" + strImgFile + ".ico");
			Bitmap oRetVal = null;
			if (File.Exists(strImgFilePath))
			{
				Icon oIcon = new Icon(strImgFilePath, new Size(16, 16));
				m_oImagesDictionary.Add(strImgFile, oIcon.ToBitmap());
				oRetVal = oIcon.ToBitmap();
			}
			return oRetVal;
		}

		/* Grid methods */
		private void pLoadGridRows()
		{
			
			// Fills both grids. Master and stand-alone plug-ins list each network item in the
			// supervisor grid, in the order from pGetSortedNetworkItems. Each device application
			// listed gets a root row with its filtered NVs and CPs, then an "Objects" container
			// row when any object qualifies.
			if (this.m_ePlugInType == PlugInTypes.Master || this.m_ePlugInType == PlugInTypes.StandAlone) {
				List<NetworkItem> sortedList = this.pGetSortedNetworkItems(m_oTempFxApp.NetworkProfile);
				foreach (NetworkItem oNetworkNV in sortedList)
				{
					pAddSupervisorGridRows(oNetworkNV, null);
				}
			}
			foreach (DeviceApplication oDevApp in m_oTempFxApp.DeviceApplications)
			{
				// A slave lists only the selected device application.
				if (this.m_ePlugInType == PlugInTypes.Slave && oDevApp.Key != m_strSelectedDevAppKey) continue;
				TreeGridNode oDevAppGridNode = null;
				oDevAppGridNode = new TreeGridNode(null, oDevApp);
				m_oPluginForm.InternalGrid.AddNode(oDevAppGridNode);
				// Output NVs come first, then CPs, then input NVs, which fixes the row order under
				// each device.
				foreach (DeviceNV oDevNV in oDevApp.Profile.VolatilesItems)
				{
					if (oDevNV.Direction == eDirection.Output)
					{
						if (pCheckAddToInternalGrid(oDevNV))
							pAddInternalGridRows(oDevNV, oDevAppGridNode);
					}
				}
				foreach (DeviceCP oDevCP in oDevApp.Profile.PermanentItems)
				{
					if (pCheckAddToInternalGrid(oDevCP))
						pAddInternalGridRows(oDevCP, oDevAppGridNode);
				}
				foreach (DeviceNV oDevNV in oDevApp.Profile.VolatilesItems)
				{
					if (oDevNV.Direction == eDirection.Input)
					{
						if (pCheckAddToInternalGrid(oDevNV))
							pAddInternalGridRows(oDevNV, oDevAppGridNode);
					}
				}
				// The container row wraps a MacroObject created only for display; it is not added
				// to the device's objects.
				if (oDevApp.AppObjects != null)
				{
					bool bFound = false;
					foreach (AppObject oAppObj in oDevApp.AppObjects)
					{
						if (pCheckAddToInternalGrid(oAppObj))
						{
							bFound = true;
							break;
						}
					}
					if (bFound)
					{
						MacroObject oMacroObj = new MacroObject("Objects", "$VIRTUAL CONTAINER$");
						TreeGridNode oAppObjGridNode = new TreeGridNode(oDevAppGridNode, oMacroObj);
						m_oPluginForm.InternalGrid.AddNode(oAppObjGridNode);
						foreach (AppObject oAppObject in oDevApp.AppObjects)
						{
							pAddInternalGridRows(oAppObject, oAppObjGridNode);
						}
					}
				}
			}
			m_oPluginForm.InternalGrid.BindContextMenus();
			m_oPluginForm.SupervisorGrid.BindContextMenus();
			m_oPluginForm.InternalGrid.HideTypeOverrideColumn();
			// Stand-alone and slave grids flatten the device roots, while a master grid hides
			// devices that ended up with no rows.
			if (m_ePlugInType == PlugInTypes.StandAlone || m_ePlugInType == PlugInTypes.Slave) {
				m_oPluginForm.InternalGrid.ExpandAndHideAllRootNodes();
			} else {
				m_oPluginForm.InternalGrid.HideRootNodesWithoutChildren();
			}
			// The event and trend columns depend only on what the selected device supports, even
			// for rows of other devices.
			if (!pAreEventsSupportedByDevice((Device)m_oSelectedDevApp.Device))
			{
				m_oPluginForm.SupervisorGrid.HideEventsColumn();
				m_oPluginForm.InternalGrid.HideEventsColumn();
			}
			if (!pAreTrendsSupportedByDevice((Device)m_oSelectedDevApp.Device))
			{
				m_oPluginForm.SupervisorGrid.HideTrendColumn();
				m_oPluginForm.InternalGrid.HideTrendColumn();
			}
			if (m_ePlugInType == PlugInTypes.Slave)
			{
				m_oPluginForm.RemoveSupervisorTab();
			}
		}

		/// <summary>
		/// Shows the editor modally and returns true when the user pressed OK or had clicked Apply.
		/// With the force flag set, the form is shown borderless, small and partly off-screen, with
		/// grey compacted grids. The load-time worker then clicks OK by itself, so the dialog
		/// closes without user input.
		/// </summary>
		public bool LaunchPlugIn()
		{
			string strSelectedDevAppDesc = m_oSelectedDevApp.Name + " (" + m_oSelectedDevApp.Device.Name + ")";
			m_oPluginForm = new AppPointPlugInFrm(this);
			m_oPluginForm.OnPluginFormLoaded += new EventHandler(this.PluginForm_OnFormLoaded);
			m_oPluginForm.OnPluginFormClosed += new FormClosedEventHandler(this.PluginForm_OnFormClosed);
			if (m_bForceJITCompile)
			{
				m_oPluginForm.SupervisorGrid.SetGridBackColor(Color.LightGray);
				m_oPluginForm.InternalGrid.SetGridBackColor(Color.LightGray);
				m_oPluginForm.SupervisorGrid.HideGridScrollBars();
				m_oPluginForm.InternalGrid.HideGridScrollBars();
				m_oPluginForm.SupervisorGrid.CompactColumns();
				m_oPluginForm.InternalGrid.CompactColumns();
				m_oPluginForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
				m_oPluginForm.Bounds = new Rectangle(-15, -71, 205, 148);
				m_oPluginForm.FormBorderStyle = FormBorderStyle.None;
			}
			else
			{
				m_oPluginForm.StartPosition = FormStartPosition.CenterParent;
				m_oPluginForm.ShowHideButtons(true);
				m_oPluginForm.ControlBox = true;
				m_oPluginForm.Text = "Application Points - " + strSelectedDevAppDesc;
				m_oPluginForm.MinimumSize = new Size(750, 550);
				m_oPluginForm.Size = new Size(750, 550);
			}
			m_oPluginForm.ShowDialog();
			if (m_oPluginForm.DialogResult == DialogResult.OK || m_bApplyPressed)
			{
				// When the debug marker file is present, accepted changes are also dumped to disk
				// and to the debug output.
				if (File.Exists("C:\\DEBUG.txt"))
				{
					this.SaveToFile();
					this.pPrintResult(this.FxApp);
				}
			}			
			return m_oPluginForm.DialogResult == DialogResult.OK || m_bApplyPressed;
		}

		/// <summary>
		/// Builds a condition container from XML, resolving items against the given network
		/// profile. Empty or null input gives an empty container.
		/// </summary>
		private IConditionContainer pCreateConditionArea(string ConditionListStream, INetworkProfile p)
		{
			IConditionContainer conArea;
			if (!String.IsNullOrEmpty(ConditionListStream)) {
				XmlDocument conXmlDocument = new XmlDocument();
				conXmlDocument.XmlResolver = null;
				conXmlDocument.LoadXml(ConditionListStream);

				IConditionAreaBuilder conAreaBuilder = new ConditionAreaBuilder();
				conArea = conAreaBuilder.Build(conXmlDocument.DocumentElement, p);

			} else
				conArea = new ConditionFactory().CreateConditionContainer();
			return conArea;
		}


		/// <summary>
		/// Concatenates the leaves of a struct value depth-first, each followed by one space; a
		/// nested struct adds its own leaves in place. Enums are written as their numeric value.
		/// Example: leaves printing 3, 1 and 7 give "3 1 7 ", and GetDefaultValue then trims the
		/// last space.
		/// </summary>
		private static string pGetFlatStringFromStructValue(StructValue oStructValue)
		{
			StringBuilder oStrBldr = new StringBuilder();
			foreach (IValue oValue in oStructValue.Fields)
			{
				if (oValue is StructValue)
				{
					oStrBldr.Append(pGetFlatStringFromStructValue((StructValue)oValue));
				}
				else
				{
					if (oValue is EnumValue)
					{
						EnumValue oEnumValue = (EnumValue)oValue;
						oStrBldr.Append(oEnumValue.ToNumeric().ToString());
					}
					else
						oStrBldr.Append(oValue.ToString());
					oStrBldr.Append(" ");
				}
			}
			return oStrBldr.ToString();
		}

		/// <summary>
		/// Removes only the conditions on the row's own key; field rows below it are not visited.
		/// </summary>
		private void pRemoveCondition(TreeGridNode oTreeGridNode)
		{
			string strItemKey = oTreeGridNode.ItemKey;
			IList<ICondition> conditions = m_TempConditions.GetConditionsByKey(strItemKey);			
			foreach (ICondition condition in conditions) {
				m_TempConditions.Conditions.Remove(condition);
			}
		}

		/// <summary>
		/// Removes the working trend on the row's key and, recursively, the trend on each
		/// descendant row.
		/// </summary>
		private void pRemoveTrends(TreeGridNode oTreeGridNode)
		{
			string strItemKey = oTreeGridNode.ItemKey;
			Trend oTrendToRemove = pGetTrendFromKey(m_oTempTrends, strItemKey);
			if (oTrendToRemove != null)
			{
				m_oTempTrends.Remove(oTrendToRemove);
			}
			if (oTreeGridNode.HasChildren)
			{
				foreach (TreeGridNode oChildNode in oTreeGridNode.ChildrenNodes)
				{
					pRemoveTrends(oChildNode);
				}
			}
		}

		/// <summary>
		/// Removes the working user event on the row's key and, recursively, on each descendant
		/// row.
		/// </summary>
		private void pRemoveEvents(TreeGridNode oTreeGridNode)
		{
			string strItemKey = oTreeGridNode.ItemKey;
			UserLogicEvent oEventToRemove = pGetUserEventFromKey(m_oTempEvents, strItemKey);
			if (oEventToRemove != null)
			{
				m_oTempEvents.Remove(oEventToRemove);
			}
			if (oTreeGridNode.HasChildren)
			{
				foreach (TreeGridNode oChildNode in oTreeGridNode.ChildrenNodes)
				{
					pRemoveEvents(oChildNode);
				}
			}
		}

		/// <summary>
		/// Carries out the removals announced to the user; each count only decides whether its kind
		/// of removal runs. Events and trends in the row's subtree leave the working collections.
		/// Those held by other devices leave their own device's collection, found by the part of
		/// their key before the first "/" or "\"; for example, "DevB\P1" belongs to "DevB". Keys
		/// without a separator, or of a device missing from the dictionary, throw.
		/// </summary>
		private void pRemovePropagation(TreeGridNode oTreeGridNode, List<BaseEvent> oAllEvents, List<Trend> oAllTrends, int nEventsPropagation, int nTrendPropagation, int nConditionPropagation)
		{
			int n = -1;
			string strDevAppKey = null;
			if (nEventsPropagation > 0)
			{
				pRemoveEvents(oTreeGridNode);
				foreach (BaseEvent oEvt in oAllEvents)
				{
					n = oEvt.EventKey.Replace("/", "\\").IndexOf("\\");
					strDevAppKey = oEvt.EventKey.Substring(0, n);
					m_oTempDictOtherEvents[strDevAppKey].Remove(oEvt);
				}
			}
			if (nTrendPropagation > 0)
			{
				pRemoveTrends(oTreeGridNode);
				foreach (Trend oTrd in oAllTrends)
				{
					n = oTrd.Key.Replace("/", "\\").IndexOf("\\");
					strDevAppKey = oTrd.Key.Substring(0, n);
					m_oTempDictOtherTrends[strDevAppKey].Remove(oTrd);
				}
			}
			if (nConditionPropagation > 0)
				this.pRemoveCondition(oTreeGridNode);
		}

		/// <summary>
		/// Sets the counter, rather than adding to it, to the number of conditions on the row's own
		/// key. Child rows are not counted.
		/// </summary>
		private void pCountExistingConditions(TreeGridNode oTreeGridNode, ref int nCounter)
		{
			string strItemKey = oTreeGridNode.ItemKey;
			IList<ICondition> conditions = m_TempConditions.GetConditionsByKey(strItemKey);
			
			nCounter = conditions.Count;
		}

		/// <summary>
		/// Adds one for each row in the subtree that has a working user event.
		/// </summary>
		private void pCountExistingEvents(TreeGridNode oTreeGridNode, ref int nCounter)
		{
			string strItemKey = oTreeGridNode.ItemKey;
			UserLogicEvent oEventToRemove = pGetUserEventFromKey(m_oTempEvents, strItemKey);
			if (oEventToRemove != null)
			{
				nCounter = nCounter + 1;
			}
			if (oTreeGridNode.HasChildren)
			{
				foreach (TreeGridNode oChildNode in oTreeGridNode.ChildrenNodes)
				{
					pCountExistingEvents(oChildNode, ref nCounter);
				}
			}
		}

		/// <summary>
		/// Adds one for each row in the subtree that has a working trend.
		/// </summary>
		private void pCountExistingTrends(TreeGridNode oTreeGridNode, ref int nCounter)
		{
			string strItemKey = oTreeGridNode.ItemKey;
			Trend oTrendToRemove = pGetTrendFromKey(m_oTempTrends, strItemKey);
			if (oTrendToRemove != null)
			{
				nCounter = nCounter + 1;
			}
			if (oTreeGridNode.HasChildren)
			{
				foreach (TreeGridNode oChildNode in oTreeGridNode.ChildrenNodes)
				{
					pCountExistingTrends(oChildNode, ref nCounter);
				}
			}
		}

		/// <summary>
		/// Object filter. In a master plug-in, objects of non-master devices are excluded. A native
		/// object qualifies when at least one output is displayable, and a macro qualifies when any
		/// nested object qualifies, searched recursively. Other plug-in types do not filter by
		/// device, so a stand-alone plug-in can show objects even though it shows no device items.
		/// </summary>
		private bool pCheckAddToInternalGrid(AppObject oAppObject)
		{
			bool bFound = false;

			// The owning device application is found from the key prefix of the object.
			DeviceApplication oDevApp = pRetrieveDeviceApp(m_oTempFxApp, oAppObject.Key);
			bool bIsMasterDevice = this.IsMasterDevice((Device)oDevApp.Device);
			if (this.m_ePlugInType == PlugInTypes.Master && !bIsMasterDevice)
				return false;
			if (oAppObject is NativeObject)
			{
				if (oAppObject.Outputs != null)
				{
					foreach (Output oOUTsAppObj in oAppObject.Outputs)
					{
						if (oOUTsAppObj.Displayable)
						{
							bFound = true;
							break;
						}
					}
				}
			}
			else
			{
				// Any object that is not native is treated as a MacroObject.
				if (((MacroObject)oAppObject).AppObjects != null)
				{
					foreach (AppObject oSubOBJsAppObj in ((MacroObject)oAppObject).AppObjects)
					{
						if (this.pCheckAddToInternalGrid(oSubOBJsAppObj))
						{
							bFound = true;
							break;
						}
					}
				}
			}
			return bFound;
		}

		/// <summary>
		/// Filter for internal grid rows. Master shows inputs that are not bound to an external
		/// link, or whose source is another device item. Slave shows unlinked CPs, inputs with any
		/// source, and outputs with an external link. Stand-alone shows none.
		/// </summary>
		private bool pCheckAddToInternalGrid(DeviceItem oDeviceItem)
		{
			bool bFound = false;
			switch (this.m_ePlugInType) {
				case PlugInTypes.Master: {
					if (oDeviceItem.Direction == eDirection.Input)
					{
						if (oDeviceItem.ExternalConnected)
						{
							if (oDeviceItem.Source is DeviceItem)
								bFound = true;
						}
						else
						{
							bFound = true;
						}
					}
					break;
				}
				case PlugInTypes.Slave: {
					if (oDeviceItem.Direction == eDirection.Input)
					{
						// An input qualifies through any of three checks: an unlinked CP, or a
						// source that is either a device item or a network item.
						if (!oDeviceItem.ExternalConnected && oDeviceItem is DeviceCP)
							bFound = true;
						if (oDeviceItem.Source is DeviceItem)
							bFound = true;
						if (oDeviceItem.Source is NetworkItem)
							bFound = true;
					}
					else {						
						// A slave shows an output only when it is externally connected.
						if (oDeviceItem.ExternalConnected)
							return true;
					}
					break;
				}
				case PlugInTypes.StandAlone: {
					bFound = false;
					break;
				}
			}
			return bFound;			
		}

		/// <summary>
		/// Deep copy of one trend by a binary serialization round trip in memory. The Clone
		/// streaming context tells serializable types that the stream is a copy. Serialization
		/// errors are rethrown to the caller.
		/// </summary>
		private Trend pCloneSingleTrend(Trend oTrend)
		{
			System.IO.MemoryStream oMemoryStream = new System.IO.MemoryStream();
			BinaryFormatter oBinaryFormatter = new BinaryFormatter(null, new StreamingContext(StreamingContextStates.Clone));
			object clonedObject = null;
			try
			{
				oBinaryFormatter.Serialize(oMemoryStream, oTrend);
			}
			catch (Exception e)
			{
				string strExc = e.Message;
				throw e;
			}
			oMemoryStream.Seek(0, SeekOrigin.Begin);
			clonedObject = oBinaryFormatter.Deserialize(oMemoryStream);
			return (Trend)clonedObject;
		}

		/// <summary>
		/// Same in-memory round trip for a single event.
		/// </summary>
		private BaseEvent pCloneSingleEvent(BaseEvent oEvent)
		{
			System.IO.MemoryStream oMemoryStream = new System.IO.MemoryStream();
			BinaryFormatter oBinaryFormatter = new BinaryFormatter(null, new StreamingContext(StreamingContextStates.Clone));
			object clonedObject = null;
			try
			{
				oBinaryFormatter.Serialize(oMemoryStream, oEvent);
			}
			catch (Exception e)
			{
				string strExc = e.Message;
				throw e;
			}
			oMemoryStream.Seek(0, SeekOrigin.Begin);
			clonedObject = oBinaryFormatter.Deserialize(oMemoryStream);
			return (BaseEvent)clonedObject;
		}

		/// <summary>
		/// General deep copy, used for collections, condition containers and the other-device
		/// dictionaries. Everything reachable from the object must be serializable. References
		/// shared inside the graph stay shared in the copy, and nothing in the copy refers back to
		/// the original.
		/// </summary>
		private object pCloneObject(object oObject) {
			MemoryStream oMemoryStream = new MemoryStream();
			BinaryFormatter oBinaryFormatter = new BinaryFormatter(null, new StreamingContext(StreamingContextStates.Clone));
			object clonedObject = null;
			try
			{
				oBinaryFormatter.Serialize(oMemoryStream, oObject);
			}
			catch (Exception e)
			{
				string strExc = e.Message;
				throw e;
			}
			oMemoryStream.Seek(0, SeekOrigin.Begin);
			clonedObject = oBinaryFormatter.Deserialize(oMemoryStream);
			return clonedObject;
		}

		private TrendsCollection pCloneTrends(TrendsCollection oTrends)
		{
			return (TrendsCollection)pCloneObject(oTrends);
		}

		private IConditionContainer pCloneConditions(IConditionContainer oTempConditions)
		{
			return (IConditionContainer)pCloneObject(oTempConditions);
		}

		/// <summary>
		/// Same round trip for a device application's object tree.
		/// </summary>
		private AppObjects pCloneAppObjects(AppObjects oAppObjects)
		{
			System.IO.MemoryStream oMemoryStream = new System.IO.MemoryStream();
			BinaryFormatter oBinaryFormatter = new BinaryFormatter(null, new StreamingContext(StreamingContextStates.Clone));
			object clonedObject = null;
			try
			{
				oBinaryFormatter.Serialize(oMemoryStream, oAppObjects);
			}
			catch (Exception e)
			{
				string strExc = e.Message;
				throw e;
			}
			oMemoryStream.Seek(0, SeekOrigin.Begin);
			clonedObject = oBinaryFormatter.Deserialize(oMemoryStream);
			return (AppObjects)clonedObject;
		}

		private EventsCollection pCloneEvents(EventsCollection oEvents)
		{
			return (EventsCollection)pCloneObject(oEvents);
		}

		/// <summary>
		/// Rebuilds the application from cloned profiles and objects; Device objects are shared,
		/// not copied. The links are then reattached within the clone by key, as the comments below
		/// describe.
		/// </summary>
		private Application pCloneFxApp(Application oFxApp)
		{
			object oCurrentCloneNetItem = null;
			List<ITarget> oTargetList = null;
			Application clonedFXApp = new Application(oFxApp.Name);
			NetworkProfile oNewNetProfile = (NetworkProfile)((ICloneable)oFxApp.NetworkProfile).Clone();
			clonedFXApp.LoadProfile(oNewNetProfile);
			foreach (DeviceApplication oDevApp in oFxApp.DeviceApplications)
			{
				DeviceApplication oNewDevApp = new DeviceApplication(oDevApp.Device);
				oNewDevApp.SetName(oDevApp.Name);
				oNewDevApp.SetKey(oDevApp.Key);
				DeviceProfile oDevProfile = (DeviceProfile)((ICloneable)oDevApp.Profile).Clone();
				oNewDevApp.LoadProfile(oDevProfile);
				if (oDevApp.AppObjects != null)
					oNewDevApp.LoadObjects(pCloneAppObjects((AppObjects)oDevApp.AppObjects));
				clonedFXApp.DeviceApplications.Add(oNewDevApp);
			}
			// Cloned profiles still point at the items of the source application. Each link is
			// resolved again by key inside the clone. Network input NVs and CPs get their target
			// lists rebuilt, the other items their source.
			foreach (NetworkNV oNetNV in clonedFXApp.NetworkProfile.NVs)
			{
				if (oNetNV.Direction == eDirection.Input)
				{
					if (oNetNV.Targets != null)
					{
						if (oNetNV.Targets.Count > 0)
						{
							oTargetList = new List<ITarget>();
							foreach (ITarget NetTarget in oNetNV.Targets)
							{
								oTargetList.Add(NetTarget);
							}
							oNetNV.Targets.Clear();
							foreach (ITarget NetTarget in oTargetList)
							{
								oCurrentCloneNetItem = pRetrieveItem(clonedFXApp, pGetItemKey(NetTarget), pIsItemPermanent(NetTarget));
								oNetNV.Targets.Add((ITarget)oCurrentCloneNetItem);
							}
						}
					}
				}
				else
				{
					if (oNetNV.Source != null)
					{
						// Sources of output network NVs are looked up among NVs only, since the
						// permanence argument is false.
						oCurrentCloneNetItem = pRetrieveItem(clonedFXApp, pGetItemKey(oNetNV.Source), false);
						oNetNV.Source = (ISource)oCurrentCloneNetItem;
					}
				}
			}
			// Network CPs are inputs: their target lists are rebuilt as the input NVs' are.
			foreach (NetworkCP oNetCP in clonedFXApp.NetworkProfile.CPs)
			{
				oTargetList = new List<ITarget>(oNetCP.Targets);
				oNetCP.Targets.Clear();
				foreach (ITarget NetTarget in oTargetList)
					oNetCP.Targets.Add((ITarget)pRetrieveItem(clonedFXApp, pGetItemKey(NetTarget), pIsItemPermanent(NetTarget)));
			}
			foreach (DeviceApplication oDevApp in clonedFXApp.DeviceApplications)
			{
				foreach (DeviceNV oDevNV in oDevApp.Profile.VolatilesItems)
				{
					if (oDevNV.Direction == eDirection.Input)
					{
						if (oDevNV.Source != null)
						{
							oCurrentCloneNetItem = pRetrieveItem(clonedFXApp, pGetItemKey(oDevNV.Source), false);
							oDevNV.Source = (ISource)oCurrentCloneNetItem;
						}
					}
					else
					{
						if (oDevNV.Targets != null)
						{
							if (oDevNV.Targets.Count > 0)
							{
								oTargetList = new List<ITarget>();
								foreach (ITarget DevTarget in oDevNV.Targets)
								{
									oTargetList.Add(DevTarget);
								}
								oDevNV.Targets.Clear();
								foreach (ITarget DevTarget in oTargetList)
								{
									oCurrentCloneNetItem = pRetrieveItem(clonedFXApp, pGetItemKey(DevTarget), pIsItemPermanent(DevTarget));
									oDevNV.Targets.Add((ITarget)oCurrentCloneNetItem);
								}
							}
						}
					}
				}
				// Device CPs are inputs too: each gets its source, which may be a network CP.
				foreach (DeviceCP oDevCP in oDevApp.Profile.PermanentItems)
				{
					if (oDevCP.Source != null)
						oDevCP.Source = (ISource)pRetrieveItem(clonedFXApp, pGetItemKey(oDevCP.Source), pIsItemPermanent(oDevCP.Source));
				}
			}
			return clonedFXApp;
		}

		private bool pAreTrendsSupportedByDevice(Device oDevice)
		{
			return oDevice.SupportsTrends;
		}

		private bool pAreEventsSupportedByDevice(Device oDevice)
		{
			return oDevice.SupportsEvents;
		}

		/// <summary>
		/// CPs on either side are permanent; anything else, including null, counts as volatile.
		/// </summary>
		private bool pIsItemPermanent(object oItem)
		{
			if (oItem is NetworkCP || oItem is DeviceCP)
				return true;
			else
				return false;
		}

		private bool IsMasterDevice(Device oDevice)
		{
			return oDevice is MasterDevice;
		}

		/// <summary>
		/// Returns the key of a network or device item, and null for anything else.
		/// </summary>
		private string pGetItemKey(object oItem)
		{
			string strRetVal = null;
			if (oItem is NetworkItem)
				strRetVal = ((NetworkItem)oItem).Key;
			else if (oItem is DeviceItem)
				strRetVal = ((DeviceItem)oItem).Key;
			return strRetVal;
		}

		/// <summary>
		/// Takes the device application key as the text before the first separator, with "/" read
		/// as "\"; a key without a separator, or starting with one, is used whole. Example:
		/// "Dev1/P1/F1" gives "Dev1". Callers treat a null result as meaning a network item.
		/// </summary>
		private DeviceApplication pRetrieveDeviceApp(Application oFxApp, string strKey)
		{
			string strDevKey = null;
			strKey = strKey.Replace('/', '\\');
			int n = strKey.IndexOf("\\");
			if (n > 0)
				strDevKey = strKey.Substring(0, n);
			else
				strDevKey = strKey;
			return oFxApp.DeviceApplications[strDevKey];
		}

		/// <summary>
		/// Returns the first output whose key equals strKey, searching native objects' outputs and
		/// descending into macros. A null collection or no match gives null.
		/// </summary>
		private Output pRetrieveObjectOutput(IEnumerable oAppObjects, string strKey)
		{
			if (oAppObjects != null)
			{
				foreach (AppObject oAppObject in oAppObjects)
				{
					if (oAppObject is MacroObject)
					{
						MacroObject oMacroObject = (MacroObject)oAppObject;
						// The subtree of a macro object is searched first. If the output is not
						// there, the search goes on with the objects listed after it.
						Output oFoundOut = pRetrieveObjectOutput(oMacroObject.AppObjects, strKey);
						if (oFoundOut != null)
							return oFoundOut;
					}
					else
					{
						foreach (Output oOUT in oAppObject.Outputs)
						{
							if (oOUT.Key == strKey)
							{
								return oOUT;
							}
						}
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Finds the data type of the item with this key. Within the owning device application it
		/// searches CPs, then NVs, both including their fields, then object outputs. With no device
		/// application it searches network CPs and then NVs by point key. Returns null when nothing
		/// matches.
		/// </summary>
		private JALBERIO.Common.Types.Type pRetrieveItemDataType(Application oFxApp, string strKey)
		{
			NetworkItem oNetItem = null;
			DeviceItem oDevItem = null;

			DeviceApplication oDevApp = pRetrieveDeviceApp(oFxApp, strKey);
			if (oDevApp != null)
			{
				foreach (DeviceCP oDevCP in oDevApp.Profile.PermanentItems)
				{
					oDevItem = pGetDeviceItemFromKey(oDevCP, strKey);
					if (oDevItem != null)
						return (Type)oDevItem.Type;
				}
				foreach (DeviceNV oDevNV in oDevApp.Profile.VolatilesItems)
				{
					oDevItem = pGetDeviceItemFromKey(oDevNV, strKey);
					if (oDevItem != null)
						return (Type)oDevItem.Type;
				}
				Output oOut = pRetrieveObjectOutput(oDevApp.AppObjects, strKey);
				if (oOut != null)
					return (Type)oOut.Type;
			}
			else
			{
				foreach (NetworkCP oNetCP in oFxApp.NetworkProfile.CPs)
				{
					oNetItem = pGetNetworkItemFromPointKey(oNetCP, strKey);
					if (oNetItem != null)
						return (Type)oNetItem.Type;
				}
				foreach (NetworkNV oNetNV in oFxApp.NetworkProfile.NVs)
				{
					oNetItem = pGetNetworkItemFromPointKey(oNetNV, strKey);
					if (oNetItem != null)
						return (Type)oNetItem.Type;
				}
			}
			return null;
		}

		/// <summary>
		/// Same search as pRetrieveItemDataType, but it returns the type override. Object outputs
		/// have none, so a match there returns null.
		/// </summary>
		private Type pRetrieveItemTypeOverride(Application oFxApp, string strKey)
		{
			NetworkItem oNetItem = null;
			DeviceItem oDevItem = null;

			DeviceApplication oDevApp = pRetrieveDeviceApp(oFxApp, strKey);
			if (oDevApp != null)
			{
				foreach (DeviceCP oDevCP in oDevApp.Profile.PermanentItems)
				{
					oDevItem = pGetDeviceItemFromKey(oDevCP, strKey);
					if (oDevItem != null)
						return (Type)oDevItem.TypeOverride;
				}
				foreach (DeviceNV oDevNV in oDevApp.Profile.VolatilesItems)
				{
					oDevItem = pGetDeviceItemFromKey(oDevNV, strKey);
					if (oDevItem != null)
						return (Type)oDevItem.TypeOverride;
				}
				Output oOut = pRetrieveObjectOutput(oDevApp.AppObjects, strKey);
				if (oOut != null)
					return null;
			}
			else
			{
				foreach (NetworkCP oNetCP in oFxApp.NetworkProfile.CPs)
				{
					oNetItem = pGetNetworkItemFromPointKey(oNetCP, strKey);
					if (oNetItem != null)
						return (Type)oNetItem.TypeOverride;
				}
				foreach (NetworkNV oNetNV in oFxApp.NetworkProfile.NVs)
				{
					oNetItem = pGetNetworkItemFromPointKey(oNetNV, strKey);
					if (oNetItem != null)
						return (Type)oNetItem.TypeOverride;
				}
			}
			return null;
		}

		/// <summary>
		/// Depth-first search by key through an item and its fields. Fields are searched only when
		/// the item's key occurs somewhere in the wanted key, which prunes unrelated branches.
		/// Example: looking for "D1\P2\F1" descends into "D1\P2" but not into "D1\P3".
		/// </summary>
		private DeviceItem pGetDeviceItemFromKey(DeviceItem oDeviceItem, string strKey)
		{
			DeviceItem oRetVal = null;
			if (strKey == oDeviceItem.Key)
				return oDeviceItem;
			else
			{
				int n = strKey.IndexOf(oDeviceItem.Key);
				if (n != -1)
				{
					if (oDeviceItem.Fields != null)
					{
						foreach (DeviceItem oTempDeviceItem in oDeviceItem.Fields)
						{
							oRetVal = pGetDeviceItemFromKey(oTempDeviceItem, strKey);
							if (oRetVal != null)
								break;
						}
					}
				}
				return oRetVal;
			}
		}

		/// <summary>
		/// Same pruned search as pGetDeviceItemFromKey, but it compares point keys of network
		/// items.
		/// </summary>
		private NetworkItem pGetNetworkItemFromPointKey(NetworkItem oNetworkItem, string strKey)
		{
			NetworkItem oRetVal = null;
			if (strKey == oNetworkItem.PointKey)
				return oNetworkItem;
			else
			{
				int n = strKey.IndexOf(oNetworkItem.PointKey);
				if (n != -1)
				{
					if (oNetworkItem.Fields != null)
					{
						foreach (NetworkItem oTempNetworkItem in oNetworkItem.Fields)
						{
							oRetVal = pGetNetworkItemFromPointKey(oTempNetworkItem, strKey);
							if (oRetVal != null)
								break;
						}
					}
				}
				return oRetVal;
			}
		}

		/// <summary>
		/// Finds a top-level item by exact key. A device key prefix selects that device's CP or NV
		/// list; otherwise the network CP or NV list is used, chosen by bPermanent. Fields are not
		/// searched, and no match returns null.
		/// </summary>
		private object pRetrieveItem(Application oFxApp, string strKey, bool bPermanent)
		{
			object oRetVal = null;

			DeviceApplication oDevApp = pRetrieveDeviceApp(oFxApp, strKey);
			if (oDevApp != null)
			{
				if (bPermanent)
				{
					foreach (DeviceCP oDevCP in oDevApp.Profile.PermanentItems)
					{
						if (oDevCP.Key == strKey)
						{
							oRetVal = oDevCP;
							break;
						}
					}
				}
				else
				{
					foreach (DeviceNV oDevNV in oDevApp.Profile.VolatilesItems)
					{
						if (oDevNV.Key == strKey)
						{
							oRetVal = oDevNV;
							break;
						}
					}
				}
			}
			else
			{
				if (bPermanent)
				{
					foreach (NetworkCP oNetCP in oFxApp.NetworkProfile.CPs)
					{
						if (oNetCP.Key == strKey)
						{
							oRetVal = oNetCP;
							break;
						}
					}
				}
				else
				{
					foreach (NetworkNV oNetNV in oFxApp.NetworkProfile.NVs)
					{
						if (oNetNV.Key == strKey)
						{
							oRetVal = oNetNV;
							break;
						}
					}
				}
			}
			return oRetVal;
		}

		/// <summary>
		/// Swaps a network item for a new one in the working profile, keeping its identity and
		/// links. An input NV or a CP hands its target list to the new item, and each target's
		/// source is pointed at the new item. An output NV passes its source on, and the new item
		/// takes the old one's place in that source's target list. Calling it again with the
		/// arguments swapped undoes the swap; the handlers rely on this after a failed limit check.
		/// </summary>
		private void pReplaceItem(NetworkItem oOldItem, NetworkItem oNewItem)
		{
			NetworkCP oNetCP = null;
			NetworkNV oNetNV = null;
			// The new item takes over the old one's identity, so rows, events, trends and
			// conditions that refer to its key keep matching.
			oNewItem.Key = oOldItem.Key;
			oNewItem.PointKey = oOldItem.PointKey;
			oNewItem.Location = oOldItem.Location;
			oNewItem.AvailableTypes = oOldItem.AvailableTypes;
			if (oOldItem is NetworkNV)
			{
				m_oTempFxApp.NetworkProfile.RemoveItem(oOldItem);
				if (oOldItem.Direction == eDirection.Input)
				{
					((ISource)oNewItem).Targets.Clear();
					foreach (ITarget oTarget in ((ISource)oOldItem).Targets)
					{
						((ISource)oNewItem).Targets.Add(oTarget);
						oTarget.Source = (ISource)oNewItem;
					}
				}
				else
				{
					((ITarget)oNewItem).Source = ((ITarget)(oOldItem)).Source;
					if (((ITarget)oNewItem).Source != null)
					{
						((ITarget)oNewItem).Source.Targets.Remove((ITarget)oOldItem);
						((ITarget)oNewItem).Source.Targets.Add((ITarget)oNewItem);
					}
				}
			}
			else
			{
				m_oTempFxApp.NetworkProfile.RemoveItem(oOldItem);
				((ISource)oNewItem).Targets.Clear();
				foreach (ITarget oTarget in ((ISource)oOldItem).Targets)
				{
					((ISource)oNewItem).Targets.Add(oTarget);
					oTarget.Source = (ISource)oNewItem;
				}
			}
			if (oNewItem is NetworkNV)
			{
				oNetNV = (NetworkNV)oNewItem;
				m_oTempFxApp.NetworkProfile.AddItem(oNetNV);
			}
			else
			{
				oNetCP = (NetworkCP)oNewItem;
				m_oTempFxApp.NetworkProfile.AddItem(oNetCP);
			}
		}

		/// <summary>
		/// Device counterpart of the network swap; the owning device application comes from the old
		/// key. Input NVs and CPs keep the old source and take the old item's place in that
		/// source's target list. Output NVs take over the target list and become the source of each
		/// target.
		/// </summary>
		private void pReplaceItem(DeviceItem oOldItem, DeviceItem oNewItem)
		{
			DeviceApplication oDevApp = pRetrieveDeviceApp(m_oTempFxApp, oOldItem.Key);
			oNewItem.Key = oOldItem.Key;
			oNewItem.AvailableTypes = oOldItem.AvailableTypes;
			if (oOldItem is DeviceNV)
			{
				oDevApp.Profile.RemoveItem(oOldItem);
				if (oOldItem.Direction == eDirection.Input)
				{
					ISource oSource = ((ITarget)oOldItem).Source;
					((ITarget)oNewItem).Source = null;
					if (oSource != null)
					{
						((ITarget)oNewItem).Source = oSource;
						oSource.Targets.Remove((ITarget)oOldItem);
						oSource.Targets.Add((ITarget)oNewItem);
					}
				}
				else
				{
					((ISource)oNewItem).Targets.Clear();
					foreach (ITarget oTarget in ((ISource)oOldItem).Targets)
					{
						((ISource)oNewItem).Targets.Add(oTarget);
						oTarget.Source = (ISource)oNewItem;
					}
				}
			}
			else
			{
				oDevApp.Profile.RemoveItem(oOldItem);
				ISource oSource = ((ITarget)oOldItem).Source;
				((ITarget)oNewItem).Source = null;
				if (oSource != null)
				{
					((ITarget)oNewItem).Source = oSource;
					oSource.Targets.Remove((ITarget)oOldItem);
					oSource.Targets.Add((ITarget)oNewItem);
				}
			}
			// The new item is added only after the old one was removed, so the profile never lists
			// both under the same key.
			if (oNewItem is DeviceNV)
			{
				DeviceNV oDevNV = (DeviceNV)oNewItem;
				oDevApp.Profile.AddItem(oDevNV);
			}
			else
			{
				DeviceCP oDevCP = (DeviceCP)oNewItem;
				oDevApp.Profile.AddItem(oDevCP);
			}
		}

		/// <summary>
		/// Adds a leaf row for an object output.
		/// </summary>
		private void pAddInternalGridRows(Output oOutput, TreeGridNode oParentNode)
		{
			TreeGridNode oOutputGridNode = new TreeGridNode(oParentNode, oOutput);
			m_oPluginForm.InternalGrid.AddNode(oOutputGridNode);
		}

		/// <summary>
		/// Adds a row for a qualifying object, then rows below it for the nested objects of a macro
		/// or for the displayable outputs of a native object. An object that fails the filter is
		/// skipped together with its whole subtree.
		/// </summary>
		private void pAddInternalGridRows(AppObject oAppObject, TreeGridNode oParentNode)
		{		
			if (!this.pCheckAddToInternalGrid(oAppObject))
				return;
			TreeGridNode oAppObjGridNode = new TreeGridNode(oParentNode, oAppObject);
			m_oPluginForm.InternalGrid.AddNode(oAppObjGridNode);
			if (oAppObject is MacroObject)
			{
				MacroObject oTempMacroObject = (MacroObject)oAppObject;
				foreach (AppObject oTempAppObject in oTempMacroObject.AppObjects)
				{
					pAddInternalGridRows(oTempAppObject, oAppObjGridNode);
				}
			}
			else
			{
				NativeObject oNativeObject = (NativeObject)oAppObject;
				if (oNativeObject.Outputs != null)
				{
					foreach (Output oOUT in oNativeObject.Outputs)
					{
						if (oOUT.Displayable)
							pAddInternalGridRows(oOUT, oAppObjGridNode);
					}
				}
			}
		}

		/// <summary>
		/// Adds a row for a device item and, recursively, for its fields; scheduler rows keep their
		/// fields out of the grid. Field rows are added without running the filter again, so the
		/// fields of a listed item always show.
		/// </summary>
		private void pAddInternalGridRows(DeviceItem oDeviceItem, TreeGridNode oParentNode)
		{
			TreeGridNode oDevItemGridNode = new TreeGridNode(oParentNode, oDeviceItem);
			m_oPluginForm.InternalGrid.AddNode(oDevItemGridNode);
			if (oDeviceItem.Fields != null && !oDevItemGridNode.IsScheduler())
			{
				foreach (IFieldItem oFieldItems in oDeviceItem.Fields)
				{
					pAddInternalGridRows((DeviceItem)oFieldItems, oDevItemGridNode);
				}
			}
		}

		/// <summary>
		/// Orders network items for the supervisor grid by the number in the point key after its
		/// first character; for example, point key "P12" sorts as 12. Two keys with the same number
		/// throw from SortedList.Add, and a non-numeric remainder throws from int.Parse. Returns
		/// null for a null profile.
		/// </summary>
		private List<NetworkItem> pGetSortedNetworkItems(NetworkProfile oNetworkProfile)
		{
			int nNumber = 0;
			string strPointKey = null;
			if (oNetworkProfile == null)
				return null;
			List<NetworkItem> oRetVal = new List<NetworkItem>();
			SortedList<int, NetworkItem> oNVsOut = new SortedList<int, NetworkItem>();
			foreach (NetworkItem oNetworkItem in oNetworkProfile.NVs)
			{
				if (oNetworkItem.Direction == eDirection.Output)
				{
					strPointKey = oNetworkItem.PointKey.Substring(1, oNetworkItem.PointKey.Length - 1);
					nNumber = int.Parse(strPointKey);
					oNVsOut.Add(nNumber, oNetworkItem);
				}
			}
			SortedList<int, NetworkItem> oCPsOut = new SortedList<int, NetworkItem>();
			foreach (NetworkItem oNetworkItem in oNetworkProfile.CPs)
			{
				if (oNetworkItem.Direction == eDirection.Input)
				{
					strPointKey = oNetworkItem.PointKey.Substring(1, oNetworkItem.PointKey.Length - 1);
					nNumber = int.Parse(strPointKey);
					oCPsOut.Add(nNumber, oNetworkItem);
				}
			}
			SortedList<int, NetworkItem> oNVsIN = new SortedList<int, NetworkItem>();
			foreach (NetworkItem oNetworkItem in oNetworkProfile.NVs)
			{
				if (oNetworkItem.Direction == eDirection.Input)
				{
					strPointKey = oNetworkItem.PointKey.Substring(1, oNetworkItem.PointKey.Length - 1);
					nNumber = int.Parse(strPointKey);
					oNVsIN.Add(nNumber, oNetworkItem);
				}
			}
			// The rows come out in a fixed order: output NVs, then CPs, then input NVs,
			// each sorted by point number.
			foreach (NetworkItem oNetworkItem in oNVsOut.Values)
			{
				oRetVal.Add(oNetworkItem);
			}
			foreach (NetworkItem oNetworkItem in oCPsOut.Values)
			{
				oRetVal.Add(oNetworkItem);
			}
			foreach (NetworkItem oNetworkItem in oNVsIN.Values)
			{
				oRetVal.Add(oNetworkItem);
			}
			return oRetVal;
		}

		/// <summary>
		/// Builds a tooltip listing what a network item is linked to, one line per distinct device
		/// application or network item; network items are marked " (*)". Inputs use their targets,
		/// outputs their source, and CPs their targets. Entries are de-duplicated by key, so
		/// several targets on one device application give one line.
		/// </summary>
		private string pBuildToolTip(NetworkItem oNetworkItem)
		{
			DeviceApplication oDevApp = null;
			StringBuilder oStrBldr = new StringBuilder();
			Dictionary<string, string> oDetsDictionary = new Dictionary<string, string>();
			NetworkNV oNetworkNV = null;
			NetworkCP oNetworkCP = null;
			NetworkItem oMirroredNetworkItem = null;
			if (oNetworkItem is NetworkNV)
			{
				oNetworkNV = (NetworkNV)oNetworkItem;
				if (oNetworkNV.Direction == eDirection.Input)
				{
					if (oNetworkNV.Targets != null)
					{
						if (oNetworkNV.Targets.Count > 0)
						{
							foreach (ITarget oTarget in oNetworkNV.Targets)
							{
								if (oTarget is NetworkItem)
								{
									oMirroredNetworkItem = (NetworkItem)oTarget;
									if (!oDetsDictionary.ContainsKey(oMirroredNetworkItem.Key))
									{
										oDetsDictionary.Add(oMirroredNetworkItem.Key, oMirroredNetworkItem.Name + " (*)");
									}
								}
								else
								{
									oDevApp = pRetrieveDeviceApp(m_oTempFxApp, pGetItemKey(oTarget));
									if (!oDetsDictionary.ContainsKey(oDevApp.Key))
									{
										oDetsDictionary.Add(oDevApp.Key, oDevApp.Name + " (" + oDevApp.Device.Name + ")");
									}
								}
							}
						}
					}
				}
				else
				{
					if (oNetworkNV.Source != null)
					{
						if (oNetworkNV.Source is NetworkItem)
						{
							oMirroredNetworkItem = (NetworkItem)oNetworkNV.Source;
							if (!oDetsDictionary.ContainsKey(oMirroredNetworkItem.Key))
							{
								oDetsDictionary.Add(oMirroredNetworkItem.Key, oMirroredNetworkItem.Name + " (*)");
							}
						}
						else
						{
							oDevApp = pRetrieveDeviceApp(m_oTempFxApp, pGetItemKey(oNetworkNV.Source));
							if (!oDetsDictionary.ContainsKey(oDevApp.Key))
							{
								oDetsDictionary.Add(oDevApp.Key, oDevApp.Name + " (" + oDevApp.Device.Name + ")");
							}
						}
					}
				}
			}
			else
			{
				oNetworkCP = (NetworkCP)oNetworkItem;
				if (oNetworkCP.Targets != null)
				{
					if (oNetworkCP.Targets.Count > 0)
					{
						foreach (ITarget oTarget in oNetworkCP.Targets)
						{
							oDevApp = pRetrieveDeviceApp(m_oTempFxApp, pGetItemKey(oTarget));
							if (!oDetsDictionary.ContainsKey(oDevApp.Key))
							{
								oDetsDictionary.Add(oDevApp.Key, oDevApp.Name + " (" + oDevApp.Device.Name + ")");
							}
						}
					}
				}
			}
			// A non-empty list starts with a newline, and each entry is indented by four spaces on
			// both sides and ends with a newline.
			if (oDetsDictionary.Count > 0)
			{
				oStrBldr.Append("\n");
			}
			foreach (string strTargetCaption in oDetsDictionary.Values)
			{
				oStrBldr.Append("    " + strTargetCaption + "    \n");
			}
			return oStrBldr.ToString();
		}

		/// <summary>
		/// Adds a supervisor row for a network item and, recursively, rows for its fields, except
		/// under scheduler rows. Only top-level rows get a tooltip, and only in a master plug-in.
		/// </summary>
		private void pAddSupervisorGridRows(NetworkItem oNetworkItem, TreeGridNode oParentNode)
		{
			TreeGridNode oNetworkItemGridNode = new TreeGridNode(oParentNode, oNetworkItem);
			m_oPluginForm.SupervisorGrid.AddNode(oNetworkItemGridNode);
			if (!oNetworkItemGridNode.IsFieldItem())
			{
				if (this.PlugInType == PlugInTypes.Master)
				{
					oNetworkItemGridNode.ToolTip = pBuildToolTip(oNetworkItem);
				}
			}
			if (oNetworkItem.Fields != null && !oNetworkItemGridNode.IsScheduler())
			{
				foreach (IFieldItem oFieldItems in oNetworkItem.Fields)
				{
					pAddSupervisorGridRows((NetworkItem)oFieldItems, oNetworkItemGridNode);
				}
			}
		}

		/// <summary>
		/// Picks the logic states offered for an event on an enum item. The type info may list the
		/// allowed state values as a comma list. "-1" means no list, and it is also used when the
		/// type ID is missing or when an override has a different number of states. With a list,
		/// the states whose value is in it are used; without one, an override contributes all its
		/// states and a plain type only its last state. Example: states 0, 1 and 2 with the list
		/// "1,2" give two states, and with no list and no override only state 2.
		/// </summary>
		private List<ILogicEventState> pGetEventStates(JALBERIO.Common.Types.IType oType, JALBERIO.Common.Types.IType oTypeOverride)
		{
			LogicEventState oState = null;
			string strValues = null;
			string[] oValueArray = null;
			List<int> oValueList = null;
			List<ILogicEventState> oRetVal = new List<ILogicEventState>();
			IEnumType oEnumType = (IEnumType)oType;
			IEnumType oEnumTypeOverride = (IEnumType)oTypeOverride;
			strValues = "-1";
			try
			{
				// A missing type ID raises KeyNotFoundException from the dictionary, which is
				// turned into the "-1" default.
				strValues = m_oTypeInfo[oType.NumericID.ToString()].DefaultStates;
			} catch (KeyNotFoundException oExc) {
				String strDbg = oExc.Message;
				strValues = "-1";
			}
			if (oTypeOverride != null)
			{
				if (oEnumType.States.Count != oEnumTypeOverride.States.Count)
				{
					strValues = "-1";
				}
				oEnumType = oEnumTypeOverride;
			}
			if (strValues != "-1")
			{
				oValueArray = strValues.Split(",".ToCharArray());
				oValueList = new List<int>();
				foreach (string strValue in oValueArray)
				{
					// A list entry that is not an integer throws FormatException here.
					oValueList.Add(int.Parse(strValue));
				}
			}
			for (int i = 0; i < oEnumType.States.Count; i++)
			{
				IState oStateType = oEnumType.States[i];
				if (oValueList != null)
				{
					if (oValueList.Contains(oStateType.Value))
					{
						oState = new LogicEventState(oStateType.Name, oStateType.Name, (short)oStateType.Value, null);
						oRetVal.Add(oState);
					}
				}
				else
				{
					if (oTypeOverride != null)
					{
						oState = new LogicEventState(oStateType.Name, oStateType.Name, (short)oStateType.Value, null);
						oRetVal.Add(oState);
					}
					else
					{
						if (i == oEnumType.States.Count - 1)
						{
							oState = new LogicEventState(oStateType.Name, oStateType.Name, (short)oStateType.Value, null);
							oRetVal.Add(oState);
						}
					}
				}
			}
			return oRetVal;
		}

		/// <summary>
		/// Position of the NV with the same key in the device profile's NV list, or -1 when absent.
		/// </summary>
		private int pGetDeviceNVIndex(DeviceProfile oDeviceProfile, DeviceNV oDeviceNV)
		{
			int n = 0;
			foreach (DeviceNV oItemNV in oDeviceProfile.NVs)
			{
				if (oItemNV.Key == oDeviceNV.Key)
					return n;
				n++;
			}
			return -1;
		}

		/// <summary>
		/// Position of the CP with the same key in the device profile's CP list, or -1.
		/// </summary>
		private int pGetDeviceCPIndex(DeviceProfile oDeviceProfile, DeviceCP oDeviceCP)
		{
			int n = 0;
			foreach (DeviceCP oItemCP in oDeviceProfile.CPs)
			{
				if (oItemCP.Key == oDeviceCP.Key)
					return n;
				n++;
			}
			return -1;
		}

		/// <summary>
		/// Position by key in the network profile's NV list, or -1.
		/// </summary>
		private int pGetNetworkNVIndex(NetworkProfile oNetworkProfile, NetworkNV oNetworkNV)
		{
			int n = 0;
			foreach (NetworkNV oItemNV in oNetworkProfile.NVs)
			{
				if (oItemNV.Key == oNetworkNV.Key)
					return n;
				n++;
			}
			return -1;
		}

		/// <summary>
		/// Position by key in the network profile's CP list, or -1.
		/// </summary>
		private int pGetNetworkCPIndex(NetworkProfile oNetworkProfile, NetworkCP oNetworkCP)
		{
			int n = 0;
			foreach (NetworkCP oItemCP in oNetworkProfile.CPs)
			{
				if (oItemCP.Key == oNetworkCP.Key)
					return n;
				n++;
			}
			return -1;
		}

		/* Grid method handlers */
		private void PluginForm_OnFormLoaded(object sender, EventArgs e)
		{
			// Runs once the form has loaded. It fills the grids with layout suspended and attaches
			// the edit handlers only after the rows exist. It then starts a background worker that
			// runs ApplyChanges(false) to make the first committed copies.
			m_oPluginForm.MySuspendLayout();
			this.pLoadGridRows();
			m_oPluginForm.MyResumeLayout(true);
			m_oPluginForm.InternalGrid.OnSnvtTypeChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnDataTypeChanged);
			m_oPluginForm.SupervisorGrid.OnSnvtTypeChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnDataTypeChanged);
			m_oPluginForm.InternalGrid.OnPermanentChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnPermanentChanged);
			m_oPluginForm.SupervisorGrid.OnPermanentChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnPermanentChanged);
			m_oPluginForm.SupervisorGrid.OnNameChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnNameChanged);
			m_oPluginForm.InternalGrid.OnValueChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnValueChanged);
			m_oPluginForm.SupervisorGrid.OnValueChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnValueChanged);
			m_oPluginForm.InternalGrid.OnEventChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnEventChanged);
			m_oPluginForm.SupervisorGrid.OnEventChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnEventChanged);
			m_oPluginForm.InternalGrid.OnTrendChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnTrendChanged);
			m_oPluginForm.SupervisorGrid.OnTrendChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnTrendChanged);
			m_oPluginForm.SupervisorGrid.OnTypeOverrideChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnTypeOverrideChanged);
			m_oPluginForm.InternalGrid.OnTypeOverrideChanged += new TreeGridValueChangedEventHandler(this.TreeGrid_OnTypeOverrideChanged);
			// The type-override reset is wired only for the supervisor grid.
			m_oPluginForm.SupervisorGrid.OnTypeOverrideReset += new TreeGridValueChangedEventHandler(this.TreeGrid_OnTypeOverrideReset);			
			// Edits made while the worker runs wait on the application lock inside each handler.
			BackgroundWorker oBackgroundWorker1 = new BackgroundWorker();
			oBackgroundWorker1.DoWork += new System.ComponentModel.DoWorkEventHandler(this.BackgroundWorker_DoWork);
			oBackgroundWorker1.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.BackgroundWorker_RunWorkerCompleted);
			oBackgroundWorker1.RunWorkerAsync();
		}

		/// <summary>
		/// Takes and releases the application lock, so control returns to LaunchPlugIn only after
		/// any ApplyChanges in progress has finished.
		/// </summary>
		private void PluginForm_OnFormClosed(object sender, FormClosedEventArgs e) {
			System.Threading.Monitor.Enter(m_oTempFxApp);
			System.Threading.Monitor.Exit(m_oTempFxApp);
		}

		/// <summary>
		/// Runs on a worker thread, and passing false means this copy does not count as a user
		/// Apply.
		/// </summary>
		private void BackgroundWorker_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
		{
			this.ApplyChanges(false);
		}

		private void BackgroundWorker_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
		{
			// An exception from the worker is rethrown here, on the UI thread.
			if (e.Error != null)
				throw e.Error;
			m_oPluginForm.SetCursor(System.Windows.Forms.Cursors.Default);
			if (m_bForceJITCompile)
			{
				// In forced mode the dialog accepts itself once the first copy is made.
				m_oPluginForm.RaiseOkButtonClick();
			}
		}

		/// <summary>
		/// Renames a network item after a case-insensitive uniqueness check that ignores the item
		/// itself. On a clash it returns Error and keeps the old name.
		/// </summary>
		private void TreeGrid_OnNameChanged(TreeGrid oTreeGrid, object oNewValue, out ValueChangedEventHandlerReturnValues eHandlerRetValue)
		{
			// Taking and releasing the lock makes this handler wait out any ApplyChanges in
			// progress; each grid handler below begins the same way.
			System.Threading.Monitor.Enter(m_oTempFxApp);
			System.Threading.Monitor.Exit(m_oTempFxApp);
			string strNewItemName = (string)oNewValue;
			NetworkItem oNetworkItem = (NetworkItem)oTreeGrid.CurrentNode.BoundItem;
			NameUniquenessTypes eNameUniquenessType = NameUniquenessTypes.Absolute;
			if (!m_bAbsoluteNameUniqueness)
			{
				if (oNetworkItem is NetworkNV)
					eNameUniquenessType = NameUniquenessTypes.OnlyNVs;
				else
					eNameUniquenessType = NameUniquenessTypes.OnlyCPs;
			}
			if (pCheckNetworkItemName(strNewItemName, oNetworkItem, eNameUniquenessType))
			{
				((NetworkItem)oTreeGrid.CurrentNode.BoundItem).Name = strNewItemName;
				eHandlerRetValue = ValueChangedEventHandlerReturnValues.Ok;
			}
			else
				eHandlerRetValue = ValueChangedEventHandlerReturnValues.Error;
		}

		/// <summary>
		/// Returns the first event of any kind whose EventKey equals the key, or null.
		/// </summary>
		private BaseEvent pGetEventFromKey(EventsCollection oEventList, string strEventKey)
		{
			foreach (BaseEvent oEvent in oEventList)
			{
				if (oEvent.EventKey == strEventKey)
					return oEvent;
			}
			return null;
		}

		/// <summary>
		/// Collects the events that other devices hold on the items linked to this network item:
		/// each target for an input, the source for an output. For structs the field keys are
		/// searched instead of the parent key.
		/// </summary>
		private List<BaseEvent> pGetOtherEvents(NetworkItem oNetworkItem)
		{
			List<BaseEvent> oRetVal = new List<BaseEvent>();
			ISource oSource = null;
			ITarget oTarget = null;
			BaseItem oBaseItem = null;
			string strDevAppKey = null;
			EventsCollection oOthersEvents = null;
			BaseEvent oItemEvent = null;
			int n = -1;
			if (oNetworkItem.Direction == eDirection.Input)
			{
				oSource = (ISource)oNetworkItem;
				foreach (ITarget oCurrentTarget in oSource.Targets)
				{
					oBaseItem = (BaseItem)oCurrentTarget;
					n = oBaseItem.Key.Replace("/", "\\").IndexOf("\\");
					strDevAppKey = oBaseItem.Key.Substring(0, n);
					// TryGetValue leaves null for a device with no stored events, so such a device
					// is skipped.
					m_oTempDictOtherEvents.TryGetValue(strDevAppKey, out oOthersEvents);
					if (oOthersEvents != null)
					{
						if (oNetworkItem.Type is IStructType)
						{
							// For structs the linked item is read as a StructItem and each field
							// key is looked up; an event on the whole struct key is not collected
							// here.
							foreach (BaseItem oSubItem in ((StructItem)oBaseItem).Fields)
							{
								oItemEvent = pGetEventFromKey(oOthersEvents, oSubItem.Key);
								if (oItemEvent != null)
								{
									oRetVal.Add(oItemEvent);
								}
							}
						}
						else
						{
							oItemEvent = pGetEventFromKey(oOthersEvents, oBaseItem.Key);
							if (oItemEvent != null)
							{
								oRetVal.Add(oItemEvent);
							}
						}
					}
				}
			}
			else
			{
				oTarget = (ITarget)oNetworkItem;
				// An output network item is expected to have a source here. A null source throws
				// when its key is read.
				oBaseItem = (BaseItem)oTarget.Source;
				n = oBaseItem.Key.Replace("/", "\\").IndexOf("\\");
				strDevAppKey = oBaseItem.Key.Substring(0, n);
				m_oTempDictOtherEvents.TryGetValue(strDevAppKey, out oOthersEvents);
				if (oOthersEvents != null)
				{
					if (oNetworkItem.Type is IStructType)
					{
						foreach (BaseItem oSubItem in ((StructItem)oBaseItem).Fields)
						{
							oItemEvent = pGetEventFromKey(oOthersEvents, oSubItem.Key);
							if (oItemEvent != null)
							{
								oRetVal.Add(oItemEvent);
							}
						}
					}
					else
					{
						oItemEvent = pGetEventFromKey(oOthersEvents, oBaseItem.Key);
						if (oItemEvent != null)
						{
							oRetVal.Add(oItemEvent);
						}
					}
				}
			}
			return oRetVal;
		}

		/// <summary>
		/// Trend counterpart of pGetOtherEvents, with the same rules for inputs, outputs and struct
		/// fields.
		/// </summary>
		private List<Trend> pGetOtherTrends(NetworkItem oNetworkItem)
		{
			List<Trend> oRetVal = new List<Trend>();
			ISource oSource = null;
			ITarget oTarget = null;
			BaseItem oBaseItem = null;
			string strDevAppKey = null;
			TrendsCollection oOthersTrends = null;
			Trend oTrend = null;
			int n = -1;
			if (oNetworkItem.Direction == eDirection.Input)
			{
				oSource = (ISource)oNetworkItem;
				foreach (ITarget oCurrentTarget in oSource.Targets)
				{
					oBaseItem = (BaseItem)oCurrentTarget;
					n = oBaseItem.Key.Replace("/", "\\").IndexOf("\\");
					strDevAppKey = oBaseItem.Key.Substring(0, n);
					m_oTempDictOtherTrends.TryGetValue(strDevAppKey, out oOthersTrends);
					if (oOthersTrends != null)
					{
						if (oNetworkItem.Type is IStructType)
						{
							foreach (BaseItem oSubItem in ((StructItem)oBaseItem).Fields)
							{
								oTrend = pGetTrendFromKey(oOthersTrends, oSubItem.Key);
								if (oTrend != null)
								{
									oRetVal.Add(oTrend);
								}
							}
						}
						else
						{
							oTrend = pGetTrendFromKey(oOthersTrends, oBaseItem.Key);
							if (oTrend != null)
							{
								oRetVal.Add(oTrend);
							}
						}
					}
				}
			}
			else
			{
				oTarget = (ITarget)oNetworkItem;
				oBaseItem = (BaseItem)oTarget.Source;
				n = oBaseItem.Key.Replace("/", "\\").IndexOf("\\");
				strDevAppKey = oBaseItem.Key.Substring(0, n);
				m_oTempDictOtherTrends.TryGetValue(strDevAppKey, out oOthersTrends);
				if (oOthersTrends != null)
				{
					if (oNetworkItem.Type is IStructType)
					{
						foreach (BaseItem oSubItem in ((StructItem)oBaseItem).Fields)
						{
							oTrend = pGetTrendFromKey(oOthersTrends, oSubItem.Key);
							if (oTrend != null)
							{
								oRetVal.Add(oTrend);
							}
						}
					}
					else
					{
						oTrend = pGetTrendFromKey(oOthersTrends, oBaseItem.Key);
						if (oTrend != null)
						{
							oRetVal.Add(oTrend);
						}
					}
				}
			}
			return oRetVal;
		}

		/// <summary>
		/// Changes the data type of the selected row's item. It counts the dependent data the
		/// change will drop, asks the user, lets listeners report where the item is used, swaps the
		/// item for one of the new type, and rebuilds the row's children.
		/// </summary>
		private void TreeGrid_OnDataTypeChanged(TreeGrid oTreeGrid, object oNewValue, out ValueChangedEventHandlerReturnValues eHandlerRetValue)
		{
			System.Threading.Monitor.Enter(m_oTempFxApp);
			System.Threading.Monitor.Exit(m_oTempFxApp);
			DeviceItem oOldItem = null;
			DeviceNV oNewItem = null;
			DeviceCP oNewCP = null;
			NetworkItem oNetOldItem = null;
			NetworkNV oNetNewItem = null;
			NetworkCP oNetNewCP = null;
			ExpandedStatus eExpended = ExpandedStatus.None;
			int nConditionPropagation = 0;
			int nEventsPropagation = 0;
			int nTrendPropagation = 0;
			string strNewType = oNewValue.ToString();			
			// The new type is built before anything changes, so a failing build leaves the model
			// untouched.
			JALBERIO.Common.Types.Type oCurrType = m_oTypeBuilder.Build(strNewType);
			TreeGridNode oCurrTreeGridNode = oTreeGrid.CurrentNode;
			eHandlerRetValue = ValueChangedEventHandlerReturnValues.Ok;
			nConditionPropagation = 0;
			// Conditions are counted only for the row's own key, while events and trends cover the
			// whole subtree; for network rows, linked items of other devices are added.
			pCountExistingConditions(oCurrTreeGridNode, ref nConditionPropagation);
			nEventsPropagation = 0;
			pCountExistingEvents(oCurrTreeGridNode, ref nEventsPropagation);
			nTrendPropagation = 0;
			pCountExistingTrends(oCurrTreeGridNode, ref nTrendPropagation);			
			List<BaseEvent> oAllEvents = new List<BaseEvent>();
			List<Trend> oAllTrends = new List<Trend>();
			if (oCurrTreeGridNode.BoundItem is NetworkItem)
			{
				oAllEvents = pGetOtherEvents((NetworkItem)oCurrTreeGridNode.BoundItem);
				oAllTrends = pGetOtherTrends((NetworkItem)oCurrTreeGridNode.BoundItem);
			}
			nEventsPropagation = nEventsPropagation + oAllEvents.Count;
			nTrendPropagation = nTrendPropagation + oAllTrends.Count;
			if (nEventsPropagation > 0 || nTrendPropagation > 0 || nConditionPropagation > 0)
			{
				StringBuilder oMsg = new StringBuilder();
				// Example message: 2 events and 1 trend give "Changing the type will cause 2
				// events and 1 trend to be removed." followed by the question.
				oMsg.Append("Changing the type will cause");
				if (nEventsPropagation > 0)
				{
					oMsg.Append(" ");
					oMsg.Append(nEventsPropagation.ToString());
					if (nEventsPropagation > 1)
						oMsg.Append(" events");
					else
						oMsg.Append(" event");
				}
				if (nEventsPropagation > 0 && nTrendPropagation > 0)
					oMsg.Append(" and");
				if (nTrendPropagation > 0)
				{
					oMsg.Append(" ");
					oMsg.Append(nTrendPropagation.ToString());
					if (nTrendPropagation > 1)
						oMsg.Append(" trends");
					else
						oMsg.Append(" trend");
				}
				if (nConditionPropagation > 0) {
					oMsg.Append(" ");
					oMsg.Append(nConditionPropagation.ToString());
					if (nConditionPropagation > 1)
						oMsg.Append(" conditions");
					else
						oMsg.Append(" condition");
				}
				oMsg.Append(" to be removed.\nDo you want continue?");
				if (System.Windows.Forms.MessageBox.Show(oMsg.ToString(), "Information", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information) != System.Windows.Forms.DialogResult.OK)
				{
					eHandlerRetValue = ValueChangedEventHandlerReturnValues.UserAborted;
					return;
				}
			}
			// Sends the item changed event
			if (this.OnItemChanged != null)
			{
				StringBuilder oMsg = new StringBuilder();
				bool bImage = false;
				bool bHGT = false;
				int nItemUsages = 0;
				// Listeners return in nItemUsages a bit mask of where the item is used; the Image
				// and HGT bits of ItemChangedContext are tested.
				this.OnItemChanged(oTreeGrid.CurrentNode.ItemKey, ItemChangedContext.DataType, null, out nItemUsages);
				bImage = ((nItemUsages & (int)ItemChangedContext.Image) != 0);
				bHGT = ((nItemUsages & (int)ItemChangedContext.HGT) != 0);
				if (bImage || bHGT)
				{
					oMsg.Append("This item is used by ");
					if (bImage)
						oMsg.Append("the display");
					if (bHGT && bImage)
						oMsg.Append(" and ");
					if (bHGT)
						oMsg.Append("the web");
					oMsg.Append(".\nChanging the type will cause the item to be removed from ");
					if (bHGT && bImage)
						oMsg.Append("them.");
					else
						oMsg.Append("it.");
					oMsg.Append("\nDo you want continue?");

					if (System.Windows.Forms.MessageBox.Show(oMsg.ToString(), "Information", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information) == DialogResult.Cancel)
					{
						eHandlerRetValue = ValueChangedEventHandlerReturnValues.UserAborted;
						return;
					}
				}
			}
			if (oTreeGrid.CurrentNode.ItemType == ItemTypes.DeviceItem)
			{
				oOldItem = (DeviceItem)oTreeGrid.CurrentNode.BoundItem;
				// For device rows the dependent data is removed before the item is swapped.
				pRemovePropagation(oCurrTreeGridNode, oAllEvents, oAllTrends, nEventsPropagation, nTrendPropagation, nConditionPropagation);
				if (oOldItem is DeviceNV)
				{
					oNewItem = new DeviceNV(oOldItem.Name, oOldItem.Direction, oCurrType, false);
					pReplaceItem(oOldItem, oNewItem);
					oTreeGrid.CurrentNode.BoundItem = oNewItem;
				}
				else
				{
					oNewCP = new DeviceCP(oOldItem.Name, oCurrType, false);
					// A new CP gets default values for the new type before it enters the profile.
					pSetDefault(oNewCP);
					pReplaceItem(oOldItem, oNewCP);
					oTreeGrid.CurrentNode.BoundItem = oNewCP;
				}
				// The child rows are rebuilt for the new item's fields, and the row stays expanded
				// if it was.
				eExpended = oTreeGrid.CurrentNode.Expanded;
				oTreeGrid.CurrentNode.RemoveChildrenNodes();
				if (((DeviceItem)oTreeGrid.CurrentNode.BoundItem).Fields != null && !oTreeGrid.CurrentNode.IsScheduler())
				{
					foreach (IFieldItem oFieldItems in ((DeviceItem)oTreeGrid.CurrentNode.BoundItem).Fields)
					{
						pAddInternalGridRows((DeviceItem)oFieldItems, oTreeGrid.CurrentNode);
					}
				}
				if (eExpended == ExpandedStatus.Expanded)
					oTreeGrid.CurrentNode.ShowChildrenNodes();
				oTreeGrid.CurrentNode.Refresh();
				m_oPluginForm.InternalGrid.BindContextMenus(oTreeGrid.CurrentNode);
			}
			else if (oTreeGrid.CurrentNode.ItemType == ItemTypes.NetworkItem)
			{
				oNetOldItem = (NetworkItem)oTreeGrid.CurrentNode.BoundItem;
				if (oNetOldItem is NetworkNV)
				{
					oNetNewItem = new NetworkNV(oNetOldItem.Name, oCurrType, oNetOldItem.Direction);
					// For network rows the item is swapped first and the type limits are checked
					// on the whole application. On overflow the swap is undone before any
					// dependent data has been removed.
					pReplaceItem(oNetOldItem, oNetNewItem);
					if (!pCheckTypeLimits(m_oTempFxApp))
					{
						pReplaceItem(oNetNewItem, oNetOldItem);
						eHandlerRetValue = ValueChangedEventHandlerReturnValues.LimitsOverflow;
						return;
					}
					pRemovePropagation(oCurrTreeGridNode, oAllEvents, oAllTrends, nEventsPropagation, nTrendPropagation, nConditionPropagation);
					oTreeGrid.CurrentNode.BoundItem = oNetNewItem;
					// Linked device items are rebuilt with the new type as well: targets of an
					// input keep their kind, NV or CP, and the source of an output becomes an
					// output NV.
					if (oNetOldItem.Direction == eDirection.Input)
					{
						foreach (ITarget oNetTarget in ((NetworkNV)oNetOldItem).Targets)
						{
							if (oNetTarget is DeviceItem)
							{
								DeviceItem oDevOldItem = (DeviceItem)oNetTarget;
								DeviceItem oDevNewItem = null;
								if (oDevOldItem is DeviceNV)
								{
									oDevNewItem = new DeviceNV(oDevOldItem.Name, oDevOldItem.Direction, oCurrType, false);
								}
								else
								{
									oDevNewItem = new DeviceCP(oDevOldItem.Name, oCurrType, false);
								}
								pReplaceItem(oDevOldItem, oDevNewItem);
							}
						}
					}
					else
					{
						ISource oOldSource = ((NetworkNV)oNetOldItem).Source;
						if (oOldSource != null)
						{
							if (oOldSource is DeviceItem)
							{
								DeviceItem oDevOldItem = (DeviceItem)oOldSource;
								// The source device item is rebuilt as an output NV with the new
								// type.
								DeviceItem oDevNewItem = new DeviceNV(oDevOldItem.Name, eDirection.Output, oCurrType, false);
								pReplaceItem(oDevOldItem, oDevNewItem);
							}
						}
					}
				}
				else
				{
					oNetNewCP = new NetworkCP(oNetOldItem.Name, oCurrType);
					pSetDefault(oNetNewCP);
					pReplaceItem(oNetOldItem, oNetNewCP);
					if (!pCheckTypeLimits(m_oTempFxApp))
					{
						pReplaceItem(oNetNewCP, oNetOldItem);
						eHandlerRetValue = ValueChangedEventHandlerReturnValues.LimitsOverflow;
						return;
					}
					pRemovePropagation(oCurrTreeGridNode, oAllEvents, oAllTrends, nEventsPropagation, nTrendPropagation, nConditionPropagation);
					oTreeGrid.CurrentNode.BoundItem = oNetNewCP;
					foreach (ITarget oNetTarget in ((NetworkCP)oNetOldItem).Targets)
					{
						if (oNetTarget is DeviceItem)
						{
							DeviceItem oDevOldItem = (DeviceItem)oNetTarget;
							DeviceItem oDevNewItem = new DeviceCP(oDevOldItem.Name, oCurrType, false);
							pReplaceItem(oDevOldItem, oDevNewItem);
						}
					}
				}
				eExpended = oTreeGrid.CurrentNode.Expanded;
				oTreeGrid.CurrentNode.RemoveChildrenNodes();
				if (((NetworkItem)oTreeGrid.CurrentNode.BoundItem).Fields != null && !oTreeGrid.CurrentNode.IsScheduler())
				{
					foreach (IFieldItem oFieldItems in ((NetworkItem)oTreeGrid.CurrentNode.BoundItem).Fields)
					{
						pAddSupervisorGridRows((NetworkItem)oFieldItems, oTreeGrid.CurrentNode);
					}
				}
				if (eExpended == ExpandedStatus.Expanded)
					oTreeGrid.CurrentNode.ShowChildrenNodes();
				oTreeGrid.CurrentNode.Refresh();
				m_oPluginForm.SupervisorGrid.BindContextMenus(oTreeGrid.CurrentNode);
			}
		}

		/// <summary>
		/// Returns the first UserEvent whose key matches, typed as UserLogicEvent; other event
		/// kinds are skipped.
		/// </summary>
		private UserLogicEvent pGetUserEventFromKey(EventsCollection oEvents, string strKey)
		{
			foreach (BaseEvent oEvt in oEvents)
			{
				if (oEvt is UserEvent)
				{
					if (((UserLogicEvent)oEvt).EventKey == strKey)
						return (UserLogicEvent)oEvt;
				}
			}
			return null;
		}

		/// <summary>
		/// Returns the first trend with exactly this key, or null.
		/// </summary>
		private Trend pGetTrendFromKey(TrendsCollection oTrends, string strKey)
		{
			foreach (Trend oTrd in oTrends)
			{
				if (oTrd.Key == strKey)
					return oTrd;
			}
			return null;
		}

		/// <summary>
		/// Sets each leaf of a device CP, through struct fields, to its type's invalid value when
		/// the type has one. Numeric invalid values are tagged with the current unit system.
		/// </summary>
		private void pSetInvalid(DeviceCP oDeviceCP)
		{
			if (oDeviceCP.Type is IStructType)
			{
				if (oDeviceCP.Fields != null)
				{
					foreach (IFieldItem oFieldItems in oDeviceCP.Fields)
					{
						pSetInvalid((DeviceCP)oFieldItems);
					}
				}
			}
			else
			{
				if (oDeviceCP.Type is INumericType)
				{
					if (oDeviceCP.Type.HasInvalid)
					{
						INumericValue oInvalidValue = (INumericValue)((INumericType)oDeviceCP.Type).Invalid;
						oInvalidValue.System = (eMeasureSystem)this.m_eMeasureSystem;
						((BaseItem)oDeviceCP).Value = (Value)oInvalidValue;
					}
				}
				else
				{
					if (oDeviceCP.Type.HasInvalid)
					{
						((BaseItem)oDeviceCP).Value = (Value)oDeviceCP.Type.Invalid;
					}
				}
			}
		}

		/// <summary>
		/// Returns the outer XML of the first TrendEvent child, comparing names case-insensitively.
		/// Otherwise it descends only into the first child node, and it returns null when there are
		/// no children.
		/// </summary>
		private string pGetTrendEventsXmlString(XmlNode oXmlNode)
		{
			foreach (XmlNode oChildNode in oXmlNode.ChildNodes)
			{
				if (oChildNode.Name.ToUpper() == "TRENDEVENT")
				{
					return oChildNode.OuterXml;
				}
			}
			foreach (XmlNode oChildNode in oXmlNode.ChildNodes)
			{
				return pGetTrendEventsXmlString(oChildNode);
			}
			return null;
		}

		/// <summary>
		/// Returns true when no other network item has the same name, ignoring case through
		/// ToUpper. The item itself is skipped by reference, so keeping its own name is accepted.
		/// Absolute checks both NVs and CPs; the other two modes check one list only.
		/// </summary>
		private bool pCheckNetworkItemName(string strItemName, NetworkItem oCurrentNetworkItem, NameUniquenessTypes eNameUniquenessTypes)
		{
			bool bFound = false;
			string oTempItemName = strItemName.ToUpper();
			switch (eNameUniquenessTypes)
			{
				case NameUniquenessTypes.Absolute:
					foreach (NetworkItem oTempNetworkItem in m_oTempFxApp.NetworkProfile.NVs)
					{
						if (oCurrentNetworkItem == oTempNetworkItem)
						{
							continue;
						}
						if (oTempNetworkItem.Name.ToUpper() == oTempItemName)
						{
							bFound = true;
							break;
						}
					}
					if (!bFound)
					{
						foreach (NetworkItem oTempNetworkItem in m_oTempFxApp.NetworkProfile.CPs)
						{
							if (oCurrentNetworkItem == oTempNetworkItem)
							{
								continue;
							}
							if (oTempNetworkItem.Name.ToUpper() == oTempItemName)
							{
								bFound = true;
								break;
							}
						}
					}
					break;
				case NameUniquenessTypes.OnlyNVs:
					foreach (NetworkItem oTempNetworkItem in m_oTempFxApp.NetworkProfile.NVs)
					{
						if (oCurrentNetworkItem == oTempNetworkItem)
						{
							continue;
						}
						if (oTempNetworkItem.Name.ToUpper() == oTempItemName)
						{
							bFound = true;
							break;
						}
					}
					break;
				case NameUniquenessTypes.OnlyCPs:
					foreach (NetworkItem oTempNetworkItem in m_oTempFxApp.NetworkProfile.CPs)
					{
						if (oCurrentNetworkItem == oTempNetworkItem)
						{
							continue;
						}
						if (oTempNetworkItem.Name.ToUpper() == oTempItemName)
						{
							bFound = true;
							break;
						}
					}
					break;
			}
			return !bFound;
		}

		/// <summary>
		/// When the application has a master device, counts network NVs and CPs with struct types,
		/// arrays and plain structs separately, and compares each count with the master's maximum.
		/// Example: with a maximum of 2 arrays, a third array point fails. Without a master nothing
		/// is limited. A message is shown on failure.
		/// </summary>
		private bool pCheckTypeLimits(Application oFxApp)
		{
			MasterDevice oMasterDevice = null;
			StructType oStructType = null;
			int nArraysNumber = 0;
			int nStructNumber = 0;

			/* Gets master */
			foreach (DeviceApplication oDevApp in oFxApp.DeviceApplications)
			{
				if (oDevApp.Device is MasterDevice)
				{
					oMasterDevice = (MasterDevice)oDevApp.Device;
					break;
				}
			}
			if (oMasterDevice != null)
			{
				foreach (NetworkItem oNetworkItem in oFxApp.NetworkProfile.NVs)
				{
					if (oNetworkItem.Type is StructType)
					{
						oStructType = (StructType)oNetworkItem.Type;
						if (oStructType.IsArray)
							nArraysNumber++;
						else
							nStructNumber++;
					}
				}
				foreach (NetworkItem oNetworkItem in oFxApp.NetworkProfile.CPs)
				{
					if (oNetworkItem.Type is StructType)
					{
						oStructType = (StructType)oNetworkItem.Type;
						if (oStructType.IsArray)
							nArraysNumber++;
						else
							nStructNumber++;
					}
				}
				if (nArraysNumber > oMasterDevice.MaxNumArrayVariables)
				{
					System.Windows.Forms.MessageBox.Show("The number of array points sent to supervisor is out of range", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
					return false;
				}
				if (nStructNumber > oMasterDevice.MaxNumStructVariables)
				{
					System.Windows.Forms.MessageBox.Show("The number of structured points sent to supervisor is out of range", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// A device input NV counts toward the NV limit when it has a source. An output NV counts
		/// once if it has at least one target. Every CP counts. The master also limits the total
		/// number of network NVs and CPs.
		/// </summary>
		private bool pCheckPointsNumberLimits(Application oFxApp)
		{
			MasterDevice oMasterDevice = null;
			int nNVsNumber = 0;
			foreach (DeviceApplication oDevApp in oFxApp.DeviceApplications)
			{
				if (oDevApp.Device is MasterDevice)
					oMasterDevice = (MasterDevice)oDevApp.Device;
				// The NV counter restarts for each device application; the master is whichever
				// device application has a MasterDevice.
				nNVsNumber = 0;
				foreach (DeviceNV oDevNV in oDevApp.Profile.VolatilesItems)
				{
					if (oDevNV.Direction == eDirection.Input)
					{
						if (((DeviceItem)oDevNV).Source is NetworkItem || ((DeviceItem)oDevNV).Source is DeviceItem)
						{
							nNVsNumber++;
						}
					}
					else
					{
						// An output NV counts once however many linked targets it has, hence the
						// break.
						foreach (ITarget oTarget in ((DeviceItem)oDevNV).Targets)
						{
							if (oTarget is NetworkItem || oTarget is DeviceItem)
							{
								nNVsNumber++;
								break;
							}
						}
					}
				}
				if (nNVsNumber > ((Device)oDevApp.Device).MaxNumNV)
				{
					System.Windows.Forms.MessageBox.Show("The number of volatile points of device \"" + oDevApp.Name + "\" is out of range", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
					return false;
				}
				
				if (oDevApp.Profile.PermanentItems.Count > ((Device)oDevApp.Device).MaxNumCP)
				{
					System.Windows.Forms.MessageBox.Show("The number of permanent points of device \"" + oDevApp.Name + "\" is out of range", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
					return false;
				}
			}
			if (oMasterDevice != null)
			{
				if (oFxApp.NetworkProfile.NVs.Count > oMasterDevice.MaxNumDistributedNV)
				{
					System.Windows.Forms.MessageBox.Show("The number of volatile points sent to supervisor is out of range", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
					return false;
				}
				if (oFxApp.NetworkProfile.CPs.Count > oMasterDevice.MaxNumDistributedCP)
				{
					System.Windows.Forms.MessageBox.Show("The number of permanent points sent to supervisor is out of range", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
					return false;
				}
			}
			
			return true;
		}

		/// <summary>
		/// Copies type overrides leaf by leaf. Struct fields are paired by position, so both items
		/// need the same field layout, as they have when built from the same type.
		/// </summary>
		private void pCopyTypeOverride(NetworkItem oSrcItem, NetworkItem oDstItem)
		{
			if (oSrcItem.Type is IStructType)
			{
				int n = 0;
				foreach (IFieldItem oFieldItem in oSrcItem.Fields)
				{					
					pCopyTypeOverride((NetworkItem)oFieldItem, (NetworkItem)oDstItem.Fields[n]);
					n++;
				}
			}
			else
			{
				oDstItem.TypeOverride = oSrcItem.TypeOverride;
			}
		}

		/// <summary>
		/// Sets a network CP to its default. A scheduler type gets the default of the whole type,
		/// and other structs are handled field by field. A leaf takes the default of its override
		/// if it has one, else of its type, and numeric values are tagged with the current unit
		/// system.
		/// </summary>
		private void pSetDefault(NetworkCP oNetworkCP)
		{
			if (IsScheduler(oNetworkCP.Type))
			{
				oNetworkCP.Value = (Value)((AbstractType)oNetworkCP.Type).GetDefault();
			}
			else
			{
				if (oNetworkCP.Type is IStructType)
				{
					if (oNetworkCP.Fields != null)
					{
						foreach (IFieldItem oFieldItems in oNetworkCP.Fields)
						{
							pSetDefault((NetworkCP)oFieldItems);
						}
					}
				}
				else
				{
					Value oValue = null;
					if (oNetworkCP.TypeOverride == null)
						oValue = (Value)((AbstractType)oNetworkCP.Type).GetDefault();
					else
						oValue = (Value)((AbstractType)oNetworkCP.TypeOverride).GetDefault();
					if (oNetworkCP.Type is INumericType)
						((INumericValue)oValue).System = (eMeasureSystem)m_eMeasureSystem;		
					oNetworkCP.Value = oValue;
				}
			}
		}

		/// <summary>
		/// Device counterpart of pSetDefault; a leaf always takes the default of its data type,
		/// whatever its override.
		/// </summary>
		private void pSetDefault(DeviceCP oDeviceCP)
		{
			if (IsScheduler(oDeviceCP.Type))
			{
				oDeviceCP.Value = (Value)((AbstractType)oDeviceCP.Type).GetDefault();
			}
			else
			{
				if (oDeviceCP.Type is IStructType)
				{
					if (oDeviceCP.Fields != null)
					{
						foreach (IFieldItem oFieldItems in oDeviceCP.Fields)
						{
							pSetDefault((DeviceCP)oFieldItems);
						}
					}
				}
				else
				{
					Value oValue = (Value)((AbstractType)oDeviceCP.Type).GetDefault();
					if (oDeviceCP.Type is INumericType)
						((INumericValue)oValue).System = (eMeasureSystem)m_eMeasureSystem;						
					oDeviceCP.Value = oValue;
				}
			}
		}

		/// <summary>
		/// A non-zero value creates a trend and zero removes it. Creation is refused with
		/// LimitsOverflow once the working trends reach the device maximum. If the committed copy
		/// had a trend on this key and the item's type ID is unchanged since the last apply, a
		/// clone of that trend is restored with its settings; otherwise a new periodic trend is
		/// built.
		/// </summary>
		private void TreeGrid_OnTrendChanged(TreeGrid oTreeGrid, object oNewValue, out ValueChangedEventHandlerReturnValues eHandlerRetValue)
		{
			System.Threading.Monitor.Enter(m_oTempFxApp);
			System.Threading.Monitor.Exit(m_oTempFxApp);
			eHandlerRetValue = ValueChangedEventHandlerReturnValues.Ok;
			bool bCreate = (Convert.ToInt32(oNewValue) != 0);
			Trend oNewTrend = null;
			string strCurrItemKey = oTreeGrid.CurrentNode.ItemKey;
			if (bCreate)
			{
				if (m_oTempTrends.Count >= m_oSelectedDevApp.Device.MaxNumTrends)
				{
					eHandlerRetValue = ValueChangedEventHandlerReturnValues.LimitsOverflow;
					return;
				}
				Trend oTrend = pGetTrendFromKey(m_oTrends, strCurrItemKey);
				JALBERIO.Common.Types.Type oOldItemDataType = pRetrieveItemDataType(m_oFxApp, strCurrItemKey);
				JALBERIO.Common.Types.Type oCurrItemDataType = pRetrieveItemDataType(m_oTempFxApp, strCurrItemKey);
				if (oTrend != null && oOldItemDataType.NumericID == oCurrItemDataType.NumericID)
				{
					Trend oClonedTrend = pCloneSingleTrend(oTrend);
					m_oTempTrends.Add(oClonedTrend);
				}
				else
				{
					string strItemName = oTreeGrid.CurrentNode.FullItemName;
					if (strItemName.Length > K_MAX_TREND_NAME_LENGTH)
						strItemName = strItemName.Substring(0, K_MAX_TREND_NAME_LENGTH);
					bool bSharedSamplePeriod = false;
					// The device's trend settings must contain a SharedSamplePeriod element with a
					// text child. The value "1" makes a new trend take the sample period of the
					// first existing trend; otherwise the device's default period is used.
					bSharedSamplePeriod = ((Device)m_oSelectedDevApp.Device).TrendSettings.SelectSingleNode("SharedSamplePeriod").FirstChild.Value == "1";
					oNewTrend = new Trend(strItemName, JALBERIO.Common.Trends.eTrendMode.Periodic_Sample, 0);
					oNewTrend.Key = strCurrItemKey;
					if (bSharedSamplePeriod && m_oTempTrends.Count > 0)
						oNewTrend.SamplePeriod = m_oTempTrends[0].SamplePeriod;
					else
						oNewTrend.SamplePeriod = (int)((Device)m_oSelectedDevApp.Device).TrendSamplePeriod;
					// Numeric items record the unit ID for the current unit system; others use
					// "0".
					oNewTrend.SetUnitConvID(oCurrItemDataType is INumericType ? ((INumericType)oCurrItemDataType).UnitsOfMeasures[(eMeasureSystem)this.m_eMeasureSystem].UnitID.ToString() : "0");
					m_oTempTrends.Add(oNewTrend);
				}
			}
			else
			{
				// Unchecking an item that has no trend changes nothing.
				Trend oTrendToRemove = pGetTrendFromKey(m_oTempTrends, oTreeGrid.CurrentNode.ItemKey);
				if (oTrendToRemove != null)
				{
					m_oTempTrends.Remove(oTrendToRemove);
				}
			}
		}

		/// <summary>
		/// Event counterpart of the trend handler, with the same limit and restore logic. For enum
		/// items a restore also needs the old and new type overrides to match through
		/// pCompareEnumTypes. An item missing from the committed application always gets a new
		/// event.
		/// </summary>
		private void TreeGrid_OnEventChanged(TreeGrid oTreeGrid, object oNewValue, out ValueChangedEventHandlerReturnValues eHandlerRetValue)
		{
			System.Threading.Monitor.Enter(m_oTempFxApp);
			System.Threading.Monitor.Exit(m_oTempFxApp);
			eHandlerRetValue = ValueChangedEventHandlerReturnValues.Ok;
			bool bCreate = (Convert.ToInt32(oNewValue) != 0);
			UserLogicEvent oNewItemEvent = null;
			if (bCreate)
			{
				if (m_oTempEvents.Count >= m_oSelectedDevApp.Device.MaxNumEvents)
				{
					eHandlerRetValue = ValueChangedEventHandlerReturnValues.LimitsOverflow;
					return;
				}
				string strEventKey = oTreeGrid.CurrentNode.ItemKey;
				UserLogicEvent oEvent = pGetUserEventFromKey(m_oEvents, strEventKey);
				JALBERIO.Common.Types.Type oOldItemDataType = pRetrieveItemDataType(m_oFxApp, strEventKey);
				JALBERIO.Common.Types.Type oCurrItemDataType = pRetrieveItemDataType(m_oTempFxApp, strEventKey);
				JALBERIO.Common.Types.EnumType oOldEnumOverride = (JALBERIO.Common.Types.EnumType)pRetrieveItemTypeOverride(m_oFxApp, strEventKey);
				JALBERIO.Common.Types.EnumType oCurrEnumOverride = (JALBERIO.Common.Types.EnumType)pRetrieveItemTypeOverride(m_oTempFxApp, strEventKey);
				bool bCompare = true;
				if (oOldItemDataType != null && oOldItemDataType.NumericID == oCurrItemDataType.NumericID)
				{
					if (oOldItemDataType is IEnumType)
					{
						bCompare = pCompareEnumTypes(oOldEnumOverride, oCurrEnumOverride);
					}
				}
				else
					bCompare = false;
				if (oEvent != null && bCompare)
				{
					BaseEvent oClonedEvent = pCloneSingleEvent(oEvent);
					m_oTempEvents.Add(oClonedEvent);
				}
				else
				{
					List<ILogicEventState> oLogicStates = pGetEventStates(oTreeGrid.CurrentNode.ItemDataType, oTreeGrid.CurrentNode.ItemTypeOverride);
					string strItemName = oTreeGrid.CurrentNode.FullItemName;
					if (strItemName.Length > K_MAX_EVENT_NAME_LENGTH)
						strItemName = strItemName.Substring(0, K_MAX_EVENT_NAME_LENGTH);
					oNewItemEvent = new UserLogicEvent(strItemName, oTreeGrid.CurrentNode.ItemKey, null, oLogicStates);
					// A new event shows on the display only while fewer than MaxNumDisplayEvents
					// working events do, and a maximum of 0 means no limit. Example: with a
					// maximum of 4 and 4 already shown, the event is created with SendUI false.
					int nCurItemEventsNumOnDisplay = 0;
					foreach (BaseEvent oEvents in m_oTempEvents)
					{
						if (oEvents.SendUI)
						{
							nCurItemEventsNumOnDisplay++;
						}
					}
					if (m_oSelectedDevApp.Device.MaxNumDisplayEvents > 0)
					{
						if (nCurItemEventsNumOnDisplay >= m_oSelectedDevApp.Device.MaxNumDisplayEvents)
						{
							oNewItemEvent.SendUI = false;
						}
						else
						{
							oNewItemEvent.SendUI = true;
						}
					}
					else
					{
						oNewItemEvent.SendUI = true;
					}
					// New events are always broadcast.
					oNewItemEvent.Broadcast = true;
					m_oTempEvents.Add(oNewItemEvent);
				}
			}
			else
			{
				UserLogicEvent oEventToRemove = pGetUserEventFromKey(m_oTempEvents, oTreeGrid.CurrentNode.ItemKey);
				if (oEventToRemove != null)
				{
					m_oTempEvents.Remove(oEventToRemove);
				}
			}
		}

		/// <summary>
		/// Applies an enum type override on enum rows; other rows are only refreshed. An override
		/// equal to the current one, or to the data type when there is none, changes nothing.
		/// </summary>
		private void TreeGrid_OnTypeOverrideChanged(TreeGrid oTreeGrid, object oNewValue, out ValueChangedEventHandlerReturnValues eHandlerRetValue)
		{
			System.Threading.Monitor.Enter(m_oTempFxApp);
			System.Threading.Monitor.Exit(m_oTempFxApp);
			eHandlerRetValue = ValueChangedEventHandlerReturnValues.Ok;
			NetworkCP oNetworkCP = null;
			DeviceCP oDeviceCP = null;
			if (oTreeGrid.CurrentNode.IsEnumType())
			{
				States oEnumStates = (States)oNewValue;
				JALBERIO.Common.Types.EnumType oNewEnumType = m_oTypeBuilder.BuildEnumType(oEnumStates);
				JALBERIO.Common.Types.EnumType oOldEnumType = (JALBERIO.Common.Types.EnumType)oTreeGrid.CurrentNode.ItemDataType;
				if (oTreeGrid.CurrentNode.ItemTypeOverride != null)
					oOldEnumType = (JALBERIO.Common.Types.EnumType)oTreeGrid.CurrentNode.ItemTypeOverride;
				if (pCompareEnumTypes(oOldEnumType, oNewEnumType))
					return;
				int nConditionPropagation = 0;
				// Counts the events in the row's subtree; if any are found, the user is warned
				// first.
				pCountExistingEvents(oTreeGrid.CurrentNode, ref nConditionPropagation);
				if (nConditionPropagation > 0)
				{
					if (System.Windows.Forms.MessageBox.Show("Changing the type override will cause the event to be removed.\nDo you want continue?", "Information", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information) != System.Windows.Forms.DialogResult.OK)
					{
						return;
					}
				}
				if (oTreeGrid.CurrentNode.IsPermanent())
				{
					// For permanent rows the current value is checked against the new states. If
					// its value is missing, the user can accept a reset to the first state or
					// cancel; if only its name is missing, the shown name is updated.
					switch (oTreeGrid.CurrentNode.CheckEnumValueAfterTypeOverride(oNewEnumType))
					{
						case CheckEnumValueAfterTypeOverrideRetValues.MissingValue:
							if (System.Windows.Forms.MessageBox.Show("The type override will cause the item value to be changed.\nDo you want continue?", "Information", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information) == System.Windows.Forms.DialogResult.OK)
							{
								if (oTreeGrid.CurrentNode.BoundItem is NetworkCP)
								{
									oNetworkCP = (NetworkCP)oTreeGrid.CurrentNode.BoundItem;
									oNetworkCP.Value = oNewEnumType.CreateValue(oNewEnumType.States[0]);
								}
								else if (oTreeGrid.CurrentNode.BoundItem is DeviceCP)
								{
									oDeviceCP = (DeviceCP)oTreeGrid.CurrentNode.BoundItem;
									oDeviceCP.Value = oNewEnumType.CreateValue(oNewEnumType.States[0]);
								}
							}
							else
							{
								return;
							}
							break;
						case CheckEnumValueAfterTypeOverrideRetValues.MissingName:
							oTreeGrid.CurrentNode.UpdateEnumName(oNewEnumType);
							break;
					}
				}
				switch (oTreeGrid.CurrentNode.ItemType)
				{
					case ItemTypes.DeviceItem:
						((DeviceItem)oTreeGrid.CurrentNode.BoundItem).TypeOverride = oNewEnumType;
						break;
					case ItemTypes.NetworkItem:
						((NetworkItem)oTreeGrid.CurrentNode.BoundItem).TypeOverride = oNewEnumType;
						break;
				}
				// Removes eventual logic states on the fly created
				UserLogicEvent oEvent = pGetUserEventFromKey(m_oTempEvents, oTreeGrid.CurrentNode.ItemKey);
				// The item's event is removed after the override is set, since its states came
				// from the previous type.
				if (oEvent != null)
				{
					m_oTempEvents.Remove(oEvent);
				}
			}
			oTreeGrid.CurrentNode.Refresh();
		}

		/// <summary>
		/// Clears the type override and removes the row's own event, asking first when the row's
		/// subtree has events. Cancelling returns UserAborted with nothing changed.
		/// </summary>
		private void TreeGrid_OnTypeOverrideReset(TreeGrid oTreeGrid, object oNewValue, out ValueChangedEventHandlerReturnValues eHandlerRetValue)
		{
			System.Threading.Monitor.Enter(m_oTempFxApp);
			System.Threading.Monitor.Exit(m_oTempFxApp);
			eHandlerRetValue = ValueChangedEventHandlerReturnValues.Ok;
			int nConditionPropagation = 0;
			pCountExistingEvents(oTreeGrid.CurrentNode, ref nConditionPropagation);
			if (nConditionPropagation > 0)
			{
				if (System.Windows.Forms.MessageBox.Show("Resetting the type override will cause the event to be removed.\nDo you want continue?", "Information", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information) != System.Windows.Forms.DialogResult.OK)
				{
					eHandlerRetValue = ValueChangedEventHandlerReturnValues.UserAborted;
					return;
				}
			}
			switch (oTreeGrid.CurrentNode.ItemType)
			{
				case ItemTypes.NetworkItem:
					((NetworkItem)oTreeGrid.CurrentNode.BoundItem).TypeOverride = null;
					if (oTreeGrid.CurrentNode.IsEnumType())
						oTreeGrid.CurrentNode.UpdateEnumName(null);
					break;
				case ItemTypes.DeviceItem:
					((DeviceItem)oTreeGrid.CurrentNode.BoundItem).TypeOverride = null;
					if (oTreeGrid.CurrentNode.IsEnumType())
						oTreeGrid.CurrentNode.UpdateEnumName(null);
					break;
			}
			// Removes eventual logic state
			UserLogicEvent oEvent = pGetUserEventFromKey(m_oTempEvents, oTreeGrid.CurrentNode.ItemKey);
			if (oEvent != null)
			{
				m_oTempEvents.Remove(oEvent);
			}
		}

		/// <summary>
		/// Stores the grid's value on a device or network CP and refreshes the row; other items are
		/// ignored. The return value stays Undefined in every case.
		/// </summary>
		private void TreeGrid_OnValueChanged(TreeGrid oTreeGrid, object oNewValue, out ValueChangedEventHandlerReturnValues eHandlerRetValue)
		{
			System.Threading.Monitor.Enter(m_oTempFxApp);
			System.Threading.Monitor.Exit(m_oTempFxApp);
			eHandlerRetValue = ValueChangedEventHandlerReturnValues.Undefined;
			if (oTreeGrid.CurrentNode.BoundItem is DeviceCP)
			{
				((DeviceCP)oTreeGrid.CurrentNode.BoundItem).Value = (Value)oNewValue;
				oTreeGrid.CurrentNode.Refresh();
			}
			else if (oTreeGrid.CurrentNode.BoundItem is NetworkCP)
			{
				((NetworkCP)oTreeGrid.CurrentNode.BoundItem).Value = (Value)oNewValue;
				oTreeGrid.CurrentNode.Refresh();
			}
		}

		/// <summary>
		/// Switches a row between volatile (NV) and permanent (CP); a value of 1 means permanent.
		/// The conditions on the row's key are removed first, after the user confirms.
		/// </summary>
		private void TreeGrid_OnPermanentChanged(TreeGrid oTreeGrid, object oNewValue, out ValueChangedEventHandlerReturnValues eHandlerRetValue)
		{
			System.Threading.Monitor.Enter(m_oTempFxApp);
			System.Threading.Monitor.Exit(m_oTempFxApp);
			DeviceItem oOldDevItem = null;
			DeviceItem oNewDevItem = null;
			DeviceNV oDevNV = null;
			DeviceCP oDevCP = null;
			NetworkItem oOldNetworkItem = null;
			NetworkItem oNewNetworkItem = null;
			NetworkNV oNetworkNV = null;
			NetworkCP oNetworkCP = null;
			ExpandedStatus eExpended = ExpandedStatus.None;
			TreeGridNode oCurrTreeGridNode = oTreeGrid.CurrentNode;
			eHandlerRetValue = ValueChangedEventHandlerReturnValues.Ok;
			bool bPermanentChanged = (int)oNewValue == 1;
			int nConditionPropagation = 0;
			pCountExistingConditions(oCurrTreeGridNode, ref nConditionPropagation);
			if (nConditionPropagation > 0)
			{
				StringBuilder oMsg = new StringBuilder();
				oMsg.Append("Changing the persistency to Volatile ");
				oMsg.Append(nConditionPropagation.ToString() + " conditions will be removed.\nDo you want continue?");
				if (System.Windows.Forms.MessageBox.Show(oMsg.ToString(), "Information", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information) != System.Windows.Forms.DialogResult.OK)
				{
					eHandlerRetValue = ValueChangedEventHandlerReturnValues.UserAborted;
					return;
				}
				this.pRemoveCondition(oCurrTreeGridNode);
			}
			if (oCurrTreeGridNode.ItemType == ItemTypes.DeviceItem)
			{
				oOldDevItem = (DeviceItem)oCurrTreeGridNode.BoundItem;
				// A device NV becomes a CP with default values, and a CP becomes an NV keeping its
				// direction. If the point limits are exceeded, the swap is undone and
				// LimitsOverflow is returned.
				if (oOldDevItem is DeviceNV && bPermanentChanged)
				{
					oDevCP = new DeviceCP(oOldDevItem.Name, oOldDevItem.Type, false);

					oNewDevItem = oDevCP;
					pSetDefault(oDevCP);
					pReplaceItem(oOldDevItem, oDevCP);
					if (!pCheckPointsNumberLimits(m_oTempFxApp))
					{
						pReplaceItem(oDevCP, oOldDevItem);
						eHandlerRetValue = ValueChangedEventHandlerReturnValues.LimitsOverflow;
						return;
					}
				}
				if (oOldDevItem is DeviceCP && !bPermanentChanged)
				{
					oDevNV = new DeviceNV(oOldDevItem.Name, oOldDevItem.Direction, oOldDevItem.Type, false);

					oNewDevItem = oDevNV;
					pReplaceItem(oOldDevItem, oDevNV);
					if (!pCheckPointsNumberLimits(m_oTempFxApp))
					{
						pReplaceItem(oDevNV, oOldDevItem);
						eHandlerRetValue = ValueChangedEventHandlerReturnValues.LimitsOverflow;
						return;
					}
				}
				oTreeGrid.CurrentNode.BoundItem = oNewDevItem;
				eExpended = oTreeGrid.CurrentNode.Expanded;
				oTreeGrid.CurrentNode.RemoveChildrenNodes();
				if (((DeviceItem)oTreeGrid.CurrentNode.BoundItem).Fields != null && !oTreeGrid.CurrentNode.IsScheduler())
				{
					foreach (IFieldItem oFieldItems in ((DeviceItem)oTreeGrid.CurrentNode.BoundItem).Fields)
					{
						pAddInternalGridRows((DeviceItem)oFieldItems, oTreeGrid.CurrentNode);
					}
				}
				if (eExpended == ExpandedStatus.Expanded)
					oTreeGrid.CurrentNode.ShowChildrenNodes();
				oTreeGrid.CurrentNode.Refresh();
				m_oPluginForm.InternalGrid.BindContextMenus(oTreeGrid.CurrentNode);
			}
			else if (oCurrTreeGridNode.ItemType == ItemTypes.NetworkItem)
			{
				oOldNetworkItem = (NetworkItem)oCurrTreeGridNode.BoundItem;
				// The name must be free among the kind the item becomes; for example, an NV
				// turning into a CP is checked against the CPs.
				NameUniquenessTypes eNameUniquenessType = NameUniquenessTypes.OnlyNVs;
				if (bPermanentChanged)
					eNameUniquenessType = NameUniquenessTypes.OnlyCPs;
				if (!pCheckNetworkItemName(oOldNetworkItem.Name, oOldNetworkItem, eNameUniquenessType))
				{
					eHandlerRetValue = ValueChangedEventHandlerReturnValues.ItemNameDuplicated;
					return;
				}
				if (oOldNetworkItem is NetworkNV && bPermanentChanged)
				{
					oNetworkNV = (NetworkNV)oOldNetworkItem;
					oNetworkCP = new NetworkCP(oOldNetworkItem.Name, oOldNetworkItem.Type);

					oNewNetworkItem = oNetworkCP;
					// The override is copied before the defaults are set, so an enum leaf gets the
					// default of its override.
					pCopyTypeOverride(oNetworkNV, oNetworkCP);
					pSetDefault(oNetworkCP);
					pReplaceItem(oNetworkNV, oNetworkCP);
					// Device items fed by the network item follow it: device targets become device
					// CPs here, and device NVs in the opposite direction.
					foreach (ITarget oTarget in oNetworkNV.Targets)
					{
						if (oTarget is DeviceItem)
						{
							DeviceItem oDevOldItem = (DeviceItem)oTarget;
							DeviceItem oDevNewItem = new DeviceCP(oDevOldItem.Name, oDevOldItem.Type, false);
							pReplaceItem(oDevOldItem, oDevNewItem);
						}
					}
					if (!pCheckPointsNumberLimits(m_oTempFxApp))
					{						
						// The undo restores the network item and turns its device targets back,
						// then returns LimitsOverflow.
						pReplaceItem(oNetworkCP, oNetworkNV);
						foreach (ITarget oTarget in oNetworkCP.Targets)
						{
							if (oTarget is DeviceItem)
							{
								DeviceItem oDevOldItem = (DeviceItem)oTarget;
								DeviceItem oDevNewItem = new DeviceNV(oDevOldItem.Name, oDevOldItem.Direction, oDevOldItem.Type, false);
								pReplaceItem(oDevOldItem, oDevNewItem);
							}
						}
						eHandlerRetValue = ValueChangedEventHandlerReturnValues.LimitsOverflow;
						return;
					}
				}
				if (oOldNetworkItem is NetworkCP && !bPermanentChanged)
				{
					// Array structs cannot become volatile, so the change is refused with an Error
					// result and a message.
					if (oOldNetworkItem.Type is StructType)
					{
						if (((StructType)oOldNetworkItem.Type).IsArray)
						{
							eHandlerRetValue = ValueChangedEventHandlerReturnValues.Error;
							System.Windows.Forms.MessageBox.Show("The type is not compatible with a volatile point. Please change it", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
							return;
						}
					}
					oNetworkCP = (NetworkCP)oOldNetworkItem;
					oNetworkNV = new NetworkNV(oOldNetworkItem.Name, oNetworkCP.Type, oNetworkCP.Direction);

					oNewNetworkItem = oNetworkNV;
					pCopyTypeOverride(oNetworkCP, oNetworkNV);					
					pReplaceItem(oNetworkCP, oNetworkNV);
					foreach (ITarget oTarget in oNetworkCP.Targets)
					{
						if (oTarget is DeviceItem)
						{
							DeviceItem oDevOldItem = (DeviceItem)oTarget;
							DeviceItem oDevNewItem = new DeviceNV(oDevOldItem.Name, oDevOldItem.Direction, oDevOldItem.Type, false);
							pReplaceItem(oDevOldItem, oDevNewItem);
						}
					}
					if (!pCheckPointsNumberLimits(m_oTempFxApp))
					{
						pReplaceItem(oNetworkNV, oNetworkCP);
						foreach (ITarget oTarget in oNetworkNV.Targets)
						{
							if (oTarget is DeviceItem)
							{
								DeviceItem oDevOldItem = (DeviceItem)oTarget;
								DeviceItem oDevNewItem = new DeviceCP(oDevOldItem.Name, oDevOldItem.Type, false);
								pReplaceItem(oDevOldItem, oDevNewItem);
							}
						}
						eHandlerRetValue = ValueChangedEventHandlerReturnValues.LimitsOverflow;
						return;
					}
				}				
				oTreeGrid.CurrentNode.BoundItem = oNewNetworkItem;
				eExpended = oTreeGrid.CurrentNode.Expanded;
				oTreeGrid.CurrentNode.RemoveChildrenNodes();
				if (((NetworkItem)oTreeGrid.CurrentNode.BoundItem).Fields != null && !oTreeGrid.CurrentNode.IsScheduler())
				{
					foreach (IFieldItem oFieldItems in ((NetworkItem)oTreeGrid.CurrentNode.BoundItem).Fields)
					{
						pAddSupervisorGridRows((NetworkItem)oFieldItems, oTreeGrid.CurrentNode);
					}
				}
				if (eExpended == ExpandedStatus.Expanded)
					oTreeGrid.CurrentNode.ShowChildrenNodes();
				oTreeGrid.CurrentNode.Refresh();
				// The available type list is reloaded after the new item is bound to the row.
				oTreeGrid.CurrentNode.LoadAvailableTypeList();
				m_oPluginForm.SupervisorGrid.BindContextMenus(oTreeGrid.CurrentNode);
			}
		}
	}
}
