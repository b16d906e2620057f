/*
 * Reads Displays for 6.x and every later version by walking each DeviceApplication instead of the
 * older master/slave layout. Displays are keyed by the application's own Key attribute rather than
 * a "D<n>" key. The parse event fires only for applications that have a Displays element. The
 * display mode is derived from a numeric Type code, and each Display's XML is handed to the
 * builder.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data
{
	public class DisplaysParserV6 : ISectionParser
	{
		#region ISectionParser Members

		public eApdSectionID ApdSectionID
		{
			get { return eApdSectionID.Displays; }
		}

		public Version FromVersion
		{
			get { return new Version(6, 0, 0); }
		}

		public Version ToVersion
		{
			get { return new Version(Int32.MaxValue, Int32.MaxValue, Int32.MaxValue); }
		}

		public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			IDisplaysBuilder oDisplaysBuilder = oUnknownBuilder.QueryInterface<IDisplaysBuilder>();
			if (oDisplaysBuilder == null)
				return;

			// Starts at 0 and is incremented before use, so the first application reports index 1,
			// the same number the master used in the 4.x parser.
			Int32 nBusIndex = 0;
			XPathNavigator oNavigator = oXPathDocument.CreateNavigator();

			XPathNodeIterator oDeviceAppIterator = oNavigator.Select("Configuration/DeviceApplications/DeviceApplication");
			while (oDeviceAppIterator.MoveNext())
			{
				nBusIndex++; // Just for backward compatibility purposes

				String strDevAppKey = oDeviceAppIterator.Current.GetAttribute("Key", "");
				XPathNavigator oNavigatorDisplays = oDeviceAppIterator.Current.SelectSingleNode("Displays");
				// The counter advances for every application, so indices stay positional. Example:
				// if application 2 has no Displays, nothing is raised for 2 and application 3
				// still reports 3.
				if (oNavigatorDisplays != null)
				{
					if (oParseEventHandler != null)
						oParseEventHandler.HandleEvent(eParseEvent.eParseApdDisplays, nBusIndex);

					pParseDisplays(oDeviceAppIterator.Current, strDevAppKey, oDisplaysBuilder);
				}
			}
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Receives the DeviceApplication navigator, not the Displays node, which is why the path
		/// includes "Displays/Display".
		/// </summary>
		protected void pParseDisplays(XPathNavigator oNavigatorDisplays, String strDevAppKey, IDisplaysBuilder oDisplaysBuilder)
		{
			XPathNodeIterator oDisplayIterator = oNavigatorDisplays.Select("Displays/Display");
			while (oDisplayIterator.MoveNext())
			{
				String strAttrDisplayMode = oDisplayIterator.Current.GetAttribute("Type", "");
				// Only the exact text "0" means Local. Any other value, including an empty string
				// for a missing Type, yields Remote.
				eFXDisplayMode eDisplayMode = (strAttrDisplayMode == "0" ? eFXDisplayMode.Local : eFXDisplayMode.Remote);

				String strXmlData = oDisplayIterator.Current.OuterXml;
				XmlNode oXmlConfiguration = Utility.BuildXmlNodeFromXmlStream(strXmlData);

				oDisplaysBuilder.AddDisplay(strDevAppKey, eDisplayMode, oXmlConfiguration);
			}
		}

		#endregion
	}
}
