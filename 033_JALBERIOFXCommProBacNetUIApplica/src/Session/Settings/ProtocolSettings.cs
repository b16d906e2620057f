/*
 * Holds the protocol section: Who-Is and ping wait timeouts, confirmed-request timeout, retry
 * count and BACnet peer instance, stored as the ProtocolSettings element. The parameterless
 * constructor sets the defaults, so deserialized instances start from them. Update spreads the
 * values over three engine parameter sets: network, object and connection. It then raises a change
 * notification on each of them, in that order. Clone and Equals work on all five stored values.
 */
using System;
using System.Xml.Serialization;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.Connection;

namespace JALBERIO.FXCommProBacNet.UI.Application.Session.Settings
{
    [Serializable]
    [XmlRoot("ProtocolSettings")]
    public class ProtocolSettings : GenericSettings
    {
        #region CONSTANTS

        private const int WHO_IS_WAIT_DEFAULT_TIMEOUT = 10;
        private const int PING_WAIT_DEFAULT_TIMEOUT = 10;
        protected const int REQUEST_TIMEOUT = 10;
        protected const int NUMBER_OF_RETRY = 3;
        private const int BACNET_PEER_INSTANCE = 3333;
        #endregion

        #region MEMBERS
        /// <summary>
        /// None of these three references is serialized, because all are private fields. They stay
        /// null after deserialization until Update runs.
        /// </summary>
        private IObjectParameters _objectParameters;
        private INetworkParameters _networkParameters;
        private IConnectionParameters _connectionPatameters;

        private int _whoIsWaitTimeOut;
        private int _pingWaitTimeOut;
        private int _ConfirmRequestTimeout;
        private int _NumberOfRetry;
        private int _BACnetPeerInstance;
        #endregion

        /// <summary>
        /// Should be Xml serializable
        /// </summary>
        public ProtocolSettings()
        {
            _ConfirmRequestTimeout = REQUEST_TIMEOUT;
            _NumberOfRetry = NUMBER_OF_RETRY;
            _whoIsWaitTimeOut = WHO_IS_WAIT_DEFAULT_TIMEOUT;
            _pingWaitTimeOut = PING_WAIT_DEFAULT_TIMEOUT;
            _BACnetPeerInstance = BACNET_PEER_INSTANCE;
        }
        /// <summary>
        /// Chains to the parameterless constructor, which already sets the defaults; the
        /// assignments below set the same values again.
        /// </summary>
        public ProtocolSettings(IEngineManager EngineManager)
            : this()
        {
            _objectParameters = EngineManager.ObjectManager.Parameters;
            _networkParameters = EngineManager.NetworkManager.NetworkParams;
            _connectionPatameters = EngineManager.ConnectionManager.ConnectionParams;

            _ConfirmRequestTimeout = REQUEST_TIMEOUT;
            _NumberOfRetry = NUMBER_OF_RETRY;
            _whoIsWaitTimeOut = WHO_IS_WAIT_DEFAULT_TIMEOUT;
            _pingWaitTimeOut = PING_WAIT_DEFAULT_TIMEOUT;
            _BACnetPeerInstance = BACNET_PEER_INSTANCE;

        }
        /// <summary>
        /// The references are fetched again first, because deserialized instances lack them. The
        /// confirmed-request timeout and the retry count go to both the object and the connection
        /// parameters. Every value is written before any notification fires.
        /// </summary>
        public override void Update(IEngineManager EngineManager)
        {
            _networkParameters = EngineManager.NetworkManager.NetworkParams;
            _objectParameters = EngineManager.ObjectManager.Parameters;
            _connectionPatameters = EngineManager.ConnectionManager.ConnectionParams;

            _networkParameters.WhoIsWaitTimeOut = _whoIsWaitTimeOut;
            _networkParameters.PingWaitTimeOut = _pingWaitTimeOut;
            _objectParameters.ConfirmRequestTimeout = _ConfirmRequestTimeout;
            _objectParameters.NumberOfRetry = _NumberOfRetry;

            _connectionPatameters.ConfirmRequestTimeout = _ConfirmRequestTimeout;
            // The connection parameters name the retry count Nretry. It receives the same value as
            // the object parameters' NumberOfRetry.
            _connectionPatameters.Nretry = _NumberOfRetry;
            _connectionPatameters.BACnetPeerInstance = _BACnetPeerInstance;

            _networkParameters.FireParameterChanged(this);
            _objectParameters.FireParameterChanged(this);
            _connectionPatameters.FireParameterChanged(this);

        }

        public override object Clone()
        {
            // Besides copying, this clears the pending-reset flag on this instance. The private
            // fields are set directly, but the public properties would give the same result.
            _resetToDef = false;
            ProtocolSettings protocolSettings = new ProtocolSettings();
            protocolSettings.ConfirmRequestTimeout = ConfirmRequestTimeout;
            protocolSettings.NumberOfRetry = NumberOfRetry;
            protocolSettings._whoIsWaitTimeOut = _whoIsWaitTimeOut;
            protocolSettings._pingWaitTimeOut = PingWaitTimeOut;
            protocolSettings._BACnetPeerInstance = _BACnetPeerInstance;
            return protocolSettings;
        }

        public override bool Equals(object obj)
        {
            // The argument must be a ProtocolSettings: another type throws on the cast, and null
            // throws when its fields are read.
            ProtocolSettings o = (ProtocolSettings)obj;

            return (o._ConfirmRequestTimeout == _ConfirmRequestTimeout
                && o._NumberOfRetry == _NumberOfRetry
                && o._whoIsWaitTimeOut == _whoIsWaitTimeOut
                && o._pingWaitTimeOut == _pingWaitTimeOut
                && o._BACnetPeerInstance == _BACnetPeerInstance);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        #region PROPERTIES

        [XmlElement("WhoIsWaitTimeOut")]
        public int WhoIsWaitTimeOut
        {
            get { return _whoIsWaitTimeOut; }
            set { _whoIsWaitTimeOut = value; }
        }

        [XmlElement("PingWaitTimeOut")]
        public int PingWaitTimeOut
        {
            get { return _pingWaitTimeOut; }
            set { _pingWaitTimeOut = value; }
        }

        [XmlElement("ConfirmRequestTimeout")]
        public int ConfirmRequestTimeout
        {
            get { return _ConfirmRequestTimeout; }
            set { _ConfirmRequestTimeout = value; }
        }

        [XmlElement("NumberOfRetry")]
        public int NumberOfRetry
        {
            get { return _NumberOfRetry; }
            set { _NumberOfRetry = value; }
        }

        [XmlElement("BACnetPeerInstance")]
        public int BACnetPeerInstance
        {
            get { return _BACnetPeerInstance; }
            set { _BACnetPeerInstance = value; }
        }

        #endregion

        #region HELPER METHODS

        /// <summary>
        /// Runs when ResetToDefault is set to true. The base call clears the flag, and then all
        /// five values return to the parameterless-constructor defaults.
        /// </summary>
        protected override void _ResetDefaultValues()
        {
            base._ResetDefaultValues();

            _ConfirmRequestTimeout = REQUEST_TIMEOUT;
            _NumberOfRetry = NUMBER_OF_RETRY;
            _whoIsWaitTimeOut = WHO_IS_WAIT_DEFAULT_TIMEOUT;
            _pingWaitTimeOut = PING_WAIT_DEFAULT_TIMEOUT;
            _BACnetPeerInstance = BACNET_PEER_INSTANCE;
        }

        #endregion
    }
}
