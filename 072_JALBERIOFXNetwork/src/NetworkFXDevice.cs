/*
 * An FX device that owns a list of local bus devices, assigns free addresses to them and repairs
 * invalid ones. It is created either from a reference key, resolved later by Bind, or directly
 * from a device application. Its address is stored on the application as N2Address. DoSetAddress
 * writes it there only once an application is bound, so Bind pushes the stored address across. A
 * device with no parent is the root, and its address is fixed.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Application;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Network
{
	internal class NetworkFXDevice : NetworkDevice, INetworkFXDevice
	{
		#region data fields

		private IDeviceApplication m_oDeviceApplication;

		#endregion

		#region internal fields and properties

		protected IList<INetworkDevice> m_oLocalBusDeviceList = new List<INetworkDevice>();

		#endregion

		#region constructors and finalizers

		internal NetworkFXDevice(INetworkDevice oParentDevice, string strReferenceKey)
			:base(oParentDevice, strReferenceKey)
		{ }

		internal NetworkFXDevice(INetworkDevice oParentDevice, IDeviceApplication oDeviceApplication)
			:base(oParentDevice, oDeviceApplication.Key)
		{
			m_oDeviceApplication = oDeviceApplication;
			// The field is set directly, so the application's own value is not written back.
			// Convert.ToByte throws if the value does not fit in a byte.
			m_nAddress = Convert.ToByte(oDeviceApplication.N2Address);
		}

		#endregion

		#region INetworkFXDevice Members

		virtual public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkDevice> LocalBusDevices
		{
			get
			{
				// Each call wraps the live list in a new read-only view instead of copying it.
				return new ReadOnlyList<INetworkDevice>(m_oLocalBusDeviceList);
			}
		}

		public void AddLocalBusDevice(INetworkDevice oNetworkDevice)
		{
			m_oLocalBusDeviceList.Add(oNetworkDevice);
		}

		public void RemoveLocalBusDevice(INetworkDevice oNetworkDevice)
		{
			m_oLocalBusDeviceList.Remove(oNetworkDevice);
		}

		#endregion

		#region INetworkDevice Members

		override public eNetworkDeviceType DeviceType
		{
			get
			{
				return eNetworkDeviceType.FXDevice;
			}
		}

		override public bool HasFixedAddress
		{
			get
			{
				// the root device has a fixed address
				return m_oParentNetworkDevice == null;
			}
		}

		public override string Name
		{
			get
			{
				if (m_oDeviceApplication == null)
				{
					return null;
				}
				return m_oDeviceApplication.UserName + " (" + m_oDeviceApplication.Device.Name + ")";
			}
		}

		public override void Bind(IApplication  oApplication)
		{
			// Resolves the application by reference key and then writes the address stored so far
			// into it, because before binding DoSetAddress had nothing to write to.
			m_oDeviceApplication = oApplication.DeviceApplications[m_strReferenceKey];
			DoSetAddress(m_nAddress);
		}

		public override object BoundObject
		{
			get
			{
				return m_oDeviceApplication;
			}
		}

		#endregion

		#region private methods

		#region INetworkFXDevice Members

		/// <summary>
		/// Returns the lowest address from the device's MinAddress upward that no device on this
		/// bus holds; a fixed-address device keeps its own. For example, with MinAddress 3 and used
		/// addresses {3, 4, 6}, the loop tries 3 and 4 and returns 5. The device's current address
		/// counts as taken if it is in the list.
		/// </summary>
		public byte GetFreeAddress(INetworkDevice oLocalBusDevice)
		{
			if (oLocalBusDevice.HasFixedAddress)
			{
				return oLocalBusDevice.Address;
			}

			byte nPossibleAddress = oLocalBusDevice.MinAddress;
			Dictionary<byte, INetworkDevice> oAddressMap = new Dictionary<byte, INetworkDevice>();

			// create address map
			foreach (INetworkDevice oOtherDevice in m_oLocalBusDeviceList)
			{
				if (!oAddressMap.ContainsKey(oOtherDevice.Address))
				{
					oAddressMap.Add(oOtherDevice.Address, oOtherDevice);
				}
			}

			// negotiate successor address
			while(oAddressMap.ContainsKey(nPossibleAddress))
			{
				nPossibleAddress ++;
				// Throws once the candidate passes the device's MaxAddress.
				if (nPossibleAddress > oLocalBusDevice.MaxAddress)
				{
					throw new OutOfRangeException("Cannot get a free address for Network Device with reference key \"" + oLocalBusDevice.ReferenceKey + "\"");
				}
			}

			return nPossibleAddress;
		}

		/// <summary>
		/// Invalid devices are collected first and reassigned afterwards, so every check sees the
		/// original addresses. When two devices share an address, both are marked invalid and each
		/// one gets its own free address in turn.
		/// </summary>
		public void MakeAddressesConsistent()
		{
			IList<INetworkDevice> oCorruptAddressDevices = new List<INetworkDevice>();

			foreach(INetworkDevice oLocalBusDevice in m_oLocalBusDeviceList)
			{
				if (!oLocalBusDevice.HasValidAddress(this))
				    oCorruptAddressDevices.Add(oLocalBusDevice);
			}
			foreach (INetworkDevice oCorruptDevice in oCorruptAddressDevices)
			{
				oCorruptDevice.Address = GetFreeAddress(oCorruptDevice);
			}
		}
		#endregion

		/// <summary>
		/// Before Bind there is no application, so the address stays only in the field.
		/// </summary>
		override  protected void DoSetAddress(byte nAddress)
		{
			if (m_oDeviceApplication == null)
			{
				return;
			}
			m_oDeviceApplication.N2Address = nAddress;
		}

		#endregion
	}
}
