/*
 * Outcomes and states of an upload: request, record, completion and info failures, assembly, file,
 * sync and unzip errors, device silence or NACK, and buffer erasing.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eUploadingResult
    {
        UploadOperationOK,
        UploadRequestFailed,
        UploadRequestOK,
        UploadRecordSequenceFailed,
        UploadCompleteFailed,
        UploadInfoFailed,
        UploadStopped,
        RecordAssemblingError,
        FileNotFoundOrCorrupted,
        DeviceHasNoReplied,
        DeviceHasNacked, 
        NotHandledError,
        SynchronizationError,
        UnzipError,
        ErasingBuffer,
        ErrorDuringBufferErasing
    }    
}
