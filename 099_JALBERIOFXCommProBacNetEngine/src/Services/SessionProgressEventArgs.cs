/*
 * Event data for progress reports, passing a state and value to ServiceProgressEventArgs and
 * optionally holding device info exposed read-only.
 */
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Services
{
    public class SessionProgressEventArgs : ServiceProgressEventArgs
    {
        DeviceSerializationInfo _deviceInfo;
        public SessionProgressEventArgs (ProcedureProgressState progressState, int val)
            : base(progressState, val)
        {
        }

        /// <summary>
        /// The state is fixed to eNoState here; the other constructor leaves DeviceInfo null.
        /// </summary>
        public SessionProgressEventArgs (DeviceSerializationInfo deviceInfo, int val)
            : base(ProcedureProgressState.eNoState, val)
        {
            _deviceInfo = deviceInfo;
        }

        public DeviceSerializationInfo DeviceInfo { get { return _deviceInfo; } }
    }
}
