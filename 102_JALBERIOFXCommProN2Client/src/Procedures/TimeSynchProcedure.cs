using System.ComponentModel;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Set the Time and Date on a device
    /// </summary>
    public class TimeSynchProcedure : ITimeSynchProcedure
    {
        /// <summary>
        /// Declared for the shared interface; this procedure never raises either event.
        /// </summary>
        private event OperationStatusHandler _OnDataReceivedEvent;
        /// <summary>
        /// OperationStatus Event 
        /// Event fired when a return or a confirmation occured in the procedure.
        /// </summary>
        public event OperationStatusHandler DataReceivedEvent { add { _OnDataReceivedEvent += value; } remove { _OnDataReceivedEvent -= value; } }
        // Event à déclencher sur état déconnecté:
        private event NetworkStatusHandler _OnDeviceOfflineEvent;
        public event NetworkStatusHandler DeviceOfflineEvent { add { _OnDeviceOfflineEvent += value; } remove { _OnDeviceOfflineEvent -= value; } }





        #region ITimeSynchProcedure Members

        /// <summary>
        /// Begin the procedure
        /// </summary>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            if (worker.CancellationPending)
            {
                e.Cancel = true;
            }
            else
            {
                // Recuperation de la requete.
                TimeSynchProcedureParms Request = (TimeSynchProcedureParms)e.Argument;

                // Send the message to the device
                Request.Device.N2NetworkDevice.SendTimeSynch();
            }

            // Returns true even when the run was canceled, so a cancel is seen only through
            // e.Cancel.
            return true;
        }

        /// <summary>
        /// Nothing to stop, since Begin returns right after sending.
        /// </summary>
        public void Cancel()
        {
        }

        #endregion
    }
}
