/*
 * Carries the device list and a callback that removes a device's watches into
 * LoadSessionProcedure, together with the timeout and retry count held by ProcedureParams.
 */
using System.Collections.ObjectModel;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Class for parameters of the "Load Session" procedure.
    /// </summary>
    internal class LoadSessionProcedureParams : ProcedureParams
    {
        // ------------------
        private ReadOnlyCollection<IN2Device> _devices;
        // ------------------
        internal delegate void RemoveWatches(IN2Device device);

        /// <summary>
        /// LoadSessionProcedure invokes this for each device whose stored IDs no longer match the
        /// device.
        /// </summary>
        private RemoveWatches _removeWatchesByDevice;
        // ------------------

        public LoadSessionProcedureParams(ReadOnlyCollection<IN2Device> devices)
        {

            // This constructor leaves the callback null and passes no timeout or retry count to
            // the base.
            _devices = devices;
        }

        public LoadSessionProcedureParams(ReadOnlyCollection<IN2Device> devices, RemoveWatches removeWatches, int timeout, int numberOfRetries)
            : base(timeout, numberOfRetries)
        {
            _devices = devices;
            _removeWatchesByDevice = removeWatches;
        }

        public ReadOnlyCollection<IN2Device> N2Devices { get { return _devices; } }

        public RemoveWatches RemoveWatchesByDevice { get { return _removeWatchesByDevice; } }
    }
}
