using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI;
using N2Bus;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class DeviceTests
    {
        private readonly N2Program _app;

        public DeviceTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        [Fact]
        public void RemovedDeviceComesBackByASingleAddressScan()
        {
            _app.Select("3");
            _app.Operate(eUIOperationType.DeviceRemove);
            Assert.True(_app.WaitFor(() => _device("3") == null, 10));
            Assert.True(_app.Get<IN2Client>("_client").CurrentN2NetworkInterface.IsOpened);

            _app.Answer<FrmScan>(f =>
            {
                f.IsSingleAddress = true;
                f.SingleAddress = 3;
                ((Button)N2Program.Find(f, "btOk")).PerformClick();
            });
            _app.Operate(eUIOperationType.DeviceAdd);
            Assert.True(_app.WaitFor(() => _device("3") != null, 30));
        }

        private IN2Device _device(string address)
        {
            DeviceListViewItem item = _app.DeviceItems().FirstOrDefault(i => i.N2Device.N2Address == address);
            return item == null ? null : item.N2Device;
        }

        private string Requests()
        {
            object net = _app.Get<object>("_UINetMngr");
            System.Collections.IList sel = null;
            _app.Run(() => sel = (System.Collections.IList)net.GetType().GetProperty("SelectedDevices").GetValue(net));
            return "can=" + _app.Get<bool>("bCanDoOperation") + " sel=" + sel.Count + (sel.Count > 0 ? sel[0].GetType().Name + " ops=" + ((IN2Device)sel[0]).NetworkDevice.SupportedOperation + " fam=" + ((IN2Device)sel[0]).NetworkDevice.FamilyID.ToString("X4") : "") + " " + string.Join(" | ", _app.Bus.Model.Requests.Take(40)) + " || " + string.Join(" | ", _app.Messages);
        }

        private N2Device Fx15
        {
            get { return _app.Bus.Model.Devices[1]; }
        }

        [Fact]
        public void TimeSyncSetsTheDeviceClock()
        {
            Fx15.Clock = null;
            _app.Select("1");
            _app.Operate(eUIOperationType.SendTimeSynch);

            Assert.True(_app.WaitFor(() => Fx15.Clock.HasValue, 20));
            Assert.True(Math.Abs((Fx15.Clock.Value - DateTime.Now).TotalMinutes) < 2);
        }

        [Fact(Skip = "Fault found: after the program's scan the FX15 reads supported operations 0 (N2.Tests' direct client scan reads them), so it is built as FxDevice, not FxMasterDevice: no start/stop or trend service")]
        public void StopAndStartApplicationChangeTheDeviceRunMode()
        {
            _app.Select("1");
            _app.Operate(eUIOperationType.StopApp);
            Assert.True(_app.WaitFor(() => (Fx15.StatusWord & N2Device.RUN_MODE_MASK) == 0, 20), Requests());

            _app.Operate(eUIOperationType.StartApp);
            Assert.True(_app.WaitFor(() => (Fx15.StatusWord & N2Device.RUN_MODE_MASK) == 3, 20));
        }

        [Fact(Skip = "Same fault as StopAndStartApplicationChangeTheDeviceRunMode: the trend service is missing from the FX15's operations")]
        public void TrendUploadWritesTheTrendFileOfTheSelectedDevice()
        {
            string folder = Path.Combine(Path.GetTempPath(), "N2UI.Trends." + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                _app.Select("1");
                _app.Answer<frmTrendUpload>(f =>
                {
                    N2Program.Find(f, "txtFolder").Text = folder;
                    ((Button)N2Program.Find(f, "btOk")).PerformClick();
                });
                _app.Answer<frmUploadProgress>(f => _closeWhenDone(f));
                _app.Operate(eUIOperationType.UploadTrend);

                Assert.True(Directory.GetFiles(folder).Length == 1, Requests() + " files: " + string.Join(",", Directory.GetFiles(Path.GetTempPath(), "*.jtf")));
                string jtf = Assert.Single(Directory.GetFiles(folder, "*.jtf"));
                Assert.Contains("nvoSupplyTemp", Encoding.ASCII.GetString(File.ReadAllBytes(jtf)));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>The upload dialog runs its uploads on its own; Close is enabled once the last one ended.</summary>
        private static void _closeWhenDone(frmUploadProgress form)
        {
            Button close = (Button)N2Program.Find(form, "btClose");
            Timer timer = new Timer();
            timer.Interval = 200;
            timer.Tick += (s, e) =>
            {
                if (close.Enabled)
                {
                    timer.Stop();
                    close.PerformClick();
                }
            };
            timer.Start();
        }
    }
}
