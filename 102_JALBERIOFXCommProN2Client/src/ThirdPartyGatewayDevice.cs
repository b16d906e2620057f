using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// represents a third-party N2 device set on the sub-net (pass-through) of a gateway.
    /// </summary>
    internal class ThirdPartyGatewayDevice : N2Device, I3rdPartyGatewayDevice
    {
        /// <summary>
        /// the address of the master device of the slaves
        /// </summary>
        private string _masterAddress;
        private bool _IsAttachable;

        public ThirdPartyGatewayDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList,
            List<eKeyDeviceOperation> supportedOperations, bool IsAttached, bool IsAttachable, string MasterAddress,
            int Timeout, int NumberOfRetries)
            : base(netDev, valueProvider, proceduresList, supportedOperations, Timeout, NumberOfRetries)
        {
            _masterAddress = MasterAddress;
            _IsAttached = IsAttached;
            _IsAttachable = IsAttachable;
        }

        /// <summary>
        /// the address of the master N2 device.
        /// </summary>
        public string MasterDeviceN2Address
        {
            get { return _masterAddress; }
        }

        public bool IsAttachable
        {
            get { return _IsAttachable; }
        }
    }
}
