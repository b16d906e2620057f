/*
 * Stands for the remote display attached to an FX device. Its reference key comes from the
 * parent's key, and its address is fixed at 1. Binding resolves the parent's device application
 * through the parent's reference key. Name and BoundObject then read that application's remote
 * display and return null while it is unbound or has no remote display.
 */
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Application;

namespace JALBERIO.FX.Network
{
	class NetworkRemoteDisplay : NetworkDevice
	{
		private IDeviceApplication m_oParentDeviceApp;

		internal NetworkRemoteDisplay(INetworkDevice oParentDevice)
			:base(oParentDevice, oParentDevice.ReferenceKey + "/REMOTE_DISPLAY")
		{
			// Set directly, because the Address setter ignores writes when HasFixedAddress is
			// true.
			m_nAddress = 1;
		}

		internal NetworkRemoteDisplay(INetworkDevice oParentDevice, IDeviceApplication  oParentDeviceApp)
			:this(oParentDevice)
		{
			m_oParentDeviceApp = oParentDeviceApp;
		}
	

		public override byte MinAddress
		{
			get
			{
				return 1;
			}
		}

		public override byte MaxAddress
		{
			get
			{
				return 2;
			}
		}

		public override bool HasFixedAddress
		{
			get
			{
				return true;
			}
		}

		public override eNetworkDeviceType DeviceType
		{
			get
			{
				return eNetworkDeviceType.RemoteDisplay;
			}
		}

		public override string Name
		{
			get
			{
				if (m_oParentDeviceApp == null)
				{
					return null;
				}
				if (m_oParentDeviceApp.Displays.Remote == null)
				{
					return null;
				}
				return m_oParentDeviceApp.Displays.Remote.Display.Name + " (Display)";
			}
		}

		/// <summary>
		/// Needs a non-null parent, since the lookup uses the parent's reference key.
		/// </summary>
		public override void Bind(IApplication  oApplication)
		{
			string strParentDeviceRefKey = m_oParentNetworkDevice.ReferenceKey;

			m_oParentDeviceApp = oApplication.DeviceApplications[strParentDeviceRefKey];
		}

		public override object BoundObject
		{
			get
			{
				if (m_oParentDeviceApp == null)
				{
					return null;
				}
				return m_oParentDeviceApp.Displays.Remote;
			}
		}
	}
}
