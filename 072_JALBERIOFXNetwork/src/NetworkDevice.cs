/*
 * Abstract base for every device on a bus: it holds the parent device, a reference key that later
 * resolves to an application object, a unique key generated per instance, and an 8-bit address.
 * Writes to the address are dropped when HasFixedAddress is true; otherwise the value is stored
 * and passed to the DoSetAddress hook, so subclasses can copy it into their bound object.
 * HasValidAddress checks the address against the device's own range and against the addresses used
 * on the parent FX device's local bus.
 */
using System;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Application;

namespace JALBERIO.FX.Network
{
	abstract internal class NetworkDevice : INetworkDevice
	{
		#region data fields

		protected readonly INetworkDevice m_oParentNetworkDevice;

		protected readonly string m_strKey;

		protected readonly string m_strReferenceKey;

		protected byte m_nAddress;

		#endregion

		#region public fields and properties

		#region INetworkDevice Members

		abstract public eNetworkDeviceType DeviceType
		{
			get;
		}

		/// <summary>
		/// Valid means inside MinAddress..MaxAddress and not shared with any other device on that
		/// bus. For example, with the default minimum of 3, address 2 fails even if no other device
		/// uses it.
		/// </summary>
		public bool HasValidAddress(INetworkFXDevice oParentFxDevice)
		{
			if (Address < MinAddress || Address > MaxAddress)
			{
				return false;
			}
			foreach (INetworkDevice oOtherDevice in oParentFxDevice.LocalBusDevices)
			{
				if ((oOtherDevice != this) && (oOtherDevice.Address == Address))
				{
					return false;
				}
			}
			return true;
		}

		public virtual byte MaxAddress
		{
			get
			{
				return 255;
			}
		}

		public virtual byte MinAddress
		{
			get
			{
				return 3;
			}
		}

		public byte Address
		{
			get
			{
				return m_nAddress;
			}
			set
			{
				// A fixed-address device silently ignores the write, and DoSetAddress is not
				// called.
				if(!HasFixedAddress)
				{
					m_nAddress = value;
					DoSetAddress(value);
				}
			}
		}

		virtual public bool HasFixedAddress
		{
			get
			{
				return false;
			}
		}

		abstract public string Name
		{
			get;
		}

		public string Key
		{
			get
			{
				return m_strKey;
			}
		}

		public string ReferenceKey
		{
			get
			{
				return m_strReferenceKey;
			}
		}

		public INetworkDevice Parent
		{
			get
			{
				return m_oParentNetworkDevice;
			}
		}

		abstract public void Bind(IApplication oApplication);

		abstract public object BoundObject
		{
			get;
		}

		#endregion

		#endregion

		#region constructors and finalizers

		internal NetworkDevice(INetworkDevice oParentDevice, string strReferenceKey)
		{
			m_oParentNetworkDevice = oParentDevice;
			m_strReferenceKey = strReferenceKey;

			// Key is new for each instance and is not saved, while ReferenceKey is what links the
			// device to application data.
			m_strKey = Guid.NewGuid().ToString();
		}

		#endregion

		#region private methods

		/// <summary>
		/// Hook that runs after a non-fixed address is stored; the base does nothing.
		/// </summary>
		protected virtual void DoSetAddress(byte nAddress)
		{ }

		#endregion
	}
}
