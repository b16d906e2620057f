/*
 * Parses the device network structure of version-5 documents exactly as the version-4 parser does,
 * except that the display mode is read from each display's Type attribute instead of DisplayType.
 */
using System;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Covers major version 5 only, from 5.0 up to 5.Int32.MaxValue.
	/// </summary>
	public class DeviceNetworkStructureParserV5 : DeviceNetworkStructureParserV4
	{
		#region properties

		public override Version FromVersion
		{
			get
			{
				return new Version( 5, 0 );
			}
		}

		public override Version ToVersion
		{
			get
			{
				return new Version( 5, Int32.MaxValue );
			}
		}

		#endregion

		#region methods

		protected override void DoParseRemoteDisplays( IDeviceNetworkStructureBuilder oNetworkStructureBuilder, XPathNodeIterator oIteratorDisplays, IHandle<INetworkDevice> oParentDeviceHandle )
		{
			while ( oIteratorDisplays.MoveNext() )
			{
				// An empty or unknown Type value makes Enum.Parse throw ArgumentException.
				string strType = oIteratorDisplays.Current.GetAttribute( "Type", "" );
				eFXDisplayMode eType = (eFXDisplayMode)Enum.Parse( typeof( eFXDisplayMode ), strType );

				if ( eType == eFXDisplayMode.Remote )
				{
					oNetworkStructureBuilder.AddDevice( oParentDeviceHandle,
						eNetworkDeviceType.RemoteDisplay, null, 1 );
				}
			}
		}

		#endregion
	}
}
