/*
 * Holds a direct device address as mutable values: port, MAC, network number, UDP port and IP
 * address string, each readable and settable through IDirectAddressParameter.
 */
namespace JALBERIO.FxCommProBACnet.Driver.BACnetServices
{
    public class DirectAddressParameter: IDirectAddressParameter
    {
        private int _port;
        private int _mac;
        private int _network;
        private int _UDPPort;
        private string _ipAddress;

        /// <summary>
        /// Leaves the four ints at 0 and IPAddress null until they are set.
        /// </summary>
        public DirectAddressParameter()
        {
        }
        /// <summary>
        /// Copies all five values from another IDirectAddressParameter, so later assignments to
        /// either object do not affect the other; a null pars throws NullReferenceException on the
        /// first read.
        /// </summary>
        public DirectAddressParameter(IDirectAddressParameter pars)
        {
            _port = pars.Port;
            _mac = pars.Mac;
            _network = pars.Network;
            _UDPPort = pars.UDPPort;
            _ipAddress = pars.IPAddress;
        }

        public int Port
        {
            get
            {
                return _port;
            }
            set
            {
                _port = value;
            }
        }

        public int Mac
        {
            get
            {
                return _mac;
            }
            set
            {
                _mac = value;
            }
        }

        public int Network
        {
            get
            {
                return _network;
            }
            set
            {
                _network = value;
            }
        }

        public int UDPPort
        {
            get
            {
                return _UDPPort;
            }
            set
            {
                _UDPPort = value;
            }
        }

        /// <summary>
        /// No format check is made, so any string, null included, is stored.
        /// </summary>
        public string IPAddress
        {
            get
            {
                return _ipAddress;
            }
            set
            {
                _ipAddress = value;
            }
        }


    }
}
