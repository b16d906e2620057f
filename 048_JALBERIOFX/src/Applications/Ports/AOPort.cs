extern alias vbfx;
using System;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Ports
{
    /// <summary>
    /// Provides the structure for Analog Output port objects
    /// </summary>
    [Serializable]
    public class AOPort : AnalogPort, ISimulableOutput, vbfx::JALBERIO.FX.ISimulableOutput
    {
        /// <summary>
        /// Provides the structure for Analog Output port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        public AOPort(string name, short numCh)
            : this(name, numCh, null) 
        {}

        /// <summary>
        /// Provides the structure for Analog Output port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="signType">Signal type to be associated to the port</param>
        public AOPort(string name, short numCh, ISignalType signType)
            : this(name, numCh, signType, 0, 0)
        {
            // An on-board channel: the simulator addresses it by its channel number, not as an XTXP point.
            m_bIsXTXP = false;
        }

        /// <summary>
        /// Constructor for AOPort
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="signType">Signal type to be associated with the port</param>
        /// <param name="XTXP_Address">XTXP Address</param>
        /// <param name="channelAddr">XTXP channel address</param>
        public AOPort(string name, short numCh, ISignalType signType, int XTXP_Address, int channelAddr)
            : base(name, numCh, signType, true)
        {
            m_xtxpAddr = XTXP_Address;
            m_bIsXTXP = true;
            m_channelAddr = channelAddr;
            m_Direction = eDirection.Output;
            m_ChannelType = eChannelType.Analog;
        }

        #region IPortSim Members

        /// <summary>
        /// Simulator entry point for outputs; it only stores the value.
        /// </summary>
        public void UpdateValue(IValue oVal)
        {
            Value = oVal;
        }

        void vbfx::JALBERIO.FX.ISimulableOutput.UpdateValue(Value oVal)
        {
            UpdateValue(oVal);
        }
        #endregion
    }
}
