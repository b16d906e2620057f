using System.Collections.Generic;
using System.IO;
using System.Linq;
using JALBERIO.FXCommProN2.Client;
using Xunit;

namespace N2.Tests
{
    public class ErrorTests
    {
        [Fact]
        public void ScanOfAddressesWhereNobodyAnswersAddsNoDevice()
        {
            using (N2Network net = new N2Network())
            {
                net.Open();
                net.Client.AddDevice(5, 7, net.Port);
                Assert.True(net.WaitFor(() => net.Results.Any(r => r.ProcedureType == ProcedureType.Scan), 20));
                Assert.Empty(net.Client.Devices);
                // Requests() is a copy taken under the model's lock, so it can be searched while
                // the bus thread keeps adding.
                Assert.Equal(3, net.Requests().Count(r => r.Length == 7 && r[3] == 'F'));
            }
        }

        [Fact]
        public void PointTheDeviceRefusesIsReportedAsFailedRead()
        {
            using (N2Network net = new N2Network())
            {
                net.Open();
                net.Client.AddDevice(1, net.Port);
                Assert.True(net.WaitFor(() => net.Added.Count == 1, 20));
                string prn = Path.Combine(Path.GetDirectoryName(typeof(ErrorTests).Assembly.Location), "Data", "Samples", "FX15.PRN");
                Assert.True(net.Added[0].ExploreProfile(prn));
                ICommProN2Point setpoint = net.Added[0].N2Profile.Regions.SelectMany(r => r.N2Points).First(p => p.ShortName == "PSTPoint");
                List<ICommProN2Point> points = new List<ICommProN2Point> { setpoint };
                net.Client.ReadN2Point(points);
                Assert.True(net.WaitFor(() => net.Results.Count(r => r.ProcedureType == ProcedureType.PointRead) == 1, 20));
                Assert.True(setpoint.IsValueValid);

                // The controller's application has lost the point: it answers with a nack.
                net.Model.Devices[1].Points.Remove(5 * 256 + 3);
                net.Client.ReadN2Point(points);
                Assert.True(net.WaitFor(() => net.Results.Count(r => r.ProcedureType == ProcedureType.PointRead) == 2, 20));
                // The second read must end in a result other than Success, and the earlier valid
                // value must be marked invalid.
                Assert.NotEqual(ProcedureResult.Success, net.Results.Last(r => r.ProcedureType == ProcedureType.PointRead).Result);
                Assert.False(setpoint.IsValueValid);
                Assert.Contains(net.Requests(), r => r.StartsWith(">011503"));
            }
        }
    }
}
