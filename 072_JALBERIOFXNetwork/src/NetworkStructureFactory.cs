/*
 * Builds network devices and structures by device type. One overload builds a device from a
 * reference key and an address, and that device is bound to the application later. The other
 * builds a device straight from a live bound object, which provides the key and, for FX devices,
 * the address. Device types the switch does not handle fail the trace assertion.
 */
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Exceptions;
using System.Diagnostics;

namespace JALBERIO.FX.Network
{
	public class NetworkStructureFactory :	IDeviceNetworkStructureFactory
	{
		#region IDeviceNetworkStructureFactory Members

		/// <summary>
		/// The address goes through the Address setter, so fixed-address devices ignore it. For an
		/// unbound FX device it stays in the field until Bind writes it to the application.
		/// </summary>
		public INetworkDevice CreateNetworkDevice(INetworkDevice oParentDevice, eNetworkDeviceType eDeviceType, string strReferenceKey, byte nN2Address)
		{
			INetworkDevice oDevice = null;

			switch (eDeviceType)
			{
				case eNetworkDeviceType.FXDevice:
					oDevice = new NetworkFXDevice(oParentDevice, strReferenceKey);
					break;
				case eNetworkDeviceType.Gateway:
					oDevice = new GatewayNetworkDevice(oParentDevice, strReferenceKey);
					break;
				case eNetworkDeviceType.XtXp:
					oDevice = new XtXpDevice(oParentDevice, strReferenceKey);
					break;
				case eNetworkDeviceType.RoomSensor:
					oDevice = new RoomSensorDevice(oParentDevice, strReferenceKey);
					break;
				case eNetworkDeviceType.RemoteDisplay:
					// The given reference key is not used; the remote display builds its key from
					// the parent.
					oDevice = new NetworkRemoteDisplay(oParentDevice);
					break;
			}

			// null assertion
			Trace.Assert(oDevice != null, "Unmanaged Case");

			oDevice.Address = nN2Address;
			return oDevice;
		}

		/// <summary>
		/// The object is cast with "as", so the wrong type gives null. For an FX device this throws
		/// in the constructor when it reads the Key.
		/// </summary>
		public INetworkDevice CreateNetworkDevice(INetworkDevice oParentDevice, eNetworkDeviceType eDeviceType, object oBoundObject)
		{
			INetworkDevice oDevice = null;

			switch (eDeviceType)
			{
				case eNetworkDeviceType.FXDevice:
					oDevice = new NetworkFXDevice(oParentDevice, oBoundObject as IDeviceApplication);
					break;
				case eNetworkDeviceType.Gateway:
					oDevice = new GatewayNetworkDevice(oParentDevice, oBoundObject as IGatewayDevice);
					break;
				case eNetworkDeviceType.XtXp:
					oDevice = new XtXpDevice(oParentDevice, oBoundObject as IAppObject);
					break;
				case eNetworkDeviceType.RoomSensor:
					oDevice = new RoomSensorDevice(oParentDevice, oBoundObject as IAppObject);
					break;
				case eNetworkDeviceType.RemoteDisplay:
					oDevice = new NetworkRemoteDisplay(oParentDevice, oBoundObject as IDeviceApplication);
					break;
			}

			// null assertion
			Trace.Assert(oDevice != null, "Unmanaged Case");

			return oDevice;
		}

		/// <summary>
		/// The root device is taken as given, and its bus devices are read each time the
		/// structure's lists are used.
		/// </summary>
		public INetworkStructure CreateNetworkStructure(INetworkFXDevice oRootNetworkDevice)
		{
			return new NetworkStructure(oRootNetworkDevice);
		}

		#endregion
	}
}
