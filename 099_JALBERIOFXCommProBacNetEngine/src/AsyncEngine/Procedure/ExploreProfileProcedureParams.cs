/*
 * Carries the input and output of one profile exploration: the controller, the P2P switch that
 * widens the property reads, and the report code that the procedure writes when a stage fails.
 */
namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure {
    using JALBERIO.BACnet.Core;
    using JALBERIO.Utilities;
    using JALBERIO.FXCommProBacNet.Engine;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

    internal class ExploreProfileProcedureParams : ControllerProcedureParams {
        private ExploreProfileReport _exploreProfileReport;
        private bool _enableP2Pinfos;

        public ExploreProfileProcedureParams(IController c) : base(c) {
            // The single-argument form requests P2P data, which adds value and unit properties to
            // each object read and the device's ProtocolServicesSupported.
            _enableP2Pinfos = true;
        }

        public ExploreProfileProcedureParams(IController c, bool getP2Pinfos) : base(c) {
            _enableP2Pinfos = getP2Pinfos;
        }
        #region method and properties

        public ExploreProfileReport ExploreProfileReport {
            get {
                return _exploreProfileReport;
            } set {
                _exploreProfileReport = value;
            }
        }

        public bool EnableP2Pinfos {
            get {
                return _enableP2Pinfos;
            } set {
                _enableP2Pinfos = value;
            }
        }

        #endregion method and properties
    }
}
