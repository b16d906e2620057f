using JALBERIO.Common.Signals;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Applications.Ports
{
    /// <summary>
    /// Provides the structure for digital port objects
    /// </summary>
    [System.Serializable]
    public class DigitalPort : SWPort
    {
        /// <summary>
        /// Provides the structure for digital port objects
        /// </summary>
        /// <param name="numChannel">Number of the port to be add</param>
        public DigitalPort(string name, short numChannel)
            : base(name,numChannel) { }

        /// <summary>
        /// Provides the structure for digital port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="numChannel">Number of the port to be add</param>
        /// <param name="signType">Signal type to be associated with the port</param>
        public DigitalPort(string name, short numCh, ISignalType signType)
			: base(name, numCh, signType) { }

        /// <summary>
        /// Provides the structure for digital port objects
        /// </summary>
        /// <param name="name">Name of the port to be add</param>
        /// <param name="numChannel">Number of the port to be add</param>
        /// <param name="signType">Signal type to be associated with the port</param>
        /// <param name="isXTXP">Indicates if the port is based on XTXP types</param>
        public DigitalPort(string name, short numCh, ISignalType signType, bool isXTXP)
			: base(name, numCh, signType, isXTXP) { }
    }
}
