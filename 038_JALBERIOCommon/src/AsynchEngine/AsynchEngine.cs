using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;

namespace JALBERIO.Common.AsynchEngine
{
    /// <summary>
    /// Service run by the engine; args is the parameter list the request was queued with.
    /// </summary>
    public delegate object GenericActionPar(params object[] args);

    /// <summary>
    /// Service run by the engine without parameters.
    /// </summary>
    public delegate object GenericActionNoPar();

    /// <summary>
    /// Raised on the engine thread when a queued request ends. SUCCESS: eventParameters is what the
    /// service returned. FAILED: eventParameters is the exception the service threw. ABORTED: the
    /// request was cancelled before it ran.
    /// </summary>
    public delegate void AsynchRequestEvent(object sender, long requestID, LongOperationResult opResult, object eventParameters);

    /// <summary>
    /// One worker thread that runs the requests of its clients one at a time, in the order they
    /// were queued. A request is a delegate with its argument list; the caller either waits for
    /// its return value or gets it through an AsynchRequestEvent.
    /// </summary>
    public class AsynchEngine
    {
        private class Request
        {
            public long ID;
            public Delegate Action;
            public object[] Args;
            public AsynchRequestEvent ResultListener;
            // Set only for a caller waiting in EnqueueRequestAndWait.
            public ManualResetEvent Completed;
            public LongOperationResult Result;
            public object ResultData;
        }

        private const int WAIT_SLICE_MS = 50;

        private readonly string _name;
        private readonly List<Request> _queue = new List<Request>();
        private Thread _worker;
        private bool _bStopping;
        private int _lastClientID;
        private long _lastRequestID;

        public AsynchEngine(string name)
        {
            _name = name;
        }

        public void Start()
        {
            lock (_queue)
            {
                if (_worker != null) return;
                _bStopping = false;
                _worker = new Thread(new ThreadStart(_workerLoop));
                _worker.Name = _name;
                _worker.IsBackground = true;
                _worker.Start();
            }
        }

        /// <summary>
        /// Lets the running request end, then stops the worker. Requests still queued end as
        /// ABORTED.
        /// </summary>
        public void Stop()
        {
            Thread worker;
            List<Request> pending;
            lock (_queue)
            {
                worker = _worker;
                if (worker == null) return;
                _bStopping = true;
                _worker = null;
                pending = new List<Request>(_queue);
                _queue.Clear();
                Monitor.PulseAll(_queue);
            }
            if (worker != Thread.CurrentThread)
                worker.Join();
            foreach (Request request in pending)
                _complete(request, LongOperationResult.ABORTED, null);
        }

        /// <summary>
        /// Every client queues its requests under its own ID.
        /// </summary>
        public int CreateClientID()
        {
            return Interlocked.Increment(ref _lastClientID);
        }

        /// <summary>
        /// Queues the request and returns its ID at once; resultListener is raised when it ends.
        /// Requests of every client and enqueueing mode run in the order they were queued.
        /// </summary>
        public long EnqueueRequest(int clientID, int enqueueingMode, Delegate action, object[] args, AsynchRequestEvent resultListener)
        {
            Request request = _createRequest(action, args);
            request.ResultListener = resultListener;
            _enqueue(request);
            return request.ID;
        }

        /// <summary>
        /// Queues the request and waits for it; returns what the service returned, and throws what
        /// it threw. Called from a service on the engine thread, the request runs at once; called
        /// from a thread that runs a message loop, the messages are handled while it waits.
        /// </summary>
        public object EnqueueRequestAndWait(int clientID, int enqueueingMode, Delegate action, object[] args)
        {
            Request request = _createRequest(action, args);
            if (Thread.CurrentThread == _worker)
            {
                _execute(request);
            }
            else
            {
                request.Completed = new ManualResetEvent(false);
                _enqueue(request);
                // A window's thread keeps handling its messages while it waits (the engine may be
                // busy with a long request, a scan, that the user aborts from a window).
                if (System.Windows.Forms.Application.MessageLoop)
                    while (!request.Completed.WaitOne(WAIT_SLICE_MS))
                        System.Windows.Forms.Application.DoEvents();
                else
                    request.Completed.WaitOne();
                request.Completed.Close();
            }

            switch (request.Result)
            {
                case LongOperationResult.SUCCESS:
                    return request.ResultData;
                case LongOperationResult.FAILED:
                    ExceptionDispatchInfo.Capture((Exception)request.ResultData).Throw();
                    return null;
                default:
                    throw new OperationCanceledException("Request " + request.ID + " aborted by engine " + _name);
            }
        }

        /// <summary>
        /// Removes a request that has not started yet; its listener gets ABORTED. Returns the number
        /// of requests removed: 0 when it is running, has ended or is unknown.
        /// </summary>
        public int CancelRequest(long requestID)
        {
            Request cancelled = null;
            lock (_queue)
            {
                int index = _queue.FindIndex(delegate(Request r) { return r.ID == requestID; });
                if (index >= 0)
                {
                    cancelled = _queue[index];
                    _queue.RemoveAt(index);
                }
            }
            if (cancelled == null) return 0;
            _complete(cancelled, LongOperationResult.ABORTED, null);
            return 1;
        }

        private Request _createRequest(Delegate action, object[] args)
        {
            Request request = new Request();
            request.ID = Interlocked.Increment(ref _lastRequestID);
            request.Action = action;
            request.Args = args;
            return request;
        }

        private void _enqueue(Request request)
        {
            lock (_queue)
            {
                if (_worker == null)
                    throw new InvalidOperationException("AsynchEngine " + _name + " is not running");
                _queue.Add(request);
                Monitor.Pulse(_queue);
            }
        }

        private void _workerLoop()
        {
            while (true)
            {
                Request request;
                lock (_queue)
                {
                    while (_queue.Count == 0 && !_bStopping)
                        Monitor.Wait(_queue);
                    if (_bStopping) return;
                    request = _queue[0];
                    _queue.RemoveAt(0);
                }
                _execute(request);
            }
        }

        private void _execute(Request request)
        {
            LongOperationResult result;
            object resultData;
            try
            {
                // The argument list is spread over the delegate's parameters: a one-element list
                // holding an array hands that array to a params service.
                resultData = request.Action.DynamicInvoke(request.Args);
                result = LongOperationResult.SUCCESS;
            }
            catch (TargetInvocationException exc)
            {
                resultData = exc.InnerException;
                result = LongOperationResult.FAILED;
            }
            catch (Exception exc)
            {
                resultData = exc;
                result = LongOperationResult.FAILED;
            }
            _complete(request, result, resultData);
        }

        private void _complete(Request request, LongOperationResult result, object resultData)
        {
            request.Result = result;
            request.ResultData = resultData;
            if (request.Completed != null)
            {
                request.Completed.Set();
            }
            else if (request.ResultListener != null)
            {
                try
                {
                    request.ResultListener(this, request.ID, result, resultData);
                }
                catch (Exception exc)
                {
                    // A failing listener must not stop the engine thread.
                    System.Diagnostics.Trace.WriteLine("AsynchEngine " + _name + ": result listener failed: " + exc.Message);
                }
            }
        }
    }
}
