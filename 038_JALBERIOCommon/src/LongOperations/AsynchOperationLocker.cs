using System;
using System.Threading;

namespace JALBERIO.Common
{
    /// <summary>
    /// Turns an asynchronous long operation into a blocking one: run starts it through
    /// asynchLongMethod and waits for the operation's result event, for MaxExecutionTime at most.
    /// </summary>
    public abstract class AsynchOperationLocker : ISynchLongOperation
    {
        private const int WAIT_SLICE_MS = 50;

        private ILongOperation _operation;
        private ManualResetEvent _completed = new ManualResetEvent(false);
        private LongOperationResult _result;
        private object _resultData;
        private volatile bool _bRunning;
        private volatile bool _bAborted;
        private int _maxExecutionTime = Timeout.Infinite;
        private bool _bFireDoEvents;

        protected AsynchOperationLocker(ILongOperation operation)
        {
            _operation = operation;
        }

        /// <summary>
        /// Milliseconds run waits for the outcome; Timeout.Infinite waits for ever.
        /// </summary>
        public int MaxExecutionTime
        {
            get { return _maxExecutionTime; }
            set { _maxExecutionTime = value; }
        }

        /// <summary>
        /// When set, the waiting thread keeps processing its window messages.
        /// </summary>
        public bool FireDoEvents
        {
            get { return _bFireDoEvents; }
            set { _bFireDoEvents = value; }
        }

        /// <summary>
        /// Starts the operation; it returns IN_PROGRESS when it has started, anything else when it
        /// could not start.
        /// </summary>
        protected abstract LongOperationResult asynchLongMethod();

        public LongOperationResult run()
        {
            object resultData;
            return run(out resultData);
        }

        /// <summary>
        /// Returns the outcome raised by the operation, with its data; ABORTED when abort was
        /// called, FAILED when MaxExecutionTime passed first.
        /// </summary>
        public LongOperationResult run(out object resultData)
        {
            LongOperationExecutionResult handler = new LongOperationExecutionResult(_operation_result);
            resultData = null;
            _completed.Reset();
            _bAborted = false;
            _bRunning = true;
            _operation.result += handler;
            try
            {
                LongOperationResult started = asynchLongMethod();
                // An operation that ended while starting has already raised its result.
                if (started != LongOperationResult.IN_PROGRESS && !_completed.WaitOne(0))
                    return started;

                if (!_waitCompletion())
                    return _bAborted ? LongOperationResult.ABORTED : LongOperationResult.FAILED;

                resultData = _resultData;
                return _result;
            }
            finally
            {
                _operation.result -= handler;
                _bRunning = false;
            }
        }

        /// <summary>
        /// Stops the wait of the run in progress; the operation itself is left to its owner.
        /// </summary>
        public LongOperationAbortResult abort()
        {
            if (!_bRunning)
                return LongOperationAbortResult.operationDone;
            _bAborted = true;
            return LongOperationAbortResult.Aborted;
        }

        private bool _waitCompletion()
        {
            DateTime start = DateTime.Now;
            while (!_completed.WaitOne(WAIT_SLICE_MS))
            {
                if (_bAborted)
                    return false;
                if (_maxExecutionTime != Timeout.Infinite && (DateTime.Now - start).TotalMilliseconds > _maxExecutionTime)
                    return false;
                if (_bFireDoEvents)
                    System.Windows.Forms.Application.DoEvents();
            }
            return true;
        }

        private void _operation_result(object sender, LongOperationResult operationResult, object resultData)
        {
            _result = operationResult;
            _resultData = resultData;
            _completed.Set();
        }
    }
}
