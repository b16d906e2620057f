/*
 * Builds a device network tree from the Configuration XML of 6.x documents. The first
 * DeviceApplication becomes the root controller, and each later DeviceApplication is added as a
 * child of that root. Under each controller the method adds two kinds of child: local IO and
 * remote terminals taken from its AppObjects, and remote displays taken from its Displays. Gateway
 * devices are added last, also as children of the root. Nothing is built when the supplied builder
 * does not expose IDeviceNetworkStructureBuilder.
 */
using System;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Data
{
	public class DeviceNetworkStructureParserV6 : ISectionParser
	{
		#region ISectionParser Members

		public eApdSectionID ApdSectionID
		{
			get { return eApdSectionID.DeviceNetworkStructure; }
		}

		public Version FromVersion
		{
			get { return new Version(6, 0); }
		}

		/// <summary>
		/// Minor is left at Int32.MaxValue so the range covers every 6.x version from FromVersion
		/// 6.0 upward.
		/// </summary>
		public Version ToVersion
		{
			get { return new Version(6, Int32.MaxValue); }
		}

		/// <summary>
		/// Parses the current APD section
		/// </summary>
		/// <param name="oXPathDocument">Represents a handle to parsed XML document content</param>
		/// <param name="oUnknownBuilder">Represents a builder member implementing one or more specific builder interfaces</param>
		/// <param name="oParseContext">Represents the base parse context used as read-only across all APD parsers</param>
		/// <param name="oParseEventHandler">Represents the event handler interface that must be implemented by the clients of this parser</param>
		public void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			// QueryInterface yields null when the builder does not support network structures, and
			// then the section is skipped without error.
			IDeviceNetworkStructureBuilder oNetworkStructureBuilder = oUnknownBuilder.QueryInterface<IDeviceNetworkStructureBuilder>();
			if( oNetworkStructureBuilder == null )
				return;

			XPathNavigator oRootNavigator = oXPathDocument.CreateNavigator();

			// Add Wirtsel devices
			XPathNodeIterator oDevAppIterator = oRootNavigator.Select("Configuration/DeviceApplications/DeviceApplication");

			Int32 nDevAppCount = 0;
			// Stays null until the first DeviceApplication is added, so that first device gets a
			// null parent and becomes the root.
			IHandle<INetworkDevice> hRootDevice = null;
			while (oDevAppIterator.MoveNext())
			{
				String strDevAppKey = oDevAppIterator.Current.GetAttribute("Key", "");
				String strN2Address = oDevAppIterator.Current.GetAttribute("N2Address", "");
				// GetAttribute returns an empty string when the attribute is absent.
				// Convert.ToByte then throws FormatException for that empty string, and throws
				// OverflowException for a value such as "300" that is above 255.
				Byte nN2Address = Convert.ToByte(strN2Address);

				// Example: with applications A, B and C, A is added with a null parent and becomes
				// the root. B and C are added with A as their parent, so the tree never goes
				// deeper than one controller level.
				IHandle<INetworkDevice> hWirstel = oNetworkStructureBuilder.AddDevice(hRootDevice, eNetworkDeviceType.PrimitiveController, strDevAppKey, nN2Address);
				if (nDevAppCount == 0)
					hRootDevice = hWirstel;

				// Add App Objects
				XPathNodeIterator oAppObjectsIterator = oDevAppIterator.Current.Select("AppObjects/AppObject");

				// App objects and displays are attached to this controller, not to the root. This
				// is why they are parsed inside the loop, after hWirstel exists.
				pParseNetworkAppObjects(oNetworkStructureBuilder, oAppObjectsIterator, hWirstel);

				// Add Displays
				XPathNodeIterator oDisplaysIterator = oDevAppIterator.Current.Select("Displays/Display");

				pParseRemoteDisplays(oNetworkStructureBuilder, oDisplaysIterator, hWirstel);
				nDevAppCount++;
			}

			// Add Gateways
			pParseGateways(oNetworkStructureBuilder, oRootNavigator, hRootDevice);
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Gateways are added under the root controller. If the document has no DeviceApplication,
		/// oParentDeviceHandle is null and the gateways are added without a parent. Addresses go
		/// through the same 0–255 byte conversion as controllers.
		/// </summary>
		private void pParseGateways(IDeviceNetworkStructureBuilder oNetworkStructureBuilder, XPathNavigator oRootNavigator, IHandle<INetworkDevice> oParentDeviceHandle)
		{
			XPathNodeIterator oGatewaysIterator = oRootNavigator.Select("Configuration/GatewayDevices/GwDev");
			while (oGatewaysIterator.MoveNext())
			{
				String strDevAppKey = oGatewaysIterator.Current.GetAttribute("Key", "");
				String strStringAddress = oGatewaysIterator.Current.GetAttribute("Address", "");
				Byte nByteAddress = Convert.ToByte(strStringAddress);

				oNetworkStructureBuilder.AddDevice(oParentDeviceHandle, eNetworkDeviceType.Gateway, strDevAppKey, nByteAddress);
			}
		}

		/// <summary>
		/// Adds a device under the controller for each AppObject whose SwId matches one of the two
		/// recognised IDs. Each device takes its N2 address from a named profile attribute.
		/// AppObjects with any other SwId add nothing.
		/// </summary>
		private void pParseNetworkAppObjects(IDeviceNetworkStructureBuilder oNetworkStructureBuilder, XPathNodeIterator oIteratorAppObjects, IHandle<INetworkDevice> oParentDeviceHandle)
		{
			while (oIteratorAppObjects.MoveNext())
			{
				XPathNavigator oNavAppObjects = oIteratorAppObjects.Current;
				String strAppObjectKey = oNavAppObjects.GetAttribute("Key", "");
				String strDriverID = oNavAppObjects.GetAttribute("SwId", "");

				// Upper-casing makes the match case-insensitive, so "o_xt9100_id" is handled like
				// "O_XT9100_ID".
				switch( strDriverID.ToUpper() )
				{
				case "O_NRMSENS_ID":
					// LocalIO
					XPathNavigator oNavLocalIo = oNavAppObjects.SelectSingleNode(@"Profile/Attributes/Attribute[@Name=""PhisicalAddress""]");
					// The address comes from the Value attribute of the profile Attribute named
					// PhisicalAddress and must fit in a byte.
					String strPhyAddress = oNavLocalIo.GetAttribute("Value", "");
					Byte nLocalIoN2Address = Convert.ToByte(strPhyAddress);

					oNetworkStructureBuilder.AddDevice(oParentDeviceHandle, eNetworkDeviceType.LocalIO, strAppObjectKey, nLocalIoN2Address);
					break;

				case "O_XT9100_ID":
					// Remote Terminal
					XPathNavigator oNavRemoteTerminal = oNavAppObjects.SelectSingleNode(@"Profile/Attributes/Attribute[@Name=""N2_Address""]");
					// Remote terminals read their address from the Attribute named N2_Address
					// instead.
					String strN2Address = oNavRemoteTerminal.GetAttribute("Value", "");
					Byte nRemoteTerminalN2Address = Convert.ToByte(strN2Address);

					oNetworkStructureBuilder.AddDevice(oParentDeviceHandle, eNetworkDeviceType.RemoteTerminal, strAppObjectKey, nRemoteTerminalN2Address);
					break;

				default:
					// Not handled
					break;
				}

			}
		}

		/// <summary>
		/// Only displays whose Type parses to Remote become network devices. Each one is added with
		/// a null key and a fixed address of 1. Enum.Parse is case-sensitive and throws
		/// ArgumentException when Type is empty or an unknown name.
		/// </summary>
		private void pParseRemoteDisplays(IDeviceNetworkStructureBuilder oNetworkStructureBuilder, XPathNodeIterator oIteratorDisplays, IHandle<INetworkDevice> oParentDeviceHandle)
		{
			while (oIteratorDisplays.MoveNext())
			{
				String strDisplayType = oIteratorDisplays.Current.GetAttribute("Type", "");
				eFXDisplayMode eFxDisplayMode = (eFXDisplayMode)Enum.Parse(typeof(eFXDisplayMode), strDisplayType);

				if (eFxDisplayMode == eFXDisplayMode.Remote)
					oNetworkStructureBuilder.AddDevice(
						oParentDeviceHandle,
						eNetworkDeviceType.RemoteDisplay,
						null,
						1);
			}
		}

		#endregion
	}
}
