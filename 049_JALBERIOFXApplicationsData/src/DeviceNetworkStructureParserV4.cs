/*
 * Builds a network device tree from a version-4 configuration document. Parse adds a root FX
 * device keyed "D1" at address 0, and under it gateways, room sensors and XT devices taken from
 * the root macro's app objects, and remote displays. Each SlaveConfiguration adds another FX
 * device under the root, keyed D2, D3 and so on, with its own app-object devices and remote
 * displays beneath it. Display reading is the only step subclasses can override.
 */
using System;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Used for documents of major version 4 only, from 4.0 up to 4.Int32.MaxValue.
	/// </summary>
	public class DeviceNetworkStructureParserV4 : ISectionParser
	{
		#region properties

		public eApdSectionID ApdSectionID
		{
			get
			{
				return eApdSectionID.DeviceNetworkStructure;
			}
		}

		public virtual Version FromVersion
		{
			get
			{
				return new Version( 4, 0 );
			}
		}

		public virtual Version ToVersion
		{
			get
			{
				return new Version( 4, Int32.MaxValue );
			}
		}

		#endregion

		#region methods

		public void Parse( XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler )
		{
			IDeviceNetworkStructureBuilder oNetworkStructureBuilder = oUnknownBuilder.QueryInterface< IDeviceNetworkStructureBuilder >();
			if ( oNetworkStructureBuilder == null ) { return; }

			int nTotalCounter = 1; // 1 : 장비 전용 Task 에 해당하는 num
			IHandle< INetworkDevice > oParentDeviceHandle = null;

			XPathNavigator oNavigatorRoot = oXPathDocument.CreateNavigator();

			// 4. Network Target  devices에 Device를 추가
			string strMyKey						= "D" + nTotalCounter.ToString(); // D1 고정 .
			// The root device has no parent and takes address 0x00; every later device hangs below
			// this handle.
			oParentDeviceHandle = oNetworkStructureBuilder.AddDevice( oParentDeviceHandle, eNetworkDeviceType.FXDevice, strMyKey, 0x00 );

			pParseGateways(oNetworkStructureBuilder, oNavigatorRoot, oParentDeviceHandle);

			// 5. Network Target devices에 AppObject안에 있는 애플리케이션을 계층구조에 추가
			XPathNavigator oNavigatorAppObjects = oNavigatorRoot.SelectSingleNode( "Configuration/AppObjects/O_Macro/I_Configuration/AppObjects" );
			// SelectSingleNode returns null when the path is missing, and no objects are added
			// then.
			pParseNetworkAppObjects( oNetworkStructureBuilder, oNavigatorAppObjects, oParentDeviceHandle, strMyKey );

			// 6. Network Target devices에 Display를 추가
			XPathNodeIterator oRemoteDisplayIt = oNavigatorRoot.Select( "Configuration/Displays/Display" );			
			DoParseRemoteDisplays( oNetworkStructureBuilder, oRemoteDisplayIt, oParentDeviceHandle );

			// 7. Network Target devices에 slave Device를 추가
			XPathNodeIterator oSlaveConfigurationIt = oNavigatorRoot.Select( "Configuration/SlaveConfigurations/Configuration" );
			while ( oSlaveConfigurationIt.MoveNext() )
			{
				nTotalCounter++;

				// nTotalCounter starts at 1 for the root, so the first slave is keyed "D2" and the
				// second "D3".
				string strKey			= "D" + nTotalCounter.ToString();
				string strN2Address		= Utility.GetXmlElementValue( oSlaveConfigurationIt.Current, "N2Address" );//GetXmlElementValue
				// Convert.ToByte throws for values outside 0 to 255 and for non-numeric text.
				byte n2Address			= Convert.ToByte( strN2Address );

				IHandle<INetworkDevice> oSlaveDevHandle = oNetworkStructureBuilder.AddDevice( oParentDeviceHandle, eNetworkDeviceType.FXDevice, strKey, n2Address );

				// 7.1 Network slave Device에 AppObject안에 있는 애플리케이션을 계층구조에 추가
				XPathNavigator oNavigatorAppObjects1 = oSlaveConfigurationIt.Current.SelectSingleNode( "AppObjects/O_Macro/I_Configuration/AppObjects" );
				pParseNetworkAppObjects( oNetworkStructureBuilder, oNavigatorAppObjects1, oSlaveDevHandle, strKey );

				// 7.2 Network slave Device에 Display를 추가
				XPathNodeIterator oRemoteDisplayIt2 = oSlaveConfigurationIt.Current.Select( "Displays/Display" );			
				DoParseRemoteDisplays( oNetworkStructureBuilder, oRemoteDisplayIt2, oSlaveDevHandle );
			}
		}

		private void pParseGateways( IDeviceNetworkStructureBuilder oNetworkStructureBuilder, XPathNavigator oRootNavigator, IHandle< INetworkDevice > oParentDeviceHandle )
		{
			// Gateways keep the Key from the document instead of a generated key.
			XPathNodeIterator oGatewayIt = oRootNavigator.Select( "Configuration/GatewayDevices/GwDev" );
			while ( oGatewayIt.MoveNext() )
			{
				string strKey	= oGatewayIt.Current.GetAttribute( "Key", "" );
				string strAddress = oGatewayIt.Current.GetAttribute( "Address", "" );
				byte n2Address	= Convert.ToByte( strAddress );
											
				oNetworkStructureBuilder.AddDevice( oParentDeviceHandle, eNetworkDeviceType.Gateway, strKey, n2Address );
			}
		}

		private void pParseNetworkAppObjects( IDeviceNetworkStructureBuilder oNetworkStructureBuilder, XPathNavigator oNavigatorAppObjects, IHandle< INetworkDevice > oParentDeviceHandle, string strParentKey )
		{
			int nAppObjectCounter = 0;

			if ( oNavigatorAppObjects != null && oNavigatorAppObjects.MoveToFirstChild() )
			{
				do 
				{
					// Every child element advances the counter, even types the switch ignores, so
					// keys can skip numbers: children O_NRMSENS_ID, O_Other and O_XT9100_ID under
					// "D1" give devices "D1/O1" and "D1/O3".
					nAppObjectCounter++;

					string strMyKey = strParentKey + "/O" + nAppObjectCounter.ToString();

					// Element names are upper-cased before matching, so the match ignores case.
					switch ( oNavigatorAppObjects.Name.ToUpper() )
					{
						case "O_NRMSENS_ID":
						{
							XPathNavigator oNavigatorAttributes = oNavigatorAppObjects.SelectSingleNode( "Attributes" );
							string strN2Address = Utility.GetXmlElementValue( oNavigatorAttributes, "PhisicalAddress" );// GetXmlElementValue
							byte n2Address = Convert.ToByte( strN2Address );

							oNetworkStructureBuilder.AddDevice( oParentDeviceHandle, eNetworkDeviceType.RoomSensor, strMyKey, n2Address );
						}
						break;

						case "O_XT9100_ID":
						{
							XPathNavigator oNavigatorAttributes = oNavigatorAppObjects.SelectSingleNode( "Attributes" );
							string strN2Address = Utility.GetXmlElementValue( oNavigatorAttributes, "N2_Address" );// GetXmlElementValue
							byte n2Address = Convert.ToByte( strN2Address );
							
							oNetworkStructureBuilder.AddDevice( oParentDeviceHandle, eNetworkDeviceType.XtXp, strMyKey, n2Address );
						}
						break;
					}

				} while ( oNavigatorAppObjects.MoveToNext() );
			}
		}

		/// <summary>
		/// Reads each display's DisplayType as an eFXDisplayMode name; Enum.Parse throws
		/// ArgumentException for an empty or unknown name.
		/// </summary>
		protected virtual void DoParseRemoteDisplays( IDeviceNetworkStructureBuilder oNetworkStructureBuilder, XPathNodeIterator oIteratorDisplays, IHandle< INetworkDevice > oParentDeviceHandle )
		{
			while ( oIteratorDisplays.MoveNext() )
			{
				// Complex Display가 Remote 혹은 Local인지 알아낸다.

				string strType = oIteratorDisplays.Current.GetAttribute( "DisplayType", "" );
				eFXDisplayMode eType = (eFXDisplayMode)Enum.Parse( typeof( eFXDisplayMode ), strType );

				if ( eType == eFXDisplayMode.Remote )
				{
					// Only remote displays become network devices; they get no key and a fixed address
					// of 1.
					oNetworkStructureBuilder.AddDevice( oParentDeviceHandle, eNetworkDeviceType.RemoteDisplay, null, 1 );
				}
			}
		}

		#endregion
	}
}
