using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Types;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Ports
{
    /// <summary>
    /// Provides the structure for Analog Input port objects
    /// </summary>
    [Serializable]
    public class AIPort : AnalogPort, ISimulableInput
    {
        /// <summary>
        /// Never assigned in this class, so it stays null, HasFixedType returns true and CompList
        /// returns null.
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
        { }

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

        #region IPortSim Members

        /// <summary>
        /// Simulator entry point for inputs; it only stores the value.
        /// </summary>
        public void SetValue(IValue val)
        {
            Value = val;
        }

        #endregion
    }
}
