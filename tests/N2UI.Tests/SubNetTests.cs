using System;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class SubNetTests
    {
        private readonly N2Program _app;

        public SubNetTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        [Fact]
        public void SubNetOpenedByTheWizardListsItsDeviceWhichIsDetachedAttachedAndClosed()
        {
            // The FX15 at 1 reaches an FX controller at 10 on its sub-net.
            N2Bus.N2Device master = _app.Bus.Model.Devices[1];
            Action<frmPassthruWizard> wizard = f =>
            {
                Button next = (Button)N2Program.Find(f, "btNext");
                next.PerformClick();
                Timer timer = new Timer();
                timer.Interval = 200;
                timer.Tick += (s, e) =>
                {
                    // Enabled again once the sub-net is open and its devices listed: Finish adds them.
                    if (next.Enabled)
                    {
                        timer.Stop();
                        next.PerformClick();
                    }
                };
                timer.Start();
            };
            _app.Answer(wizard);
            _app.DeviceMenu("1", eKeyDeviceOperation.KEY_SUBNET_OPEN.ToString());
            Assert.True(_app.WaitFor(() => _app.Items("_lvSubnetView").Any(i => i.N2Device.N2Address == "10"), 60));
            Assert.True(master.PassThrough);

            IN2Device slave = _app.Items("_lvSubnetView").First(i => i.N2Device.N2Address == "10").N2Device;
            _app.DeviceMenu("10", eKeyDeviceOperation.KEY_SUBNET_DETACH_DEVICE.ToString());
            Assert.True(_app.WaitFor(() => (master.SubNetFlags[10] & 0x80) == 0 && !slave.IsAttached, 60));
            // Every listed device is polled: once the stand-in has answered a poll of the detached controller
            // (through its master), Attach is offered and attaches it at once; clicked, it shows Attached Yes.
            int detached = _app.Bus.Model.Requests.Count;
            Assert.True(_app.WaitFor(() => { lock (_app.Bus.Model) return _app.Bus.Model.Requests.Skip(detached).Any(r => r.StartsWith(">0A09")); }, 60));
            _app.DeviceMenu("10", eKeyDeviceOperation.KEY_SUBNET_ATTACH_DEVICE.ToString());
            Assert.True(_app.WaitFor(() => (master.SubNetFlags[10] & 0x80) != 0 && slave.IsAttached, 20));
            _app.ClickItem("_lvSubnetView", null);
            _app.ClickItem("_lvSubnetView", "10");
            ListView details = N2Program.Get<ListView>(_app.Get<object>("_UIDetailsMngr"), "_lvDetailsView");
            Func<string, string> detail = row => details.Items.Cast<ListViewItem>().Where(i => i.Text == row).Select(i => i.SubItems[1].Text).FirstOrDefault();
            Assert.True(_app.WaitFor(() => detail("N2 address") == "10" && detail("Attached") == "Yes", 20));

            // The controller reports its pass-through in its status: the master's menu offers to close the sub-net.
            IFxMasterDevice fx = (IFxMasterDevice)_app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device;
            Assert.True(_app.WaitFor(() => fx.IsPassThroughEnabled, 60));
            _app.DeviceMenu("1", eKeyDeviceOperation.KEY_SUBNET_CLOSE.ToString());
            Assert.True(_app.WaitFor(() => !master.PassThrough, 60));
            Assert.True(_app.WaitFor(() => !_app.Items("_lvSubnetView").Any(i => i.N2Device.N2Address == "10"), 60));

            // Opened again, the sub-net lists its device again; closed, it is emptied again.
            Assert.True(_app.WaitFor(() => !fx.IsPassThroughEnabled, 60));
            _app.Answer(wizard);
            _app.DeviceMenu("1", eKeyDeviceOperation.KEY_SUBNET_OPEN.ToString());
            Assert.True(_app.WaitFor(() => _app.Items("_lvSubnetView").Any(i => i.N2Device.N2Address == "10") && fx.IsPassThroughEnabled, 60));
            _app.DeviceMenu("1", eKeyDeviceOperation.KEY_SUBNET_CLOSE.ToString());
            Assert.True(_app.WaitFor(() => !master.PassThrough && !_app.Items("_lvSubnetView").Any(), 60));
        }
    }
}
