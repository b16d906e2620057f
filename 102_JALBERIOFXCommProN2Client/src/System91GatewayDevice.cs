using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// represents a System 9100 device , set on a N2 subnet(Passthrough) activated 
    /// and connected to a System9100 Gateway (ETI, PRIMARY47, PRIMARYEU)
    /// </summary>
    internal class System91GatewayDevice : N2Device, ISystem91GatewayDevice
    {
        /// <summary>
        /// the address of the master device of the slaves
        /// </summary>
        private string _masterAddress;

        #region Constructors
        /// <summary>
        /// constructor. the device is always attached.
        /// </summary>
        /// <param name="netDev">the network N2 device this N2 device wraps.</param>
        public System91GatewayDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList, 
            List<eKeyDeviceOperation> supportedOperations, string MasterAddress)
            : base(netDev, valueProvider, proceduresList, supportedOperations)
        {
            _masterAddress = MasterAddress;
            // Always attached, as with the other gateway devices on a pass-through sub-network.
            _IsAttached = true;
        }

        /// <summary>
        /// Takes the timeout and retries without an error list.
        /// </summary>
        public System91GatewayDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList,
            List<eKeyDeviceOperation> supportedOperations, string MasterAddress, int Timeout, int NumberOfRetries)
            : base(netDev, valueProvider, proceduresList, supportedOperations, Timeout, NumberOfRetries)
        {
            _masterAddress = MasterAddress;
            _IsAttached = true;
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// the address of the master N2 device.
        /// </summary>
        public string MasterDeviceN2Address
        {
            get { return _masterAddress; }
        }
        
        #endregion
    }
}
