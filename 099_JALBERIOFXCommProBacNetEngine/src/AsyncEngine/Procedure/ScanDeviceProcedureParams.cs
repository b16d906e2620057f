/*
 * Holds the inputs and results of a device scan: an address range, network parameters, an optional
 * direct address, the scan type, and the controllers found. The constructors chain down to the one
 * taking only network parameters, which sets up the empty result list and the cleared found flag.
 * That constructor keeps the default range of 1 to 255. The two-argument form scans a single
 * address by passing it as both ends of the range.
 */
using System.Collections.Generic;

using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    class ScanDeviceProcedureParams : ProcedureParams
    {
        eScanFor _scanType;
        bool _foundNewControllers;
        /// <summary>
        /// Default range bounds, kept only when the constructor that takes network parameters alone
        /// is used.
        /// </summary>
        int _sAddress = 1;
        int _eAddress = 255;

        INetworkParameters _networkParams;
        /// <summary>
        /// Left null by every constructor; it stays null until a caller assigns DirectAddressPars.
        /// </summary>
        IDirectAddressParameter _directAddressPars;
        List<IController> _discoveredController;
        

        public ScanDeviceProcedureParams( INetworkParameters networkParams)
        {
            _networkParams = networkParams;
            _foundNewControllers = false;
            _discoveredController = new List<IController>();
        }
        /// <summary>
        /// The chained constructor has already set the flag and the list; they are set again here
        /// before the range is overwritten with sAddr and eAddr.
        /// </summary>
        public ScanDeviceProcedureParams(int sAddr, int eAddr, INetworkParameters networkParams)
            : this(networkParams)
        {
            _sAddress = sAddr;
            _eAddress = eAddr;
            _foundNewControllers = false;
            _discoveredController = new List<IController>();
            
        }
        /// <summary>
        /// Scans exactly one address, for example sAddr 5 gives a range of 5 to 5.
        /// </summary>
        public ScanDeviceProcedureParams(int sAddr, INetworkParameters networkParams)
            : this(sAddr, sAddr, networkParams)
        {
            _foundNewControllers = false;
            _discoveredController = new List<IController>();
        }

        public int SAddress
        {
            get
            {
                return _sAddress;
            }
        }
        public int EAddress
        {
            get
            {
                return _eAddress;
            }
        }
        public IDirectAddressParameter DirectAddressPars
        {
            get
            {
                return _directAddressPars;
            }
            set
            {
                _directAddressPars = value;
            }
        }
        public INetworkParameters NetworkParams
        {
            get
            {
                return _networkParams;
            }
        }
        /// <summary>
        /// Not set by any constructor, so it holds the enum's default value until it is assigned.
        /// </summary>
        public eScanFor ScanType
        {
            get { return _scanType; }
            set { _scanType = value; }
        }
        public bool FoundControllers
        {
            get
            {
                return _foundNewControllers;
            }
            set
            {
                _foundNewControllers = value;
            }
        }
        /// <summary>
        /// The setter replaces the list object itself, so holders of the previous list no longer
        /// see later additions.
        /// </summary>
        public List<IController> DiscoveredController
        {
            get
            {
                return _discoveredController;
            }
            set
            {
                _discoveredController = value;
            }
        }


    }
}
