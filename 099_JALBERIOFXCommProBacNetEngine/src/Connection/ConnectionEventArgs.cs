/*
 * Carries the result of a connection change as event data: whether the link is up, the parameters
 * involved, and the operation status kept by the base class.
 */
namespace JALBERIO.FXCommProBacNet.Engine.Connection
{
    public class ConnectionEventArgs : EngineEventArgs
    {
        bool _connectionStatus;
        IConnectionParameters _connectionParams;

        /// <summary>
        /// Both values are stored exactly as passed, and neither is checked for null.
        /// </summary>
        public ConnectionEventArgs(bool connected, IConnectionParameters pars, OperationStatus ops)
            : base(ops)
        {
            _connectionStatus = connected;
            _connectionParams = pars;
        }

        public bool ConnectionStatus
        {
            get
            {
                return _connectionStatus;
            }
        }

        public IConnectionParameters ConnectionParameters
        {
            get
            {
                return _connectionParams;
            }
        }
    }
}
