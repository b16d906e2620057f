/*
 * Adapts a services manager to ISyncOperation: the constructor subscribes to the manager's
 * explore-profile event, AbortOperation asks the manager to abort its current service, and a later
 * explore-profile report with an aborted status is relayed as AbortCompletedEvent.
 */
using System;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    public class ExploreProfileSynchOperation : ISyncOperation
    {
        IServicesManager _serviceManager = null;

        public ExploreProfileSynchOperation(IServicesManager serviceManager)
        {
            _serviceManager = serviceManager;
            _serviceManager.ExploreProfileEvent += _exploreProfileEvent;
        }

        public void AbortOperation()
        {
            // This returns without signalling completion, so listeners learn that the abort
            // finished only from AbortCompletedEvent.
            _serviceManager.AbortCurrentService();
        }

        public event EventHandler<EventArgs> AbortCompletedEvent;

        private void _exploreProfileEvent(object sender, ExploreProfileArgs e)
        {
            // Only an aborted report raises AbortCompletedEvent; any other status is ignored, so
            // listeners hear nothing in those cases.
            if (e.OperationStatus == OperationStatus.eAbort)
            {
                // With no handler attached the event is null, and the abort report is dropped.
                if (AbortCompletedEvent != null)
                    AbortCompletedEvent(this, new EventArgs());
            }
        }
    }
}
