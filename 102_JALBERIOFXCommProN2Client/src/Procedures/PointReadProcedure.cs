/*
 * Reads one point's value on a BackgroundWorker and reports it through DataReceivedEvent with
 * ProcedureType.PointRead. Custom points are read by record ID, and other points by device
 * address, region and object number. Failures, including a null value from a regular read, cancel
 * the work and raise DeviceOfflineEvent.
 */
using System;
using System.Threading;
using System.ComponentModel;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Procédure permettant de lire la valeur d'un point
    /// *) Ancien GenericPointReadProcedure
    /// </summary>
    public class PointReadProcedure : IPointReadProcedure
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
            // The parameters are read before the cancellation test and outside the try block, so a
            // wrong argument type throws even for a request that was cancelled.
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
                byte devAdr = Convert.ToByte(_point.DeviceAddress);

                IValue readValue;
                byte status = 0;
                OperationStatusAndValueEventArgs args = null;

                // Custom points are built without a region or object number, so this branch reads
                // by RecordID and never converts those fields.
                if (_point is ICommProCustomPoint)
                {
                    readValue = _point.ValueProvider.ReadCustomPointValue(devAdr, (_point as ICommProCustomPoint).RecordID);

                    // The custom read yields no status, so 0 is reported, and its value is passed
                    // on even when it is null.
                    status = 0;

                    if (DataReceivedEvent != null)
                    {
                        args = new OperationStatusAndValueEventArgs(ProcedureType.PointRead, status, readValue);

                        DataReceivedEvent(this, args);
                    }

                    return true;
                }

                byte pointReg = Convert.ToByte(_point.RegionIndex);
                byte pointObj = Convert.ToByte(_point.ObjectNumber);

                readValue = _point.ValueProvider.ReadPointValue(devAdr, pointReg, pointObj, out status);

                // Only the regular path treats a null value as a failed device read; the throw
                // sends it to the catch branch.
                if (readValue == null) // lecture sur le device non ok
                {
                    throw new ApplicationException();
                }

                if (DataReceivedEvent != null)
                {
                    args = new OperationStatusAndValueEventArgs(ProcedureType.PointRead, status, readValue);

                    DataReceivedEvent(this, args);
                }

                return true;
            }
            catch
            {
                // Setting Cancel marks the worker run as cancelled, so RunWorkerCompleted sees
                // Cancelled as true.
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
