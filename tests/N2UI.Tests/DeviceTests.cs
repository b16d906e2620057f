/*
 * Runs device operations through the main window of the shared program and checks their effect on
 * the bus model: removing a device and getting it back by a single-address scan typed in as real
 * input, time sync, stopping and starting the application, and uploading trends to a folder. The
 * scan dialog is filled in by sending window messages straight to the controls' WndProc.
 * CloseWhenDone is also used by the application tests to close the upload dialog once it finishes.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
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
            // ConnectAndScan returns at once when the shared program has already scanned, so only
            // the first test in the collection connects.
            _app.ConnectAndScan();
        }

        [Fact]
        public void RemovedDeviceComesBackByASingleAddressScan()
        {
            _app.Select("3");
            _app.Operate(eUIOperationType.DeviceRemove);
            Assert.True(_app.WaitFor(() => _device("3") == null, 10));
            Assert.True(_app.Get<IN2Client>("_client").CurrentN2NetworkInterface.IsOpened);

            // The responder must be queued before Operate, because the scan dialog opens while the
            // operation runs and the timer hands it over.
            _app.Answer<FrmScan>(f =>
            {
                // Single clicked; the address double-clicked, 5 typed, Tab; double-clicked again, 3 typed (the 5
                // corrected); OK clicked: all by their mouse, key and character messages.
                _click(N2Program.Find(f, "rbSingle"));
                TextBox single = N2Program.Find(f, "nudSingle").Controls.OfType<TextBox>().Single();
                _type(single, '5');
                // The Tab key-down goes through PreProcessControlMessage, the route a real key
                // press takes before the control sees it.
                Message tab = Message.Create(single.Handle, 0x100, (IntPtr)Keys.Tab, IntPtr.Zero);
                single.PreProcessControlMessage(ref tab);
                _type(single, '3');
                _click(N2Program.Find(f, "btOk"));
            });
            _app.Operate(eUIOperationType.DeviceAdd);
            Assert.True(_app.WaitFor(() => _device("3") != null, 30));
        }

        /// <summary>A window message as the window system hands it to the control (a mouse message at 4, 5 of it).</summary>
        private static void _send(Control control, int message, int wParam)
        {
            // lParam packs y in the high 16 bits and x in the low 16 bits: 5 << 16 | 4 is 327684,
            // so the point is x 4, y 5.
            Message m = Message.Create(control.Handle, message, (IntPtr)wParam, (IntPtr)(5 << 16 | 4));
            // WndProc is called directly, so the message is handled at once on the calling thread
            // instead of going through the queue.
            typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { m });
        }

        private static void _click(Control control)
        {
            // Left button down (wParam 1, button held), then up (wParam 0).
            _send(control, 0x201, 1);
            _send(control, 0x202, 0);
        }

        /// <summary>A double click on the box's number (it is selected), then the digit typed over it.</summary>
        private static void _type(TextBox box, char digit)
        {
            // Down, up, double-click, up: the double click selects the number so that the typed
            // digit replaces it; ups carry wParam 0 because no button is held.
            foreach (int message in new[] { 0x201, 0x202, 0x203, 0x202 })
                _send(box, message, message == 0x202 ? 0 : 1);
            // The character message carries the digit in wParam.
            _send(box, 0x102, digit);
        }

        private IN2Device _device(string address)
        {
            DeviceListViewItem item = _app.DeviceItems().FirstOrDefault(i => i.N2Device.N2Address == address);
            // Returns null when the address is not in the device list, which is what the removal
            // wait looks for.
            return item == null ? null : item.N2Device;
        }

        private N2Device Fx15
        {
            get { return _app.Bus.Model.Devices[1]; }
        }

        [Fact]
        public void TimeSyncSetsTheDeviceClock()
        {
            // The clock is cleared so the wait passes only after the sync has written a new value.
            Fx15.Clock = null;
            _app.Select("1");
            _app.Operate(eUIOperationType.SendTimeSynch);

            Assert.True(_app.WaitFor(() => Fx15.Clock.HasValue, 20));
            // The device time must be within two minutes of the local time.
            Assert.True(Math.Abs((Fx15.Clock.Value - DateTime.Now).TotalMinutes) < 2);
        }

        [Fact]
        public void StopAndStartApplicationChangeTheDeviceRunMode()
        {
            _app.Select("1");
            _app.Operate(eUIOperationType.StopApp);
            // Stopping leaves the run mode bits at 0, and starting sets them to 3.
            Assert.True(_app.WaitFor(() => (Fx15.StatusWord & N2Device.RUN_MODE_MASK) == 0, 20));

            _app.Operate(eUIOperationType.StartApp);
            Assert.True(_app.WaitFor(() => (Fx15.StatusWord & N2Device.RUN_MODE_MASK) == 3, 20));

            // Selected again, the device's details show the run mode it reports.
            _app.Select("2");
            _app.Select("1");
            ListView details = N2Program.Get<ListView>(_app.Get<object>("_UIDetailsMngr"), "_lvDetailsView");
            // The count check guards the index; row 3's second column shows the run mode.
            Assert.True(_app.WaitFor(() => details.Items.Count > 3 && details.Items[3].SubItems[1].Text == "Working", 20));
        }

        [Fact]
        public void TrendUploadWritesTheTrendFileOfTheSelectedDevice()
        {
            string folder = Path.Combine(Path.GetTempPath(), "N2UI.Trends." + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                ListViewItem upload = null;
                // Both responders are queued before the menu click, because each dialog opens
                // while the previous step runs.
                _app.Answer<frmTrendUpload>(f =>
                {
                    N2Program.Find(f, "txtFolder").Text = folder;
                    ((Button)N2Program.Find(f, "btOk")).PerformClick();
                });
                _app.Answer<frmUploadProgress>(f =>
                {
                    // The item is kept so its state column can still be checked after the dialog
                    // closes.
                    upload = ((ListView)N2Program.Find(f, "lvUploads")).Items[0];
                    CloseWhenDone(f);
                });
                // The device's menu item as shown, and the upload's state as the window ends it.
                _app.DeviceMenu("1", "Upload trends...");

                // Waits for both the single .jtf file and the Done state, since the file can
                // appear before the upload ends.
                Assert.True(_app.WaitFor(() => Directory.GetFiles(folder, "*.jtf").Length == 1 && upload.SubItems[2].Text == "Done", 20));
                string jtf = Assert.Single(Directory.GetFiles(folder, "*.jtf"));
                Assert.Contains("nvoSupplyTemp", Encoding.ASCII.GetString(File.ReadAllBytes(jtf)));
            }
            finally
            {
                // The temporary folder is deleted even when an assert fails.
                Directory.Delete(folder, true);
            }
        }

        /// <summary>The upload dialog runs its uploads on its own; Close is enabled once the last one ended.</summary>
        internal static void CloseWhenDone(frmUploadProgress form)
        {
            // Polls Close every 200 ms; the timer stops itself before clicking, so the click
            // happens only once.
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
