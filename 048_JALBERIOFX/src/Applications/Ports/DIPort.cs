extern alias vbfx;
using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Types;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Ports
{
    /// <summary>
    /// Provides the structure for Digital Input port objects
    /// </summary>
    [Serializable]
    public class DIPort : DigitalPort, ISimulableInput, vbfx::JALBERIO.FX.ISimulableInput
    {
        /// <summary>
        /// Provides the structure for Digital Input port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        public DIPort(string name, short numCh)
            : this(name, numCh, null)
        {}

        /// <summary>
        /// Provides the structure for Digital Input port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="signType">Signal type to be associated with the port</param>
        public DIPort(string name, short numCh, ISignalType signType)
            :this(name, numCh, signType, 0, 0)
        {
            // An on-board channel: the simulator addresses it by its channel number, not as an XTXP point.
            m_bIsXTXP = false;
        }

        /// <summary>
        /// Constructor for DIPort
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="signType">Signal type to be associated with the port</param>
        /// <param name="XTXP_Address">XTXP Address</param>
        /// <param name="channelAddr">XTXP channel address</param>
        public DIPort(string name, short numCh, ISignalType signType, int XTXP_Address, int channelAddr)
            : base(name, numCh, signType, true)
        {
            m_xtxpAddr = XTXP_Address;
            m_bIsXTXP = true;
            m_channelAddr = channelAddr;
            m_Direction = eDirection.Input;
            m_ChannelType = eChannelType.Digital;
        }

        #region IPortSim Members

        /// <summary>
        /// Simulator entry point for inputs; it only stores the value.
        /// </summary>
        public void SetValue(IValue val)
        {
            Value = val;
        }

        void vbfx::JALBERIO.FX.ISimulableInput.SetValue(Value val)
        {
            SetValue(val);
        }
        #endregion
    }
}
