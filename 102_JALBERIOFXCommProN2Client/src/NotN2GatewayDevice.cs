using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// represents a N2 device , set on a N2 subnet (passthrough) activated
    /// and connected to a Not N2 Gateway (ETI, PRIMARY47, PRIMARYEU)
    /// </summary>
    internal class NotN2GatewayDevice : N2Device, INotN2GatewayDevice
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
        public NotN2GatewayDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList, 
            List<eKeyDeviceOperation> supportedOperations, string MasterAddress)
            : base(netDev, valueProvider, proceduresList, supportedOperations)
        {
            _masterAddress = MasterAddress;
            // This gateway's devices always count as attached, so the field is set directly
            // instead of taken from the caller.
            _IsAttached = true;
        }

        /// <summary>
        /// Unlike the Fx devices, this overload takes no error list, only the timeout and retries.
        /// </summary>
        public NotN2GatewayDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList,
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
