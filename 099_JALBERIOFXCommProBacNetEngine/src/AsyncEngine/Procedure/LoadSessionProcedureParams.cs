/*
 * Bundles the inputs of a session load: the controllers, device serialization data keyed by an
 * int, and the network parameters.
 */
namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure {
    using System.Collections.Generic;
    using JALBERIO.FXCommProBacNet.Engine.Network;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

    internal class LoadSessionProcedureParams : ProcedureParams {
        #region member variables
        List<IController> _cntrls;
        Dictionary<int, DeviceSerializationInfo> _devsInfo;
        INetworkParameters _netParams;
        #endregion member variables

        #region constructor
        public LoadSessionProcedureParams(List<IController> cntrls, Dictionary<int, DeviceSerializationInfo> devsInfo, 
                                          INetworkParameters networkParams ) {
            // The constructor keeps the given references, so the properties return the caller's
            // own list and dictionary rather than copies, and any of them is null if it was passed
            // as null.
            _cntrls = cntrls;
            _devsInfo = devsInfo;
            _netParams = networkParams;
        }
        #endregion constructor

        #region properties

        internal JALBERIO.FXCommProBacNet.Engine.Network.INetworkParameters NetParams {
            get {
                return _netParams;
            }
        }

        internal List<IController> Controllers {
            get {
                return _cntrls;
            }
        }

        internal Dictionary<int, DeviceSerializationInfo> DevicesInfo {
            get {
                return _devsInfo;
            }
        }
        #endregion properties
    }
}
