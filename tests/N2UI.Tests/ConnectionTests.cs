/*
 * Checks on the shared running program that the bus port is listed among the installed interfaces,
 * and that connecting and scanning addresses 1 to 3 lists the three devices. The list must also
 * come back after the connection is closed and opened again.
 */
using System.Collections.Generic;
using System.Linq;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class ConnectionTests
    {
        private readonly N2Program _app;

        public ConnectionTests(N2Program app)
        {
            _app = app;
        }

        [Fact]
        public void StartListsTheStandInPortAmongTheInterfaces()
        {
            // The interface list is read from the main window's private field through reflection.
            List<IN2NetworkInterface> interfaces = _app.Get<List<IN2NetworkInterface>>("_installedInterfaces");
            Assert.Contains(interfaces, i => i.Name == _app.Bus.PortName);
            Assert.True(_app.Main.Visible);
        }

        [Fact]
        public void OpenConnectionScansTheRangeAndListsTheThreeDevices()
        {
            _app.ConnectAndScan();

            IN2Client client = _app.Get<IN2Client>("_client");
            Assert.True(client.CurrentN2NetworkInterface.IsOpened);
            // The addresses are sorted before comparing, so only which devices are listed is
            // checked, not their order.
            Assert.Equal(new[] { "1", "2", "3" }, _app.DeviceItems().Select(i => i.N2Device.N2Address).OrderBy(a => a));
            Assert.IsAssignableFrom<IFxDevice>(_app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device);
        }

        [Fact]
        public void ClosedConnectionOpenedAgainListsTheDevicesAgain()
        {
            _app.ConnectAndScan();
            // CloseConnection clears the scanned flag, so the next ConnectAndScan opens and scans
            // again instead of returning at once.
            _app.CloseConnection();
            Assert.Empty(_app.DeviceItems());

            _app.ConnectAndScan();
            Assert.Equal(new[] { "1", "2", "3" }, _app.DeviceItems().Select(i => i.N2Device.N2Address).OrderBy(a => a));
        }
    }
}
