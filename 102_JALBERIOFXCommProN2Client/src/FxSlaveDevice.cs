/*
 * Wraps a network device as a slave under a master, storing the master's address, whether the
 * device can be attached, and its initial attached state. Both constructors set the same three
 * values and differ only in whether the error list, timeout and retry count are passed to the base
 * class. Unlike the master and gateway devices, it takes no value provider.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    internal class FxSlaveDevice : FxDevice, IFxSlaveDevice
    {
        /// <summary>
        /// the address of the master device of the slaves
        /// </summary>
        private string _masterAddress;
        private bool _IsAttachable;
        
        /// <summary>
        /// constructor.
        /// </summary>
        /// <param name="netDev">the network N2 device this N2 device wraps.</param>
        public FxSlaveDevice(IN2NetworkDevice netDev, List<IProcedure> proceduresList, List<eKeyDeviceOperation> supportedOperations,
            bool IsAttached, bool IsAttachable, string MasterAddress)
            : base(netDev,proceduresList, supportedOperations)
        {
            _masterAddress = MasterAddress;
            // Assigned through the inherited IsAttached property, so any logic in its setter runs;
            // the attachable flag, by contrast, stays fixed for the object's lifetime.
            this.IsAttached = IsAttached;
            _IsAttachable = IsAttachable;
        }

        public FxSlaveDevice(IN2NetworkDevice netDev, List<IProcedure> proceduresList, List<eKeyDeviceOperation> supportedOperations,
            List<KeyValuePair<byte, eDeviceErrors>> ErrorList, bool IsAttached, bool IsAttachable, string MasterAddress, 
            int Timeout, int NumberOfRetries)
            : base(netDev, proceduresList, supportedOperations, ErrorList, Timeout, NumberOfRetries)
        {
            _masterAddress = MasterAddress;
            this.IsAttached = IsAttached;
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
            get
            {
                return _IsAttachable;
            }
        }
    }
}
