using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// represents a N2 device which is not a FX controller; its profile comes from a .prn file.
    /// </summary>
    internal class ThirdPartyDevice : N2Device, I3rdPartyDevice
    {
        public ThirdPartyDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList,
            List<eKeyDeviceOperation> supportedOperations, int Timeout, int NumberOfRetries)
            : base(netDev, valueProvider, proceduresList, supportedOperations, Timeout, NumberOfRetries)
        {
            // A device on the N2 bus itself is always attached.
            _IsAttached = true;
        }

        IPRNCommProN2Profile I3rdPartyDevice.N2Profile
        {
            get { return _deviceProfile as IPRNCommProN2Profile; }
        }
    }
}
