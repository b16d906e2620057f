using JALBERIO.Common.AsynchEngine;

namespace JALBERIO.Common
{
    /// <summary>
    /// Raised when a long operation ends, with its outcome and the data it produced.
    /// </summary>
    public delegate void LongOperationExecutionResult(object sender, LongOperationResult operationResult, object resultData);

    /// <summary>
    /// An operation that runs for a long time, reports its progress and raises its outcome.
    /// </summary>
    public interface ILongOperation
    {
        event LongOperationProgressUpdate progress;

        event LongOperationExecutionResult result;

        LongOperationResult operationStatus { get; }

        LongOperationAbortResult abort();
    }

    /// <summary>
    /// A long operation whose caller waits for it to end.
    /// </summary>
    public interface ISynchLongOperation
    {
        LongOperationAbortResult abort();
    }

    /// <summary>
    /// The listeners of a request queued on an AsynchEngine: progress while it runs, outcome at
    /// its end.
    /// </summary>
    public interface ILongOperationObserver
    {
        LongOperationProgressUpdate progressListener { get; }

        AsynchRequestEvent resultListener { get; }
    }
}
