using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// represents a FX router device , whose slave type is N2 controller
    /// </summary>
    internal class FxGatewayDevice : FxDevice, IFxGatewayDevice
    {
        /// <summary>
        /// the address of the master device of the slaves
        /// </summary>
        private string _masterAddress;
        /// <summary>
        /// Set once in the constructor. Nothing in this class changes it afterwards.
        /// </summary>
        private bool _IsAttachable;

        #region Constructors
        /// <summary>
        /// constructor.
        /// </summary>
        /// <param name="netDev">the network N2 device this N2 device wraps.</param>
        public FxGatewayDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList,
            List<eKeyDeviceOperation> supportedOperations, bool IsAttached, bool IsAttachable, string MasterAddress)
            : base(netDev, valueProvider, proceduresList, supportedOperations)
        {
            _masterAddress = MasterAddress;
            // Set through the inherited property, as the slave device does.
            this.IsAttached = IsAttached;
            _IsAttachable = IsAttachable;
        }

        /// <summary>
        /// Adds the error list and the timeout and retry values, which are handed to the base
        /// unchanged.
        /// </summary>
        public FxGatewayDevice(IN2NetworkDevice netDev, ICommProN2ValueProvider valueProvider, List<IProcedure> proceduresList, 
            List<eKeyDeviceOperation> supportedOperations, List<KeyValuePair<byte,eDeviceErrors>> ErrorList, 
            bool IsAttached, bool IsAttachable, string MasterAddress,
            int Timeout, int NumberOfRetries)
            : base(netDev, valueProvider, proceduresList, supportedOperations, ErrorList, Timeout, NumberOfRetries)
        {
            _masterAddress = MasterAddress;
            this.IsAttached = IsAttached;
            _IsAttachable = IsAttachable;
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

        public bool IsAttachable
        {
            get
            {
                return _IsAttachable;
            }
        }
        
        #endregion
    }
}
