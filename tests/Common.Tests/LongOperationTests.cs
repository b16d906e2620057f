/*
 * Tests LongBlockingOperationHelper and AsynchOperationLocker. In mode None the helper runs the
 * operation on the caller's thread and returns its outcome directly. In asynchronous mode it
 * returns IN_PROGRESS and raises the outcome later through its result event. The locker works the
 * other way round: it starts an asynchronous ILongOperation and blocks in run until the operation
 * raises its result, the time limit passes, or abort is called from another thread. FtpOperation
 * is a fake whose result arrives only when Complete is set.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using JALBERIO.Common;
using Xunit;

namespace Common.Tests
{
    public class LongOperationTests
    {
        [Fact]
        public void HelperBlocksInModeNoneAndRaisesTheOutcomeFromItsThreadInAsynchronousMode()
        {
            // In mode None execute blocks and returns the operation's own result, and the result
            // event stays silent.
            LongBlockingOperationHelper helper = new LongBlockingOperationHelper(LongOperationExecutionMode.None);
            List<int> progress = new List<int>();
            helper.progress += delegate(object sender, LongOperationProgressEventArgs e) { progress.Add(e.progress); return 0; };
            bool raised = false;
            helper.result += delegate(object sender, LongOperationResult res, object data) { raised = true; };

            LongOperationResult blocking = helper.execute(new LongOperation(delegate(LongOperationProgressUpdate listener)
            {
                LongOperationProgress step = new LongOperationProgress();
                step.progress = 50;
                // The listener passes the step on to the helper's progress event, so the handler
                // records 50.
                listener(this, step);
                return LongOperationResult.communicationError;
            }));
            Assert.Equal(LongOperationResult.communicationError, blocking);
            Assert.Equal(new[] { 50 }, progress);
            Assert.False(raised);

            ManualResetEvent done = new ManualResetEvent(false);
            LongOperationResult outcome = LongOperationResult.unknown;
            object outcomeData = null;
            // In this mode execute returns IN_PROGRESS, and the outcome and its data come from the
            // result event raised on the new thread.
            LongBlockingOperationHelper asynch = new LongBlockingOperationHelper(LongOperationExecutionMode.AsynchronousOnNewThread);
            asynch.result += delegate(object sender, LongOperationResult res, object data) { outcome = res; outcomeData = data; done.Set(); };
            LongOperationResult started = asynch.execute(new LongOperationWithArgs(delegate(LongOperationProgressUpdate listener, object[] opArgs)
            {
                LongOperationWithArgsResult res;
                res.opStatus = LongOperationResult.SUCCESS;
                res.opResult = "device " + opArgs[0];
                return res;
            }), "0012");
            Assert.Equal(LongOperationResult.IN_PROGRESS, started);
            Assert.True(done.WaitOne(5000));
            Assert.Equal(LongOperationResult.SUCCESS, outcome);
            Assert.Equal("device 0012", outcomeData);
        }

        /// <summary>
        /// With Complete set, Start raises SUCCESS with two bytes from a pool thread about 100 ms
        /// later; otherwise no result is ever raised. Its own abort always rejects.
        /// </summary>
        private class FtpOperation : ILongOperation
        {
            public bool Complete;
            public event LongOperationProgressUpdate progress;
            public event LongOperationExecutionResult result;
            public LongOperationResult operationStatus { get { return LongOperationResult.IN_PROGRESS; } }
            public LongOperationAbortResult abort() { return LongOperationAbortResult.AbortedRejected; }

            public LongOperationResult Start()
            {
                if (Complete)
                {
                    ThreadPool.QueueUserWorkItem(delegate
                    {
                        Thread.Sleep(100);
                        result(this, LongOperationResult.SUCCESS, new byte[] { 1, 2 });
                    });
                }
                return LongOperationResult.IN_PROGRESS;
            }
        }

        /// <summary>
        /// Passes the operation to the base locker and starts it in asynchLongMethod, which the
        /// locker calls from run.
        /// </summary>
        private class FtpReadBlocker : AsynchOperationLocker
        {
            private FtpOperation _operation;
            public FtpReadBlocker(FtpOperation operation) : base(operation) { _operation = operation; }
            protected override LongOperationResult asynchLongMethod() { return _operation.Start(); }
        }

        [Fact]
        public void LockerWaitsForTheResultEventAndStopsWaitingOnAbortOrTimeout()
        {
            FtpReadBlocker read = new FtpReadBlocker(new FtpOperation { Complete = true });
            object data;
            // run blocks until the fake raises its result, and then hands back the bytes it
            // carried.
            Assert.Equal(LongOperationResult.SUCCESS, read.run(out data));
            Assert.Equal(new byte[] { 1, 2 }, (byte[])data);

            FtpReadBlocker never = new FtpReadBlocker(new FtpOperation());
            // No result ever comes, so run gives up at this limit and returns FAILED.
            never.MaxExecutionTime = 200;
            Assert.Equal(LongOperationResult.FAILED, never.run());

            FtpReadBlocker aborted = new FtpReadBlocker(new FtpOperation());
            LongOperationAbortResult abortAnswer = LongOperationAbortResult.FAILED;
            // Abort arrives from a pool thread about 100 ms into run. The locker stops waiting
            // with ABORTED and answers Aborted, even though the fake's own abort rejects.
            ThreadPool.QueueUserWorkItem(delegate { Thread.Sleep(100); abortAnswer = aborted.abort(); });
            Assert.Equal(LongOperationResult.ABORTED, aborted.run());
            Assert.Equal(LongOperationAbortResult.Aborted, abortAnswer);
            // Once run has finished, a further abort reports operationDone.
            Assert.Equal(LongOperationAbortResult.operationDone, aborted.abort());
        }
    }
}
