/*
 * Represents a gateway as a node in the device network, wrapping an IGatewayDevice that must also
 * be an ILocalBusDevice, which supplies its key, name and address. A node built from a reference
 * key alone stays unbound until Bind finds the application's gateway with that key and pushes the
 * stored address onto it. Until then Name is null and address changes are not forwarded.
 */
using System;

using JALBERIO.Common.Application;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.Gateway;

namespace JALBERIO.FX.Network
{
    internal class GatewayNetworkDevice : NetworkDevice
    {
        IGatewayDevice m_oGatewayDevice = null;

        internal GatewayNetworkDevice(INetworkDevice oParentDevice, String strReferenceKey)
            : base(oParentDevice, strReferenceKey)
        {
        }

        /// <summary>
        /// The gateway must implement ILocalBusDevice, since its key is read through that interface
        /// and becomes the reference key that Bind later matches.
        /// </summary>
        internal GatewayNetworkDevice(INetworkDevice oParentDevice, IGatewayDevice oGatewayDevice)
            : base(oParentDevice, (oGatewayDevice as ILocalBusDevice).Key)
        {
            m_oGatewayDevice = oGatewayDevice;
        }

        #region INetworkDevice Members

        public override eNetworkDeviceType DeviceType
        {
            get { return eNetworkDeviceType.Gateway; }
        }

        public override string Name
        {
            get
            {
                if (m_oGatewayDevice == null)
                    return null;
                // A gateway named "Main" is shown as "Main (Gateway)".
                return (m_oGatewayDevice as ILocalBusDevice).Name+" (Gateway)";
            }
        }

        public override object BoundObject
        {
            get { return m_oGatewayDevice; }
        }

        protected override void DoSetAddress(Byte nAddress)
        {
            if (m_oGatewayDevice == null)
                return;

            (m_oGatewayDevice as ILocalBusDevice).Address = nAddress;
        }

        public override void Bind(IApplication oApplication)
        {
            foreach (IGatewayDevice oGatewayDevice in oApplication.GatewayDevices)
            {
                if ((oGatewayDevice as ILocalBusDevice).Key == m_strReferenceKey)
                {
                    m_oGatewayDevice = oGatewayDevice;
                    // Copies the address already held by the base class onto the newly bound
                    // gateway; the loop does not stop, so with duplicate keys the last match stays
                    // bound.
                    DoSetAddress(m_nAddress);
                }
            }
        }

        #endregion


    }
}
