/*
 * Sends a release command for one point on a BackgroundWorker, then reads the point back after 50
 * ms and reports the value and status through DataReceivedEvent with ProcedureType.PointRelease.
 * Any exception cancels the work and raises DeviceOfflineEvent.
 */
using System;
using System.Threading;
using System.ComponentModel;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public class PointReleaseProcedure : IPointReleaseProcedure
    {
        GenericN2Point _point;
        int _timeout;
        int _retries;

        /// <summary>
        /// Handler DataReceivedEvent
        /// </summary>
        public event OperationStatusHandler DataReceivedEvent;

        /// <summary>
        /// Handler DeviceOfflineEvent
        /// </summary>
        public event NetworkStatusHandler DeviceOfflineEvent;

        /// <summary>
        /// Méthode pour executer la procédure
        /// </summary>
        /// <param name="worker"></param>
        /// <param name="e"></param>
        /// <returns></returns>
        public bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            // Plain PointProcedureParams are expected, because a release carries no value.
            PointProcedureParams _params = (PointProcedureParams)e.Argument;
            _timeout = _params.Timeout;
            _retries = _params.NumberOfRetries;
            _point = _params.N2Point;

            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return false;
            }

            try
            {
                // Each field must parse to a byte from 0 to 255. Otherwise the conversion throws
                // and the device is reported offline.
                byte devAdr = Convert.ToByte(_point.DeviceAddress);
                byte pointReg = Convert.ToByte(_point.RegionIndex);
                byte pointObj = Convert.ToByte(_point.ObjectNumber);
                // send release command
                _point.ValueProvider.ReleasePointValue(devAdr, pointReg, pointObj);

                Thread.Sleep(50);

                // read event after this specific event
                byte status;
                // The read-back value is passed on without a null test, unlike in
                // PointReadProcedure.
                IValue readValue = _point.ValueProvider.ReadPointValue(devAdr, pointReg, pointObj, out status);
                
                if (DataReceivedEvent != null)
                {
                    OperationStatusAndValueEventArgs args = new OperationStatusAndValueEventArgs(ProcedureType.PointRelease, status, readValue);

                    DataReceivedEvent(this, args);
                }

                return true;
            }
            catch
            {
                e.Cancel = true;

                if (DeviceOfflineEvent != null)
                {
                    DeviceOfflineEvent(this);
                }

                return false;
            }
        }

        /// <summary>
        /// Begin checks CancellationPending only at its start, so a release that is already sending
        /// runs to completion.
        /// </summary>
        public void Cancel()
        {
        }
    }
}
