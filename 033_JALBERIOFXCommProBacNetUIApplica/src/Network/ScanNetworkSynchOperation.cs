/*
 * Adapts a network manager to ISyncOperation: the constructor hooks the scan-completed event,
 * AbortOperation asks the manager to abort its current request, and a scan report with an aborted
 * status is relayed as AbortCompletedEvent.
 */
using System;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    public class ScanNetworkSynchOperation : ISyncOperation
    {
        INetworkManager _networkManager = null;
        
        public ScanNetworkSynchOperation(INetworkManager nM)
        {
            _networkManager = nM;
            _networkManager.ScanCompletedEvent += _scanCompletedEvent;
        }

        public void AbortOperation()
        {
            // Completion is not signalled here but through _scanCompletedEvent, once the manager
            // reports the abort.
            _networkManager.AbortCurrentRequest();
        }

        public event EventHandler<EventArgs> AbortCompletedEvent;

        private void _scanCompletedEvent(object sender, EngineEventArgs e)
        {
            // Listeners are told only when the scan reports it was aborted; every other status
            // raises nothing.
            if (e.OperationStatus == OperationStatus.eAbort)
            {
                // Nothing is raised when no handler is attached.
                if (AbortCompletedEvent != null)
                    AbortCompletedEvent(this, new EventArgs());
            }
        }
    }
}
