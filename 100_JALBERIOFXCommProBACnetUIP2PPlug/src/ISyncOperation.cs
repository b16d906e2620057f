using System;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin {
    /// <summary>
    /// Define a synchronous operation.
    /// </summary>
    public interface ISyncOperation {

        /// <summary>
        /// A abort method.
        /// </summary>
        void AbortOperation();

        /// <summary>
        /// Fires when an abort operation has complete.
        /// </summary>
        event EventHandler<EventArgs> AbortCompletedEvent;
    }
}
