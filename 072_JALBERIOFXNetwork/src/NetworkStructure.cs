/*
 * Gives a view over a network rooted at one FX device. It lists the root plus the FX devices on
 * the root's bus, which is only one level deep, and from there every device on those buses. Bind
 * and MakeAddressesConsistent run across these lists, so binding and address repair reach every
 * listed device.
 */
using System.Collections.Generic;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Application;

namespace JALBERIO.FX.Network
{
	internal class NetworkStructure : INetworkStructure
	{
		INetworkFXDevice m_oRootDevice;

		internal NetworkStructure(INetworkFXDevice oRootDevice)
		{
			m_oRootDevice = oRootDevice;
		}

		#region INetworkStructure Members

		public IEnumerable<INetworkFXDevice> AllNetworkFxDevices
		{
			get
			{
				// The capacity covers the root plus every root bus device, which is the upper
				// limit on how many FX devices are found.
				IList<INetworkFXDevice> oAllFxDevices = new List<INetworkFXDevice>(m_oRootDevice.LocalBusDevices.Count + 1);

				oAllFxDevices.Add(m_oRootDevice);
				foreach (INetworkDevice oDev in m_oRootDevice.LocalBusDevices)
				{
					if (oDev.DeviceType == eNetworkDeviceType.FXDevice)
					{
						oAllFxDevices.Add(oDev as INetworkFXDevice);
					}
				}

				return oAllFxDevices;
			}
		}

		/// <summary>
		/// Lazily yields each FX device followed by its bus devices. An FX device on the root's bus
		/// therefore comes out twice: once as a root bus device and once in its own turn.
		/// </summary>
		public IEnumerable<INetworkDevice> AllNetworkDevices
		{
			get
			{

				foreach (INetworkFXDevice oFxDevice in AllNetworkFxDevices)
				{
					yield return oFxDevice;
					foreach (INetworkDevice oLocBusDevice in oFxDevice.LocalBusDevices)
					{
						yield return oLocBusDevice;
					}
				}
			}
		}

		/// <summary>
		/// Returns the first FX device whose reference key matches, or null if none does.
		/// </summary>
		public INetworkFXDevice GetNetworkFxDevice(string strDevAppKey)
		{
			foreach (INetworkFXDevice oOnDevice in AllNetworkFxDevices)
			{
				if (oOnDevice.ReferenceKey == strDevAppKey)
				{
					return oOnDevice;
				}
			}
			return null;
		}

		public INetworkFXDevice RootDevice
		{
			get
			{
				return m_oRootDevice;
			}
		}

		public void Bind(IApplication oApplication)
		{
			// Devices reached twice through AllNetworkDevices are bound twice.
			foreach (INetworkDevice oDevTmp in AllNetworkDevices)
			{
				oDevTmp.Bind(oApplication);
			}
		}

		public void MakeAddressesConsistent()
		{
			foreach (INetworkFXDevice oDevTmp in AllNetworkFxDevices)
			{
				oDevTmp.MakeAddressesConsistent();
			}
		}
		#endregion
	}
}
