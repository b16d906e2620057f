/*
 * Outcomes and states of a download, covering request, record-sequence and completion failures,
 * device silence or NACK, redialing, stopping, file requests and an oversized file system.
 */
namespace JALBERIO.FXCommProN2.Client
{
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
    }    
}
