namespace JALBERIO.Common
{
    /// <summary>
    /// State or outcome of a long operation. The callers name the same outcome in several
    /// spellings; those stand at the end as aliases.
    /// </summary>
    public enum LongOperationResult
    {
        NOT_STARTED = 0,
        IN_PROGRESS,
        SUCCESS,
        FAILED,
        ABORTED,
        FAILED_ANOTHER_OPERATION_IN_PROGRESS,
        FAILED_OTHER,
        INTERNAL_ERROR,
        applicationError,
        communicationError,
        deviceError,
        readDBfromDeviceError,
        Skipped,
        DevnotManageable,
        UserDateTimeNotEqualDeviceDateTime,
        /// <summary>
        /// Idle and ready to start an operation.
        /// </summary>
        workable,
        unknown,

    }

    /// <summary>
    /// Answer to a request to abort a long operation.
    /// </summary>
    public enum LongOperationAbortResult
    {
        /// <summary>
        /// The operation in progress was stopped.
        /// </summary>
        Aborted,
        /// <summary>
        /// The operation cannot be aborted.
        /// </summary>
        AbortedRejected,
        /// <summary>
        /// No operation was in progress.
        /// </summary>
        operationDone,
        FAILED
    }

    /// <summary>
    /// How LongBlockingOperationHelper runs an operation and reports its outcome.
    /// </summary>
    public enum LongOperationExecutionMode
    {
        /// <summary>
        /// Runs on the calling thread and returns the outcome; no event is raised.
        /// </summary>
        None,
        /// <summary>
        /// Runs on a new thread; execute returns IN_PROGRESS and the outcome arrives through the
        /// result event.
        /// </summary>
        AsynchronousOnNewThread,
        /// <summary>
        /// Runs on the calling thread, raises the result event and returns the outcome.
        /// </summary>
        NotifyResultAsEvent
    }
}
