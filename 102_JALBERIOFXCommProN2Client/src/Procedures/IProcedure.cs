/*
 * A procedure run on a BackgroundWorker through Begin, raising data-received and device-offline
 * events and stoppable by Cancel.
 */
using System.ComponentModel;


namespace JALBERIO.FXCommProN2.Client.Procedures
{
    public interface IProcedure
    {
        event OperationStatusHandler DataReceivedEvent;
        event NetworkStatusHandler DeviceOfflineEvent;

        bool Begin(BackgroundWorker worker, DoWorkEventArgs e);
        void Cancel();
    }
}
