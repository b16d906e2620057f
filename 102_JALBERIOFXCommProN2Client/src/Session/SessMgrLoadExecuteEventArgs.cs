/*
 * Event data for running a session load: the device list held by the base class plus a network
 * interface.
 */
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Collections.ObjectModel;

namespace JALBERIO.FXCommProN2.Client.Session
{
    public class SessMgrLoadExecuteEventArgs : SessMgrLoadDevicesEventArgs
    {
        #region CONSTRUCTOR
        /// <summary>
        /// The device list goes to the base constructor, so Devices returns it unchanged.
        /// </summary>
        public SessMgrLoadExecuteEventArgs(IN2NetworkInterface currentN2NetworkInterface, ReadOnlyCollection<IN2Device> devicesList) : base(devicesList)
        {
            _currentN2NetworkInterface = currentN2NetworkInterface;
        }
        #endregion
        #region PRIVATE_MEMBER
        IN2NetworkInterface _currentN2NetworkInterface;
        #endregion
        #region PUBLIC_ACCESSOR
        public IN2NetworkInterface CurrentN2NetworkInterface { get { return _currentN2NetworkInterface; } }
        #endregion
    }
}
