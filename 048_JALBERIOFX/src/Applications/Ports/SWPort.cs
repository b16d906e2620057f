extern alias vbfx;
using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Simulator;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Ports
{
    /// <summary>
    /// SW port based on channels
    /// </summary>
    [Serializable]
    public abstract class SWPort: BasePort, ISimulableItem, vbfx::JALBERIO.FX.ISimulableItem
    {
        private ISignalType moSignalType;
        private IValue moValue;
        private string msKey;
        /// <summary>
        /// Set only through the four-argument constructor and returned by Is_XTXP_SWPort. It is
        /// separate from m_bIsXTXP, which GetFWContext reads.
        /// </summary>
        private bool mbIsXTXP;
        /// <summary>
        /// Flag indicating if this SW Port is a XTXP(External Circuit) port
        /// </summary>
        protected bool m_bIsXTXP;
        /// <summary>
        /// XTXP device address, useful when the port is connected to a XTXP channel
        /// </summary>
        protected int m_xtxpAddr;
        /// <summary>
        /// XTXP Channel address, useful when the port is connected to a XTXP channel
        /// </summary>
        protected int m_channelAddr;
        /// <summary>
        /// SW port based on channels
        /// </summary>
        /// <param name="name">SW Port name</param>
        /// <param name="numChannel"></param>
        public SWPort(string name, short numChannel): base(name, numChannel)
        {
        }

        /// <summary>
        /// SW port based on channels
        /// </summary>
        /// <param name="name">SW Port name</param>
        /// <param name="direction"></param>
        /// <param name="numChannel"></param>
        public SWPort(string name, eDirection direction, short numChannel): base(name, direction, numChannel)
		{
		}

        /// <summary>
        /// sw port based on channels
        /// </summary>
        /// <param name="name">SW Port name</param>
        /// <param name="numChannel"></param>
        /// <param name="signType"></param>
        public SWPort(string name, short numChannel, ISignalType signType): base(name, numChannel) 
        {
            moSignalType = signType;
        }

        /// <summary>
        /// Returns a sw port based on XTXP channels
        /// </summary>
        /// <param name="name">SW Port name</param>
        /// <param name="numChannel"></param>
        /// <param name="signType"></param>
        /// <param name="isXTXP">Indicates if the port is based on XTXP types</param>
        public SWPort(string name, short numChannel, ISignalType signType, bool isXTXP): base(name, numChannel) 
        {
            moSignalType = signType;
            mbIsXTXP = isXTXP;
            m_bIsXTXP = isXTXP;
        }

        /// <summary>
        /// SW port value
        /// </summary>
        public IValue Value
        {
            get
            {
                return moValue;
            }
            set
            {
                moValue = value;
            }
        }

        /// <summary>
        /// SW port signal type
        /// </summary>
        public ISignalType SignalType
        {
            get
            {
                return moSignalType;
            }
            set
            {
                moSignalType = value;
            }
        }

        /// <summary>
        /// SW Port key
        /// </summary>
        public string Key
        {
            get
            {
                return msKey;
            }
        }

        /// <summary>
        /// Return true if is a XTXP SW Port
        /// </summary>
        public bool Is_XTXP_SWPort
        {
            get
            {
                return mbIsXTXP;
            }
        }

        /// <summary>
        /// Reset the port to its default value
        /// </summary>
        public void ResetToDefault()
        {
            // With no signal type, the current value is left unchanged.
            if (moSignalType != null)
            {
                moValue = moSignalType.GetDefault(); 
            }
        }

        #region ISimulableItem Members

        /// <summary>
        /// Builds the simulator descriptor from the protected m_bIsXTXP flag. Only XTXP ports carry
        /// their device and channel addresses.
        /// </summary>
        public ISimulableContext GetFWContext()
        {
            // Convert.ToUInt16 throws OverflowException for a negative channel number.
            ushort chNum = Convert.ToUInt16(NumChannel);
            // The cast keeps only the low 8 bits. Example: address 300 becomes 44.
            byte xtxpAddr = (byte)m_xtxpAddr;

            if (!m_bIsXTXP)
            {
                return new FWSignalDesc(chNum, (byte)0, m_Direction, m_ChannelType);
            }
            else
            {
                return new FW_XTXP_SignalDesc(chNum, (byte)0, m_Direction, m_ChannelType, xtxpAddr, m_channelAddr);
            }
        }
		
        public IType GetTypeInfo()
        {
            return moSignalType;
        }

        public IValue GetValue()
        {
            return moValue;
        }

        #endregion

        #region JALBERIO.FX simulation (the simulator window and its dispatcher)
        vbfx::JALBERIO.FX.FWContext vbfx::JALBERIO.FX.ISimulableItem.GetFWContext()
        {
            ushort chNum = Convert.ToUInt16(NumChannel);
            vbfx::JALBERIO.FX.ePortType portType = (m_ChannelType == eChannelType.Analog) ? vbfx::JALBERIO.FX.ePortType.Analog : vbfx::JALBERIO.FX.ePortType.Digital;

            if (!m_bIsXTXP)
                return new vbfx::JALBERIO.FX.FWSignalDesc(chNum, 0, m_Direction, portType);
            return new vbfx::JALBERIO.FX.FW_XTXP_SignalDesc(chNum, 0, m_Direction, portType, (byte)m_xtxpAddr, m_channelAddr);
        }

        AbstractType vbfx::JALBERIO.FX.ISimulableItem.GetTypeInfo()
        {
            return moSignalType as AbstractType;
        }

        Value vbfx::JALBERIO.FX.ISimulableItem.GetValue()
        {
            return moValue as Value;
        }
        #endregion

        /// <summary>
        /// The key is assigned by the port builder and is null until then.
        /// </summary>
        public void SetKey(string key)
        {
            msKey = key;
        }
    }
}
