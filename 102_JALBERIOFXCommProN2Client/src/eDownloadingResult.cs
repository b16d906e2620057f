namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Holds both final results and request states such as WaitForRedial, Redialing and byte-stream
    /// requests, which are not failures.
    /// </summary>
    public enum eDownloadingResult
    {
        DownloadOperationOK,

        DownloadRequestFailed,
        DownloadRequestOK,
        DownloadRecordSequenceFailed,
        DownloadCompleteFailed,
        DeviceHasNoReplied,
        DeviceHasNacked, 
        NotHandledError,
        WaitForRedial,
        Redialing,
        DownloadStopped,
        DownloadAppByteStreamRequest,
        DownloadDpyByteStreamRequest,
        DownloadFileRequest,
        DeviceRestarting,
        FileSystemTooBig,

        // Members the callers use under these names.
        DOWNLOAD_OK = DownloadOperationOK,
        RESTARTING = DeviceRestarting,
        ABORTED_BY_USER = DownloadStopped,
        REDIAL_NEEDED = WaitForRedial,
        DOWNLOAD_STARTING = DownloadRequestOK,
        DPY_DOWNLOAD = DownloadDpyByteStreamRequest,
        WAIT_FILESYSTEM = DownloadFileRequest,
        NACK = DeviceHasNacked,
        NOREPLY = DeviceHasNoReplied,
        DOWNLOAD_COMPLETE_ERR = DownloadCompleteFailed,
        DOWNLOAD_REQ_SEQ_ERR = DownloadRecordSequenceFailed,
        DOWNLOAD_REQUEST_ERR = DownloadRequestFailed,
        NOT_HANDLED = NotHandledError,
        FILESYSTEM_TOO_BIG_ERR = FileSystemTooBig
    }    
}
