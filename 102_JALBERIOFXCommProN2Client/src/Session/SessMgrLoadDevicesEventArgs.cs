/*
 * Event data carrying the read-only list of a loaded session's devices;
 * SessMgrLoadExecuteEventArgs extends it with a network interface.
 */
using System;
using System.Collections.ObjectModel;

namespace JALBERIO.FXCommProN2.Client.Session
{
    public class SessMgrLoadDevicesEventArgs : System.EventArgs
    {
        #region CONSTRUCTOR
        public SessMgrLoadDevicesEventArgs(ReadOnlyCollection<IN2Device> devicesList)
        {
            _devicesList = devicesList;
        }
        #endregion
        #region PRIVATE_MEMBER
        ReadOnlyCollection<IN2Device> _devicesList;
        #endregion
        #region PUBLIC_ACCESSOR
        /// <summary>
        /// Returns the list exactly as passed to the constructor; no copy is made.
        /// </summary>
        public ReadOnlyCollection<IN2Device> Devices { get { return _devicesList; } }
        #endregion
    }
}
