using System;
using System.Threading;

namespace JALBERIO.Common
{
    /// <summary>
    /// A long operation that blocks until it ends and returns its outcome.
    /// </summary>
    public delegate LongOperationResult LongOperation(LongOperationProgressUpdate progrListener);

    /// <summary>
    /// A long operation taking arguments; it returns its outcome and the data it produced.
    /// </summary>
    public delegate LongOperationWithArgsResult LongOperationWithArgs(LongOperationProgressUpdate progrListener, params object[] opArgs);

    public struct LongOperationWithArgsResult
    {
        public LongOperationResult opStatus;
        public object opResult;
    }

    /// <summary>
    /// Runs a blocking long operation in the chosen execution mode. The operation reports its
    /// progress to the progress event; the outcome goes to the result event unless the mode is
    /// None.
    /// </summary>
    public class LongBlockingOperationHelper
    {
        private LongOperationExecutionMode _executionMode;

        public event LongOperationProgressUpdate progress;
        public event LongOperationExecutionResult result;

        public LongBlockingOperationHelper(LongOperationExecutionMode executionMode)
        {
            _executionMode = executionMode;
        }

        /// <summary>
        /// The mode applies to the next execute.
        /// </summary>
        public void setFiringMode(LongOperationExecutionMode executionMode)
        {
            _executionMode = executionMode;
        }

        public LongOperationResult execute(LongOperation operation)
        {
            return _execute(delegate(LongOperationProgressUpdate progrListener, object[] opArgs)
            {
                LongOperationWithArgsResult res;
                res.opStatus = operation(progrListener);
                res.opResult = null;
                return res;
            }, null);
        }

        public LongOperationResult execute(LongOperationWithArgs operation, params object[] opArgs)
        {
            return _execute(operation, opArgs);
        }

        private LongOperationResult _execute(LongOperationWithArgs operation, object[] opArgs)
        {
            LongOperationExecutionMode executionMode = _executionMode;
            if (executionMode == LongOperationExecutionMode.AsynchronousOnNewThread)
            {
                Thread worker = new Thread(delegate()
                {
                    LongOperationWithArgsResult res;
                    try
                    {
                        res = operation(new LongOperationProgressUpdate(_onProgress), opArgs);
                    }
                    catch (Exception exc)
                    {
                        // Nobody waits on this thread: the exception becomes the outcome.
                        res.opStatus = LongOperationResult.FAILED;
                        res.opResult = exc;
                    }
                    _fireResult(res);
                });
                worker.IsBackground = true;
                worker.Start();
                return LongOperationResult.IN_PROGRESS;
            }

            LongOperationWithArgsResult opRes = operation(new LongOperationProgressUpdate(_onProgress), opArgs);
            if (executionMode == LongOperationExecutionMode.NotifyResultAsEvent)
                _fireResult(opRes);
            return opRes.opStatus;
        }

        private int _onProgress(object sender, LongOperationProgressEventArgs progressDetails)
        {
            LongOperationProgressUpdate listeners = progress;
            if (listeners != null)
                return listeners(sender, progressDetails);
            return 0;
        }

        private void _fireResult(LongOperationWithArgsResult res)
        {
            LongOperationExecutionResult listeners = result;
            if (listeners != null)
                listeners(this, res.opStatus, res.opResult);
        }
    }
}
