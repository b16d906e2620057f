/*
 * Holds the router address and the wait times the network manager uses for scans and pings.
 * Setters only store values. ParameterChanged is raised only when a caller calls
 * FireParameterChanged, so several changes can be announced once. Clone gives a copy with no
 * subscribers, while CopyFrom takes the values and keeps this object's own subscribers.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine.Network
{
    /// <summary>
    /// Router address and scan timing used by the network manager; timeouts are in seconds.
    /// </summary>
    [Serializable]
    class NetworkParameters : INetworkParameters
    {
        public event EventHandler<EventArgs> ParameterChanged;

        private int _whoIsWaitTimeOut = 10;
        private int _pingWaitTimeOut = 10;
        private string _ipAddress = string.Empty;
        /// <summary>
        /// 47808 is the standard BACnet/IP UDP port.
        /// </summary>
        private int _udpPort = 47808;
        private int _networkNumber = 1000;

        public void FireParameterChanged(object sender)
        {
            // Copied to a local so that a handler removed between the check and the call cannot
            // leave a null delegate to invoke.
            EventHandler<EventArgs> handlers = ParameterChanged;
            if (handlers != null)
            {
                handlers(sender, new EventArgs());
            }
        }

        public int WhoIsWaitTimeOut
        {
            get { return _whoIsWaitTimeOut; }
            set { _whoIsWaitTimeOut = value; }
        }

        public int PingWaitTimeOut
        {
            get { return _pingWaitTimeOut; }
            set { _pingWaitTimeOut = value; }
        }

        public string IPAddress
        {
            get { return _ipAddress; }
            set { _ipAddress = value; }
        }

        public int UDPPort
        {
            get { return _udpPort; }
            set { _udpPort = value; }
        }

        public int NetworkNumber
        {
            get { return _networkNumber; }
            set { _networkNumber = value; }
        }

        public INetworkParameters Clone()
        {
            NetworkParameters parms = (NetworkParameters)this.MemberwiseClone();
            // Cleared so that changes announced on the copy do not reach this object's listeners.
            parms.ParameterChanged = null;
            return parms;
        }

        public void CopyFrom(INetworkParameters parms)
        {
            _whoIsWaitTimeOut = parms.WhoIsWaitTimeOut;
            _pingWaitTimeOut = parms.PingWaitTimeOut;
            _ipAddress = parms.IPAddress;
            _udpPort = parms.UDPPort;
            _networkNumber = parms.NetworkNumber;
        }
    }
}
