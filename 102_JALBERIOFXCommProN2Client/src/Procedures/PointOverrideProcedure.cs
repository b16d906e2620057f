/*
 * Runs one override on a BackgroundWorker: it sends a new value to a point, waits 50 ms, reads the
 * point back and reports the read value and status through DataReceivedEvent. Any exception along
 * the way cancels the work and raises DeviceOfflineEvent instead.
 */
using System;
using System.Threading;
using System.ComponentModel;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public class PointOverrideProcedure : IPointOverrideProcedure
    {
        GenericN2Point _point;
        IValue _newValue;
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
            // The argument must be a PointWithValueProcedureParams. Another type throws
            // InvalidCastException here, outside the try block, so that exception reaches the
            // caller rather than the offline event.
            PointWithValueProcedureParams _params = (PointWithValueProcedureParams)e.Argument;
            _timeout = _params.Timeout;
            _retries = _params.NumberOfRetries;

            // Cancellation is checked once, before any device traffic; after this point the
            // procedure runs to the end.
            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return false;
            }
            try
            {
                _point = _params.N2Point;
                _newValue = _params.NewValue;

                // Address, region and object number are strings. One that is not a number from 0
                // to 255 throws, and the catch branch then reports the device as offline.
                byte devAdr = Convert.ToByte(_point.DeviceAddress);
                byte pointReg = Convert.ToByte(_point.RegionIndex);
                byte pointObj = Convert.ToByte(_point.ObjectNumber);

                // write point
                _point.ValueProvider.OverridePointValue(devAdr, pointReg, pointObj, _newValue);

                // There is a 50 ms pause between the override command and the read-back.
                Thread.Sleep(50);

                byte status;
                // read event after this specific event
                IValue readValue = _point.ValueProvider.ReadPointValue(devAdr, pointReg, pointObj, out status);

                if (DataReceivedEvent != null)
                {
                    OperationStatusAndValueEventArgs args = null;
                    
                    args = new OperationStatusAndValueEventArgs(ProcedureType.PointOverride, status, readValue);

                    DataReceivedEvent(this, args);
                }

                return true;
            }
            catch
            {
                // The catch takes any exception, including one thrown by a DataReceivedEvent
                // handler, so a failing handler is also reported as an offline device.
                e.Cancel = true;

                if (DeviceOfflineEvent != null)
                {
                    DeviceOfflineEvent(this);
                }

                return false;
            }
        }

        /// <summary>
        /// Méthode pour cancel la procédure
        /// </summary>
        public void Cancel()
        {
        }
    }
}
