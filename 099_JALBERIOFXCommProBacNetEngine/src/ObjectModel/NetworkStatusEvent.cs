/*
 * Event data pairing a controller with a NetworkStatus value, both fixed in the constructor. It
 * derives directly from EventArgs and carries no OperationStatus.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    public class NetworkStatusEvent : EventArgs
    {
        IController _controller;
        NetworkStatus _networkStatus;

        public NetworkStatusEvent(IController controller, NetworkStatus ns)
        {
            _controller = controller;
            _networkStatus = ns;
        }


        public IController Controller
        {
            get
            {
                return _controller;
            }
        }

        public NetworkStatus NetworkStatus
        {
            get
            {
                return _networkStatus;
            }
        }
    }
}
