/*
 * Reads the Displays section of 4.x documents, which lay out a master Configuration followed by
 * SlaveConfigurations. The master is treated as bus 1 and each slave as the next bus index. Every
 * Display element is passed to the displays builder together with a synthetic application key
 * "D<index>", its parsed display mode and a standalone XML copy of the element. FromVersion,
 * ToVersion and DoParseDisplayType are virtual so that later formats can reuse this flow with a
 * different attribute name.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data
{
	public class DisplaysParserV4 : ISectionParser
	{
		#region ISectionParser Members

		public eApdSectionID ApdSectionID
		{
			get { return eApdSectionID.Displays; }
		}

		public virtual Version FromVersion
		{
			get { return new Version(4, 0, 0); }
		}

		public virtual Version ToVersion
		{
			get { return new Version(4, Int32.MaxValue, Int32.MaxValue); }
		}

		public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			IDisplaysBuilder oDisplaysBuilder = oUnknownBuilder.QueryInterface<IDisplaysBuilder>();
			if( oDisplaysBuilder == null )
				return;

			// The master configuration is always index 1. Slaves are numbered 2, 3 and so on in
			// document order.
			Int32 nBusIndex = 1;
			XPathNavigator oNavigator = oXPathDocument.CreateNavigator();

			// Configuration: We want to parse the APD counter at all in any case
			if (oParseEventHandler != null)
				oParseEventHandler.HandleEvent(eParseEvent.eParseApdDisplays, nBusIndex);

			// The master's Displays live directly under the root Configuration element, unlike
			// slave Displays.
			XPathNavigator oNavigatorDevice = oNavigator.SelectSingleNode("Configuration");
			pParseDisplays(oNavigatorDevice, nBusIndex, oDisplaysBuilder);
			oNavigatorDevice = null;

			// Slaves
			XPathNodeIterator oSlaveConfigIterator = oNavigator.Select("Configuration/SlaveConfigurations/Configuration");
			while (oSlaveConfigIterator.MoveNext())
			{
				// The index is incremented before the event and the parse, so the first slave
				// reports 2.
				nBusIndex++;

				if (oParseEventHandler != null)
					oParseEventHandler.HandleEvent(eParseEvent.eParseApdDisplays, nBusIndex);

				pParseDisplays(oSlaveConfigIterator.Current, nBusIndex, oDisplaysBuilder);
			}
		}

		#endregion

		#region Private Methods

		private void pParseDisplays(XPathNavigator oNavigatorDevice, Int32 nDevAppID, IDisplaysBuilder oDisplaysBuilder)
		{
			// Example: bus index 3 produces the key "D3". EventsParserV4 builds its keys with the
			// same rule.
			String strNewDevAppKey = "D" + nDevAppID.ToString();

			XPathNavigator oNavigatorDisplays = oNavigatorDevice.SelectSingleNode("Displays");
			// A configuration without a Displays element adds nothing, although the parse event
			// has already been raised for it.
			if (oNavigatorDisplays == null)
				return;

			XPathNodeIterator oDisplayIterator = oNavigatorDisplays.Select("Display");
			while (oDisplayIterator.MoveNext())
			{
				eFXDisplayMode eDisplayMode = DoParseDisplayType(oDisplayIterator.Current);

				String strXmlData = oDisplayIterator.Current.OuterXml;
				// The element's OuterXml text is rebuilt into an XmlNode, so the builder receives
				// an XmlNode instead of an XPath navigator.
				XmlNode oXmlConfiguration = Utility.BuildXmlNodeFromXmlStream(strXmlData);

				oDisplaysBuilder.AddDisplay(strNewDevAppKey, eDisplayMode, oXmlConfiguration);
			}

		}

		/// <summary>
		/// Reads the display mode from the DisplayType attribute and asserts that it is present.
		/// Enum.Parse then maps it by member name, for example "Remote" to eFXDisplayMode.Remote.
		/// </summary>
		protected virtual eFXDisplayMode DoParseDisplayType(XPathNavigator oNavigatorDisplay)
		{
			String strAttrDisplayMode = oNavigatorDisplay.GetAttribute("DisplayType", "");
			Check.Assert(!String.IsNullOrEmpty(strAttrDisplayMode), @"Unable to find ""DisplayType"" attribute");

			return (eFXDisplayMode)Enum.Parse(typeof(eFXDisplayMode), strAttrDisplayMode);
		}

		#endregion
	}
}
