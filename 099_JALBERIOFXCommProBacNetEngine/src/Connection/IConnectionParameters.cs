/*
 * Holds connection settings that can be changed and that report changes through IEngineParameters.
 * The settings are the connection type, the BACnet/IP address, subnet and UDP port, the
 * confirmed-request timeout and retry count, and a BACnet peer instance. Clone and CopyFrom move
 * values from one instance to another.
 */
namespace JALBERIO.FXCommProBacNet.Engine.Connection
{
    //----------------------------------------------------------
    public interface IConnectionParameters 
        : IEngineParameters
    //----------------------------------------------------------
    {
        #region Properties
        ConnectionType ConnectionType
        {
            get;
            set;
        }
        #region BACnet IP Connection services
        string IPAddress
        {
            get;
            set;
        }
        string IPSubNet
        {
            get;
            set;
        }
        int UDPPort
        {
            get;
            set;
        }
        #endregion

        #region Remote port connection services
        int ConfirmRequestTimeout
        {
            get;
            set;
        }
        /// <summary>
        /// Retry count. It is called Nretry here and NumberOfRetry in IObjectParameters.
        /// </summary>
        int Nretry
        {
            get;
            set;
        }
        #endregion

        #region Remote port connection services

        /// <summary>
        /// Sits in a second region with the same "Remote port connection services" name as the
        /// timeout group above.
        /// </summary>
        int BACnetPeerInstance
        {
            get;
            set;
        }

        #endregion

        #endregion

        #region Interface Methods
        IConnectionParameters Clone();
        void CopyFrom(IConnectionParameters parms);
        #endregion        
    }
}
