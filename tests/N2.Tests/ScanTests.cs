using System.Linq;
using JALBERIO.FXCommProN2.Client;
using Xunit;

namespace N2.Tests
{
    public class ScanTests
    {
        [Fact]
        public void ScanFindsTheThreeDevicesOfTheBus()
        {
            using (N2Network net = new N2Network())
            {
                Assert.NotNull(net.Port);
                net.Open();
                net.Client.AddDevice(1, 4, net.Port);
                Assert.True(net.WaitFor(() => net.Added.Count == 3, 30), string.Join("\n", net.Requests()));
                // Sorting by address makes indexes 0, 1 and 2 match the devices at 1, 2 and 3,
                // whatever order they were added in.
                IN2Device[] devices = net.Added.OrderBy(d => d.N2Address).ToArray();
                Assert.IsAssignableFrom<IFxDevice>(devices[0]);
                Assert.Equal("0x0401", ((IFxDevice)devices[0]).FamilyID);
                Assert.Equal("0x0A01", ((IFxDevice)devices[1]).FamilyID);
                Assert.IsAssignableFrom<I3rdPartyDevice>(devices[2]);
            }
        }
    }
}
