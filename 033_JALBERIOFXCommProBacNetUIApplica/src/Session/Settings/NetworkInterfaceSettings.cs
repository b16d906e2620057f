/*
 * Holds the network-interface section: connection type, IP address, subnet, UDP port and network
 * number, stored as the NetworkInterfaceSettings element. Both constructors and
 * _ResetDefaultValues set the same defaults. Update copies the address, port and network number
 * into the engine's network parameters and then raises their change notification. Clone and Equals
 * work on all five stored values.
 */
using System;
using System.Xml.Serialization;

using JALBERIO.FXCommProBacNet.Engine;

namespace JALBERIO.FXCommProBacNet.UI.Application.Session.Settings
{
    [Serializable]
    [XmlRoot("NetworkInterfaceSettings")]
    public class NetworkInterfaceSettings : GenericSettings
    {
        #region CONSTANTS

        private const int DEFAULT_UDP_PORT = 47808;
        private const string DEFAULT_IP_ADDRESS = "192.168.88.1";
        private const string DEFAULT_IP_SUBNET = "255.255.255.0";
        private const int DEFAULT_NETWORK_NUMBER = 1000;

        #endregion

        #region MEMBERS
        /// <summary>
        /// This reference is not serialized because it is a private field. It stays null after XML
        /// deserialization until Update assigns it.
        /// </summary>
        private Engine.Network.INetworkParameters _networkParameters;

        /// <summary>
        /// The field initializer gives every constructor IP connection as the default connection
        /// type.
        /// </summary>
        private ConnectionType _ConnectionType = ConnectionType.IPConnection;
        private string _IPAddress;
        private string _IPSubnet;
        private int _UDPPort;
        private int _networkNumber;
        #endregion

        /// <summary>
        /// Should be Xml serializable
        /// </summary>
        public NetworkInterfaceSettings()
        {
            _IPAddress = DEFAULT_IP_ADDRESS;
            _IPSubnet = DEFAULT_IP_SUBNET;
            _UDPPort = DEFAULT_UDP_PORT;
            _networkNumber = DEFAULT_NETWORK_NUMBER;
        }

        public NetworkInterfaceSettings(IEngineManager EngineManager)
        {
            // The engine reference is captured here, but the engine's parameters are not written
            // until Update runs.
            _networkParameters = EngineManager.NetworkManager.NetworkParams;

            _IPAddress = DEFAULT_IP_ADDRESS;
            _IPSubnet = DEFAULT_IP_SUBNET;
            _UDPPort = DEFAULT_UDP_PORT;
            _networkNumber = DEFAULT_NETWORK_NUMBER;
        }

        /// <summary>
        /// The reference is fetched again first, because deserialized instances arrive without it.
        /// The change event fires only after all three values are set, so listeners see them
        /// together. Connection type and subnet are stored in the file but not copied here.
        /// </summary>
        public override void Update(IEngineManager EngineManager)
        {
            _networkParameters = EngineManager.NetworkManager.NetworkParams;
            _networkParameters.IPAddress = _IPAddress;
            _networkParameters.UDPPort = _UDPPort;
            _networkParameters.NetworkNumber = _networkNumber;
            _networkParameters.FireParameterChanged(this);
        }

        public override object Clone()
        {
            // Besides copying, this clears the pending-reset flag on this instance.
            _resetToDef = false;
            NetworkInterfaceSettings ifSettings = new NetworkInterfaceSettings();
            ifSettings.ConnectionType = ConnectionType;
            ifSettings.IPAddress = IPAddress;
            ifSettings.IPSubNet = IPSubNet;
            ifSettings.UDPPort = UDPPort;
            ifSettings._networkNumber = _networkNumber;
            return ifSettings;
        }

        public override bool Equals(object obj)
        {
            // The argument must be a NetworkInterfaceSettings: another type throws on the cast,
            // and null throws when its fields are read.
            NetworkInterfaceSettings o = (NetworkInterfaceSettings)obj;

            return (o._ConnectionType == _ConnectionType
                    && o._IPAddress == _IPAddress
                    && o._IPSubnet == _IPSubnet
                    && o._UDPPort == _UDPPort
                    && o._networkNumber == _networkNumber);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        #region PROPERTIES
        [XmlElement("ConnectionType")]
        public ConnectionType ConnectionType
        {
            get { return _ConnectionType; }
            set { _ConnectionType = value; }
        }

        [XmlElement("IPAddress")]
        public string IPAddress
        {
            get { return _IPAddress; }
            set { _IPAddress = value; }
        }

        [XmlElement("IPSubNet")]
        public string IPSubNet
        {
            get { return _IPSubnet; }
            set { _IPSubnet = value; }
        }

        [XmlElement("UDPPort")]
        public int UDPPort
        {
            get { return _UDPPort; }
            set { _UDPPort = value; }
        }

        [XmlElement("NetworkNumber")]
        public int NetworkNumber
        {
            get { return _networkNumber; }
            set { _networkNumber = value; }
        }
        #endregion

        #region HELPER METHOD

        /// <summary>
        /// Runs when ResetToDefault is set to true. The base call clears the flag first, and then
        /// every value returns to the constructor defaults.
        /// </summary>
        protected override void _ResetDefaultValues()
        {
            base._ResetDefaultValues();
            _ConnectionType = ConnectionType.IPConnection;
            _IPAddress = DEFAULT_IP_ADDRESS;
            _IPSubnet = DEFAULT_IP_SUBNET;
            _UDPPort = DEFAULT_UDP_PORT;
            _networkNumber = DEFAULT_NETWORK_NUMBER;

        }

        #endregion

    }
}
