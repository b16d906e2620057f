extern alias vbfx;
using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Types;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Applications.Ports
{
    /// <summary>
    /// Provides the structure for Analog Input port objects
    /// </summary>
    [Serializable]
    public class AIPort : AnalogPort, ISimulableInput, vbfx::JALBERIO.FX.ISimulableInput
    {
        /// <summary>
        /// Null until Update meets a second, different signal type at this channel; while null,
        /// HasFixedType returns true and CompList returns null.
        /// </summary>
        ISignalTypes moSignalTypes;
        bool mbIsExternSet;
        /// <summary>
        /// Provides the structure for Analog Input port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        public AIPort(string name, short numCh)
            : this(name, numCh, null)
        {}

        /// <summary>
        /// Provides the structure for Analog Input port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="signType">Signal types collections</param>
        public AIPort(string name, short numCh, ISignalType signType)
            : this(name, numCh, signType, 0, 0)
        {
            // An on-board channel: the simulator addresses it by its channel number, not as an XTXP point.
            m_bIsXTXP = false;
        }

        /// <summary>
        /// Constructor for AIPort
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="signType">Signal type to be associated with the port</param>
        /// <param name="XTXP_Address">XTXP Address</param>
        /// <param name="channelAddr">XTXP channel address</param>
        public AIPort(string name, short numCh, ISignalType signType,int XTXP_Address, int channelAddr)
            :base(name, numCh, signType, true)
        {
            m_xtxpAddr = XTXP_Address;
            m_bIsXTXP = true;
            m_channelAddr = channelAddr;
            m_Direction = eDirection.Input;
            m_ChannelType = eChannelType.Analog;
        }

        #region IXTXPItem Members

        /// <summary>
        /// Indicates if the port is based on an XTXP signal type
        /// </summary>
        public bool IsXTXP
        {
            get { return m_bIsXTXP; }
        }
        #endregion

        #region IPort Members

        /// <summary>
        /// Gets a SW ports collections based on the Port Signal Types Collection
        /// </summary>
        [Obsolete]
        public ISignalTypes CompList
        {
            get { return moSignalTypes; }
        }

        /// <summary>
        /// Indicates if the list is fixed
        /// </summary>
        public bool HasFixedType
        {
            // The type counts as fixed whenever there is no signal type list.
            get { return (moSignalTypes == null); }
        }

        /// <summary>
        /// Indicates if the type is externally set
        /// </summary>
        public bool IsTypeExternallySet
        {
            // A flag stored for callers; nothing in this class reads it.
            get { return mbIsExternSet; }
            set { mbIsExternSet = value; }
        }
        #endregion

        /// <summary>
        /// Collects the signal types allowed at this channel from another port built on it. The
        /// first port with a different FwID starts the list with this port's type and then that
        /// port's type; after that a type is added only when its FwID and direction are not listed.
        /// </summary>
        public void Update(SWPort port)
        {
            if (moSignalTypes == null)
            {
                if (port.SignalType.FwID == SignalType.FwID) return;
                moSignalTypes = new CompatibleSignalTypes();
                moSignalTypes.Add(SignalType);
                moSignalTypes.Add(port.SignalType);
            }
            else if (moSignalTypes[port.SignalType.FwID, port.SignalType.Direction] == null)
            {
                moSignalTypes.Add(port.SignalType);
            }
        }

        [Serializable]
        private class CompatibleSignalTypes : ReadOnlyList<ISignalType>, ISignalTypes
        {
            public ISignalType this[byte signID, eChannelDirection dir]
            {
                get { return m_innerList.Find(s => s.FwID == signID && s.Direction == dir); }
            }

            public void Add(ISignalType signType)
            {
                m_innerList.Add(signType);
            }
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
