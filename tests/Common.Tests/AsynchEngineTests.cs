/*
 * Tests AsynchEngine, which runs queued requests on its own named worker thread. Each test starts
 * the engine, takes a client ID and enqueues delegates with their arguments and an optional
 * completion callback. It stops the engine in a finally block. The first test checks the thread,
 * the request ID and the result passed to the callback, and the blocking EnqueueRequestAndWait
 * path. The second holds the worker busy so that a later request stays queued, cancels it and
 * checks that it never runs.
 */
using System;
using System.Threading;
using JALBERIO.Common;
using JALBERIO.Common.AsynchEngine;
using Xunit;

namespace Common.Tests
{
    public class AsynchEngineTests
    {
        private static object[] Pars(params object[] parList)
        {
            // The clients pass their arguments wrapped as one element (EngineBasedLoomClient).
            return new object[] { parList };
        }

        [Fact]
        public void QueuedRequestRunsOnTheEngineThreadAndRaisesItsResult()
        {
            // The name given here is what the service reads as Thread.CurrentThread.Name.
            AsynchEngine engine = new AsynchEngine("test engine");
            engine.Start();
            try
            {
                // Every enqueue below is tagged with this client ID.
                int client = engine.CreateClientID();
                ManualResetEvent done = new ManualResetEvent(false);
                string serviceThread = null;
                long raisedID = -1;
                LongOperationResult raisedResult = LongOperationResult.unknown;
                object raisedData = null;

                // The returned ID is what the callback must report. Pars(2, 3) wraps the arguments
                // as one element, the service receives (2, 3), and its sum 5 comes back as
                // eventParameters.
                long id = engine.EnqueueRequest(client, 0, new GenericActionPar(delegate(object[] args)
                {
                    serviceThread = Thread.CurrentThread.Name;
                    return (int)args[0] + (int)args[1];
                }), Pars(2, 3), delegate(object sender, long requestID, LongOperationResult opResult, object eventParameters)
                {
                    raisedID = requestID;
                    raisedResult = opResult;
                    raisedData = eventParameters;
                    done.Set();
                });

                // The callback fires on the engine thread, so the test waits on the event before
                // reading the captured values.
                Assert.True(done.WaitOne(5000));
                Assert.Equal("test engine", serviceThread);
                Assert.Equal(id, raisedID);
                Assert.Equal(LongOperationResult.SUCCESS, raisedResult);
                Assert.Equal(5, raisedData);

                // A waiting caller gets the return value, or the exception the service threw.
                Assert.Equal("up", engine.EnqueueRequestAndWait(client, 0, new GenericActionNoPar(delegate() { return "up"; }), null));
                // The service's InvalidOperationException reaches the waiting caller with its
                // original type.
                Assert.Throws<InvalidOperationException>(() => engine.EnqueueRequestAndWait(client, 0,
                    new GenericActionPar(delegate(object[] args) { throw new InvalidOperationException("device not reachable"); }), Pars(null)));
            }
            finally
            {
                engine.Stop();
            }
        }

        [Fact]
        public void CancelledRequestNeverRunsAndEndsAsAborted()
        {
            AsynchEngine engine = new AsynchEngine("cancel engine");
            engine.Start();
            // Created outside the try so the finally block can set it and free the worker even
            // when an assertion fails.
            ManualResetEvent release = new ManualResetEvent(false);
            try
            {
                int client = engine.CreateClientID();
                // The first request holds the worker, so the second one is still queued.
                engine.EnqueueRequest(client, 0, new GenericActionNoPar(delegate() { release.WaitOne(5000); return null; }), null, null);
                bool ran = false;
                LongOperationResult raised = LongOperationResult.unknown;
                long queued = engine.EnqueueRequest(client, 0, new GenericActionNoPar(delegate() { ran = true; return null; }), null,
                    delegate(object sender, long requestID, LongOperationResult opResult, object eventParameters) { raised = opResult; });

                // The first cancel returns 1, and the callback has already been raised with
                // ABORTED when CancelRequest returns.
                Assert.Equal(1, engine.CancelRequest(queued));
                Assert.Equal(LongOperationResult.ABORTED, raised);
                // A second cancel of the same ID finds nothing and returns 0.
                Assert.Equal(0, engine.CancelRequest(queued));

                release.Set();
                // This request acts as a barrier: the test relies on the queue being served in
                // order, so once it returns, the cancelled request would have run if it had stayed
                // queued.
                engine.EnqueueRequestAndWait(client, 0, new GenericActionNoPar(delegate() { return null; }), null);
                Assert.False(ran);
            }
            finally
            {
                release.Set();
                engine.Stop();
            }
        }
    }
}
