/*
 * Network settings that report changes: the Who-Is and ping wait timeouts, IP address, UDP port
 * and network number. IPAddress and UDPPort also appear in IConnectionParameters. Clone and
 * CopyFrom move values from one instance to another.
 */
namespace JALBERIO.FXCommProBacNet.Engine.Network
{
    public interface INetworkParameters
        : IEngineParameters
    {
        #region 
        int WhoIsWaitTimeOut
        {
            get;
            set;
        }
        int PingWaitTimeOut
        {
            get;
            set;
        }
        string IPAddress
        {
            get;
            set;
        }
        int UDPPort
        {
            get;
            set;
        }
        int NetworkNumber
        {
            get;
            set;
        }
        #endregion

        #region Interface Methods
        INetworkParameters Clone();
        void CopyFrom(INetworkParameters parms);
        #endregion
    }
}
