/*
 * Declares the contract for an engine procedure and the enums around it. Begin receives a
 * BackgroundWorker and its DoWorkEventArgs, so a procedure runs inside a worker's DoWork handler,
 * and Cancel stops it. The enums name the kind of procedure, its final status and result, and the
 * queue priority of a request.
 */
using System.Windows.Forms;
using System.ComponentModel;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Core;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine
{
    //--------------------------------------------------
    public interface IProcedure
    {
        //-------------------
        bool Begin(System.ComponentModel.BackgroundWorker worker,
                       System.ComponentModel.DoWorkEventArgs e);
        //-------------------
        void Cancel();

        /// <summary>
        /// Uses the OperationStatusHandler signature from the object model, which passes an
        /// OperationEventArgs.
        /// </summary>
        event JALBERIO.FXCommProBacNet.Engine.ObjectModel.OperationStatusHandler DataReceivedEvent;
        /// <summary>
        /// Uses the same NetworkStatusHandler signature as IController.NetworkStatusChangedEvent.
        /// </summary>
        event JALBERIO.FXCommProBacNet.Engine.ObjectModel.NetworkStatusHandler DeviceOfflineEvent;
    }

    public enum ProcedureStatus
    {
        Completed,
        Cancelled
    };

    /// <summary>
    /// Queue priority of a request; requests made by the user and by the polling use the default.
    /// </summary>
    public enum WorkerRequestPriority
    {
        eDefault = 1
    }

    /// <summary>
    /// Kept separate from ProcedureStatus; the two enums are not tied together in these
    /// declarations.
    /// </summary>
    public enum ProcedureResult
    {
        Success,
        Unsuccess
    };

    /// <summary>
    /// Each value names one kind of queued procedure, from network scans through downloads and
    /// uploads to plug-in work.
    /// </summary>
    public enum ProcedureType
    {
        Scan,
        DeviceStatus,
        DevicePolling,
        ProfileExplore,
        ReadExplore,
        ReadExploreLight,
        ReadOnPoll,
        ReadCustomItem,
        WriteCustomItem,
        WriteProperty,
        ApplicationDownload,
        ApplicationUpload,
        FirmwareDownload,
        P2PTableDownload,
        P2PTableUpload,
        ReadP2PInfos,
        PingDevice,
        LoadSession,
        GenericCustomPlugInType
    }
}
