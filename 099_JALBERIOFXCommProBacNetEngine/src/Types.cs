/*
 * Engine-wide delegates and enums. The delegates give the handler signatures for controller,
 * object, scan and connection events. The enums hold the values for connection and device types,
 * operation outcomes, progress states, service kinds, session serialization and file type ids.
 */
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;


namespace JALBERIO.FXCommProBacNet.Engine
{
    /// <summary>
    /// Signature of INetworkManager.ControllerStatusEvent.
    /// </summary>
    public delegate void ControllerStatusHandler(object sender, NetworkEventArgs e);
    public delegate void ObjectStatusChangedHandler(object sender);
    /// <summary>
    /// Signature of IPollableItem.ObjectValueChangedEvent; only the sender is passed, with no event
    /// data.
    /// </summary>
    public delegate void ObjectValueChangedHandler(object sender);

    //******************** EngineEventArgs
    public delegate void ScanCompletedHandler(object sender, EngineEventArgs e);
    public delegate void SelectedObjectHandler(object sender, ObjectEventArgs e);
    public delegate void SelectedControllerHandler(object sender, NetworkEventArgs e);
    public delegate void RemoveControllerHandler(object sender, NetworkEventArgs e);
    /// <summary>
    /// Signature of IConnectionManager.ConnectionStatusChangeEvent.
    /// </summary>
    public delegate void ConnectionStatusChangeHandler(object sender, ConnectionEventArgs e);

    

    /// <summary>
    /// The value stored in IConnectionParameters.ConnectionType.
    /// </summary>
    public enum ConnectionType 
    {
        EthernetConnection, 
        IPConnection, 
        MSTPConnection, 
        DialUpConnection
    };
    /// <summary>
    /// Covers both pairings of FX or third-party device with master or slave role.
    /// </summary>
    public enum BACnetDeviceType
    {
        FxMaster,
        FxSlave, 
        ThirdPartMaster, 
        ThirdPartSlave
    };
    public enum ObjectOperation
    {
        eObjectSelection, 
        eObjectExplored, 
        eObjectUpdated,
        eObjectPropertyUpdated
    };
    public enum NetworkOperation
    {
        eControllerScanCompletedNoDeviceFound, 
        eControllerScanCompletedDevicesFound,
        eControllerSelection, 
        eControllerRemove, 
        eControllerRemoveAll,
        eControllerExplored,
        eControllerStatusChange
    }
    /// <summary>
    /// eWritePropertyError keeps a failed write apart from the general eError.
    /// </summary>
    public enum OperationStatus
    {
        eSuccess,
        eError,
        eAbort,
        eWritePropertyError,
    }

    public enum ReinitializeDeviceType
    {
        Cold,
        Warm
    }

    // Procedure result sent engine to fxCommissionProApp
    public enum SerializeOperationStatus
    {
        eSuccess,
        eError,
        eAbort,
        eOperationDone,
        eOperationFailed,
        eConnectionSettings,
        eConnectionLoading
    }

    /// <summary>
    /// Outcome of exploring a controller's profile. Each error value names the read step that
    /// failed.
    /// </summary>
    public enum ExploreProfileReport
    {
        eSuccess,
        eErrorReadingObjectList,
        eErrorReadingObjectNames,
        eErrorReadingFxCustomPoints
    }

    /// <summary>
    /// Outcome of an application upload, with two error values that match the synchronize step and
    /// the save step.
    /// </summary>
    public enum UploadApplicationReport
    {
        eSuccess,
        eErrorAppSynchronization,
        eErrorSavingSynchronizedAPD
    }

    /// <summary>
    /// Progress states of download, upload and related procedures; Executing and Completed are the
    /// last two members.
    /// </summary>
    public enum ProcedureProgressState
    {
        eWaiting,
        eDownloading,
        eRestarting,
        eDownloadOK,
        eStopped,
        eWaitErasingFlash,
        eDownloadStarting,
        eWaitForFileSystem,
        eUploading,
        eUploadOK,
        eUploadStarting,
        eNoState,
        eError,
        eCheckFamilyIDFailed,
        eCheckCustomerIDFailed,
        /// <summary>
        /// Row states of the P2P plug-in's progress list besides the ones above.
        /// </summary>
        Executing,
        Completed,
    }

    public enum NetworkStatus
    {
        Online,
        Offline,
    };

    /// <summary>
    /// eOne = 1 is the only value defined.
    /// </summary>
    public enum SessionFileVersion
    {
        eOne = 1,
    }

    public enum ServiceType
    {
        eExploredProfile,
        eRemovedProfile,
        eTimeSynch,
        eReinitializeDevice,
        eDownloadApplication,
        eUploadApplication,
        eDownloadfirmware,
        eReadFxCustomItem,
        eWriteFxCustomItem,
        eP2PUpload,
        eP2PDiagnosticsUpload,
        eP2PDownload,
        eReadP2PInfos,
        AddBinding,
        RemoveBinding,
    }

    public enum SerializeMode
    {
        eLoad,
        eSave
    }

    /// <summary>
    /// File type ids with explicit values 1 to 4.
    /// </summary>
    public enum eJalberioFileTypeID
    {
        Application = 0x01,
        Trend = 0x02,
        Event = 0x03,
        MotorolaFw = 0x04
    }
    /// <summary>
    /// Per-device outcome of loading a session. Each mismatch value names the identifier that
    /// differs.
    /// </summary>
    public enum SerializationResult
    {
        eDeviceSuccessLoaded,
        eDeviceNotFound,
        eDeviceIdMismatch,
        eApplicationIdMismatch,
        eFamilyIdMismatch,
        eDeviceInconsistent

    }
}
