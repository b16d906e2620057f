/*
 * Runs the simulator Dispatcher on the FX15 device built from the XML database beside the tests.
 * The calls go in this order: InitApplication, LoadApplication, SetStartTime, then Execute. The
 * tests check the clock ticks the dispatcher raises, its run and stop states, a Dispose while
 * running, and the refusal of an empty application. Waits for ticks and states go through WaitFor,
 * because these arrive after Execute returns.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using FXSimulatorEngine;
using JALBERIO.Common;
using JALBERIO.FX;
using JALBERIO.FX.Devices;
using Xunit;

namespace Simulator.Tests
{
    /// <summary>
    /// The dispatcher as the simulator window drives it (InitApplication, LoadApplication, SetStartTime,
    /// Execute), over the stand-in of the native core.
    /// </summary>
    public class DispatcherTests
    {
        private static Device Fx15()
        {
            string data = Path.Combine(Path.GetDirectoryName(typeof(DispatcherTests).Assembly.Location), "Data");
            DBConnections db = DBConnections.CreateInstance(data);
            return new XmlDeviceBuilder(db.DevicesPath).Build("FX15", "V2_0");
        }

        /// <summary>
        /// Polls up to 200 times at 25 ms, about 5 s in all, then checks the condition once more. A
        /// condition met during the final sleep still counts.
        /// </summary>
        private static bool WaitFor(Func<bool> condition)
        {
            for (int i = 0; i < 200 && !condition(); i++)
                Thread.Sleep(25);
            return condition();
        }

        [Fact]
        public void RunMovesTheControllerClockOnFromTheStartTimeAndStopHaltsIt()
        {
            Dispatcher dispatcher = new Dispatcher();
            try
            {
                List<DateTime> ticks = new List<DateTime>();
                // The list is locked because ticks are added while the test thread reads its
                // count.
                dispatcher.CoreDeviceClockTick += delegate(DateTime dt, int idx) { lock (ticks) ticks.Add(dt); };
                Assert.Equal(0, dispatcher.InitApplication(Fx15(), false));
                // With a 50 ms time slice, the first tick is expected at start + 50 ms. The last
                // tick seen must be at least 150 ms past the start.
                dispatcher.TimeSlice = 50;
                Assert.Equal(eErrorCode.ERR_NO, dispatcher.LoadApplication("0A1F2B3C", 0));
                DateTime start = new DateTime(2026, 1, 5, 8, 0, 0);
                dispatcher.SetStartTime(start);

                dispatcher.Execute(eCommand.SimRun);
                Assert.True(WaitFor(delegate { lock (ticks) return ticks.Count >= 4; }));
                Assert.Equal(eDispState.SimRun, dispatcher.SimStatus);
                dispatcher.Execute(eCommand.SimStop);
                Assert.True(WaitFor(delegate { return dispatcher.SimStatus == eDispState.SimStop; }));

                DateTime[] seen;
                // Copied under the lock, since ticks may still arrive while the dispatcher stops.
                lock (ticks) seen = ticks.ToArray();
                Assert.Equal(start.AddMilliseconds(50), seen[0]);
                Assert.True(seen[seen.Length - 1] >= start.AddMilliseconds(150));
                for (int i = 1; i < seen.Length; i++)
                    Assert.True(seen[i] >= seen[i - 1]);
            }
            finally
            {
                dispatcher.Dispose();
            }
        }

        [Fact]
        public void DisposeWhileRunningEndsTheControllerAndReturns()
        {
            Dispatcher dispatcher = new Dispatcher();
            int ticks = 0;
            dispatcher.CoreDeviceClockTick += delegate(DateTime dt, int idx) { Interlocked.Increment(ref ticks); };
            dispatcher.InitApplication(Fx15(), false);
            dispatcher.TimeSlice = 50;
            dispatcher.LoadApplication("0A1F2B3C", 0);
            dispatcher.Execute(eCommand.SimRun);
            Assert.True(WaitFor(delegate { return ticks >= 2; }));

            // Dispose runs on a background thread, so a Dispose that never returns cannot keep the
            // test process alive. Join waits up to 5 s for it.
            Thread disposing = new Thread(dispatcher.Dispose);
            disposing.IsBackground = true;
            disposing.Start();

            Assert.True(disposing.Join(5000));
        }

        [Fact]
        public void AnEmptyApplicationIsRefusedWithTheFormatMessage()
        {
            Dispatcher dispatcher = new Dispatcher();
            try
            {
                dispatcher.InitApplication(Fx15(), true);

                // An empty application string is refused with ERR_APP_FORMAT and leaves the
                // dispatcher stopped.
                eErrorCode result = dispatcher.LoadApplication("", 0);

                Assert.Equal(eErrorCode.ERR_APP_FORMAT, result);
                Assert.Equal("Wrong Application Format", dispatcher.LoadingErrorMsg(result));
                Assert.Equal(eDispState.SimStop, dispatcher.SimStatus);
            }
            finally
            {
                dispatcher.Dispose();
            }
        }
    }
}
