/*
 * Adapts a services manager to ISyncOperation: aborting is forwarded to the manager, and the
 * manager's completion event is re-raised as AbortCompletedEvent only for aborted services.
 */
using System;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    public class ServiceManagerSynchOperation : ISyncOperation
    {
        IServicesManager _serviceManager;
        public ServiceManagerSynchOperation(IServicesManager serviceManager)
        {
            _serviceManager = serviceManager;
            _serviceManager.ServiceCompletedEvent += new EventHandler<ServiceEventArgs>(_serviceCompletedEvent);
        }

        public void AbortOperation()
        {
            // Subscribers learn the abort finished via AbortCompletedEvent, not from this call.
            _serviceManager.AbortCurrentService();
        }

        void _serviceCompletedEvent(object sender, ServiceEventArgs e)
        {
            // Other completion statuses are ignored, and nothing is raised without subscribers.
            if( e.OperationStatus == OperationStatus.eAbort&& AbortCompletedEvent != null )
            {
                AbortCompletedEvent(this, new EventArgs());
            }
        }

        #region ISyncOperation Members

        public event EventHandler<EventArgs> AbortCompletedEvent;

        #endregion
    }
}
