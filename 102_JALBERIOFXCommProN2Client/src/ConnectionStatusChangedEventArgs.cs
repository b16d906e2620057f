/*
 * Carries a network interface and the connection status change reported for it to event handlers;
 * the constructor sets both values once and the properties only read them back.
 */
using System;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client
{
    public class ConnectionStatusChangedEventArgs : EventArgs
    {
        private IN2NetworkInterface _iface;
        private eConnectionStatusChanged _status;

        public ConnectionStatusChangedEventArgs(IN2NetworkInterface Interface, eConnectionStatusChanged Status)
        {
            _iface = Interface;
            _status = Status;
        }
        public IN2NetworkInterface Interface
        {
            get
            {
                return _iface;
            }
        }
        public eConnectionStatusChanged Status
        {
            get
            {
                return _status;
            }
        }
    }
}
