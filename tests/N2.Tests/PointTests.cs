using System.Collections.Generic;
using System.IO;
using System.Linq;
using JALBERIO.FXCommProN2.Client;
using Xunit;

namespace N2.Tests
{
    public class PointTests
    {
        /// <summary>
        /// Runs one point operation and waits for the worker's result of it.
        /// </summary>
        private static void Run(N2Network net, ProcedureType type, System.Action operation)
        {
            // Counting results of this type before the call keeps an earlier result of the same
            // type from satisfying the wait.
            int before = net.Results.Count(r => r.ProcedureType == type);
            operation();
            Assert.True(net.WaitFor(() => net.Results.Count(r => r.ProcedureType == type) > before, 10));
            Assert.True(ProcedureResult.Success == net.Results.Last(r => r.ProcedureType == type).Result, type + ": " + net.Results.Last(r => r.ProcedureType == type).Message + " " + string.Join(" | ", net.Requests().Where(q => !q.StartsWith(">0183") && !q.StartsWith(">0109"))));
        }

        private static ICommProN2Point ExplorePoint(N2Network net, string shortName)
        {
            net.Open();
            net.Client.AddDevice(1, net.Port);
            Assert.True(net.WaitFor(() => net.Added.Count == 1, 20));
            IN2Device fx = net.Added[0];
            string prn = Path.Combine(Path.GetDirectoryName(typeof(PointTests).Assembly.Location), "Data", "Samples", "FX15.PRN");
            Assert.True(fx.ExploreProfile(prn));
            // First throws InvalidOperationException when no point in the profile has the short
            // name.
            return fx.N2Profile.Regions.SelectMany(r => r.N2Points).First(p => p.ShortName == shortName);
        }

        [Fact]
        public void PrnListingIsReadFromTheGivenFile()
        {
            string prn = Path.Combine(Path.GetDirectoryName(typeof(PointTests).Assembly.Location), "Data", "Samples", "FX15.PRN");
            Assert.Contains(new PRNParser(prn).GetPRNProfile4CommPro().Regions.SelectMany(r => r.N2Points), p => p.ShortName == "OSPPLYTM");
        }

        [Fact]
        public void PointWrittenIsReadBackThenOverriddenAndReleased()
        {
            using (N2Network net = new N2Network())
            {
                ICommProN2Point supply = ExplorePoint(net, "OSPPLYTM");
                List<ICommProN2Point> points = new List<ICommProN2Point> { supply };

                Run(net, ProcedureType.PointRead, () => net.Client.ReadN2Point(points));
                Assert.Equal("16", supply.Value.ToString());

                Run(net, ProcedureType.PointWrite, () => net.Client.WriteN2Point(points, supply.Type.CreateValue(23.5)));
                // The written 23.5 must appear in the model as the same float at point 1 of region
                // 5.
                Assert.Equal(N2Bus.N2BusModel.Float(23.5f), net.Model.Devices[1].GetPoint(5, 1).Value);
                // Setting 24 in the model directly means the next read can only pass if it really
                // reads the bus.
                net.Model.Devices[1].GetPoint(5, 1).Value = N2Bus.N2BusModel.Float(24.0f);
                Run(net, ProcedureType.PointRead, () => net.Client.ReadN2Point(points));
                Assert.Equal("24", supply.Value.ToString());

                Run(net, ProcedureType.PointOverride, () => net.Client.OverrideN2Point(points, supply.Type.CreateValue(30.0)));
                Run(net, ProcedureType.PointRead, () => net.Client.ReadN2Point(points));
                Assert.Equal("30", supply.Value.ToString());
                Assert.True(supply.IsOverridden);

                Run(net, ProcedureType.PointRelease, () => net.Client.ReleaseN2Point(points));
                Run(net, ProcedureType.PointRead, () => net.Client.ReadN2Point(points));
                // After the release, the read returns 24 again, the value the model held before
                // the 30.0 override.
                Assert.Equal("24", supply.Value.ToString());
            }
        }
    }
}
