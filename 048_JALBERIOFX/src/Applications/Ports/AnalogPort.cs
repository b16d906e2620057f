using System;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Applications.Ports
{
    /// <summary>
    /// Provides the structure for analog port objects
    /// </summary>
    [Serializable]
    public class AnalogPort : SWPort
    {
        /// <summary>
        /// Provides the structure for analog port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        public AnalogPort(string name, short numChannel)
            : base(name, numChannel){
        }

        /// <summary>
        /// Provides the structure for analog port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="numChannel"></param>
        /// <param name="signType">Signal type to be associated with the port</param>
        public AnalogPort(string name, short numChannel, ISignalType signType)
            : base(name, numChannel, signType) { }

        /// <summary>
        /// Provides the structure for analog port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="numChannel"></param>
        /// <param name="signType">Signal type to be associated with the port</param>
        /// <param name="isXTXP">Indicates if the port is based on XTXP types</param>
        public AnalogPort(string name, short numChannel, ISignalType signType, bool isXTXP)
            : base(name, numChannel, signType, isXTXP) { }
    }
}
