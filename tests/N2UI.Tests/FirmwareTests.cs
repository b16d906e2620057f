/*
 * Sends firmware to the FX15 of the bus model in two ways: through the device menu over a direct
 * connection, and through the Tools recovery dialog after the device has been removed from the
 * list. Each test compares what lands in the model's file area or flash with the code read from
 * the same .a37 file. Both change the shared program's connection or device list, and restore it
 * in finally by scanning again.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client.Firmware;
using JALBERIO.FXCommProN2.UI.FirmwareRecovery;
using JALBERIO.FXCommProN2.UI.RemoteDisplayConnection;
using JALBERIO.CommPro.Device.Motorola;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class FirmwareTests
    {
        private readonly N2Program _app;

        public FirmwareTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        /// <summary>
        /// Over a direct connection the FX15's menu offers the firmware download; the controller restarts on
        /// it, the program closes the connection it lost and its window is usable again.
        /// </summary>
        [Fact]
        public void FirmwareDownloadedSequentiallyReachesTheDeviceFirmwareAreaAndLeavesTheWindowUsable()
        {
            string a37 = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15Firmware.a37");
            // The message count is kept so that failure texts and checks only cover messages
            // raised during this test.
            int messages = _app.Messages.Count;
            // The N2 connection is closed so the port can be opened again with index 1, the direct
            // connection, which lists only the FX15.
            _app.CloseConnection();
            try
            {
                _app.Open(1);
                Assert.True(_app.WaitFor(() => _app.DeviceItems().Count == 1, 60));
                _app.AnswerFileDialog(a37);
                // Download returns the row's notes; here they are not checked.
                _app.Answer<FrmDownloadAppProgress>(f => ApplicationTests.Download(f));
                _app.DeviceMenu("1", eKeyDeviceOperation.KEY_DOWNLOAD_FW.ToString());

                // The code of the file reaches file area 16 behind an 8-byte header (length, checksum),
                // in 128-byte records whose last one is filled up with 0xFF.
                byte[] stored;
                // On failure the assert shows only the messages raised since this test began.
                Assert.True(_app.Bus.Model.Devices[1].Files.TryGetValue(16, out stored), string.Join(" | ", _app.Messages.Skip(messages)));
                byte[] code = new MotorolaInterpreter().GetByteArray(a37, true);
                // The first four header bytes hold the code length, big-endian: a 300-byte code
                // gives 00 00 01 2C, which is (1 << 8) | 44 = 300.
                Assert.Equal(code.Length, (stored[0] << 24) | (stored[1] << 16) | (stored[2] << 8) | stored[3]);
                // Bytes 4 to 7 are skipped here; only the code after the 8-byte header is
                // compared.
                Assert.Equal(code, stored.Skip(8).Take(code.Length));
                // Every byte after the code, the fill of the last record, must be 0xFF.
                Assert.True(stored.Skip(8 + code.Length).All(b => b == 0xFF));
                // The controller's restart drops the direct connection: the list empties and the
                // window must be enabled again.
                Assert.True(_app.WaitFor(() => _app.DeviceItems().Count == 0 && _app.Main.Enabled, 60));
                Assert.Empty(_app.Errors);
            }
            finally
            {
                // Reconnects and scans so later tests find the three devices again.
                _app.ConnectAndScan();
            }
        }

        [Fact]
        public void FirmwareRecoveryLoadsTheFirmwareIntoTheDeviceAtTheAddress()
        {
            string a37 = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15Firmware.a37");
            int messages = _app.Messages.Count;
            // The controller to recover is no longer in the device list.
            _app.DeviceMenu("1", "KEY_CM_DEV_REMOVE_DEVICE");
            // The removal is awaited before the recovery starts, so the controller is not in the
            // list while it is recovered.
            Assert.True(_app.WaitFor(() => !_app.DeviceItems().Any(i => i.N2Device.N2Address == "1"), 10));
            try
            {
                string family = null;
                _app.Answer<FrmFwRecovery>(f =>
                {
                    ComboBox families = (ComboBox)N2Program.Find(f, "cbDeviceType");
                    families.SelectedItem = eFwDeviceFamily.eFX_Family_15;
                    // The family's displayed text is kept for the check after the dialog closes.
                    family = families.Text;
                    ((NumericUpDown)N2Program.Find(f, "nudAddress")).Value = 1;
                    N2Program.Find(f, "txtFileFw").Text = a37;
                    ((Button)N2Program.Find(f, "btStart")).PerformClick();
                });
                bool ended = false;
                _app.Answer<FrmMUIFwUpgrading>(f =>
                {
                    // Start, then OK (the same button) once the download ended, or Cancel after a failure.
                    Button start = (Button)N2Program.Find(f, "btStart");
                    Button cancel = (Button)N2Program.Find(f, "btCancel");
                    // Start is clicked once here; the timer then waits for the end of the
                    // download.
                    start.PerformClick();
                    Timer timer = new Timer();
                    timer.Interval = 200;
                    timer.Tick += (s, e) =>
                    {
                        // Start (now OK) or Cancel becoming enabled marks the end, after success
                        // or after failure.
                        if (start.Enabled || cancel.Enabled)
                        {
                            timer.Stop();
                            // Set before the click so the test's wait can finish even while the
                            // button's handling runs.
                            ended = true;
                            (start.Enabled ? start : cancel).PerformClick();
                        }
                    };
                    timer.Start();
                });
                _app.Click("KEY_MNUBAR_TOOLS_FW_RECOVERY");
                // Recovery gets up to 120 seconds.
                Assert.True(_app.WaitFor(() => ended, 120));
                Assert.Equal("FX15", family);

                // The code records (128 bytes, the last filled up with 0xFF) are in the controller's flash.
                byte[] code = new MotorolaInterpreter().GetByteArray(a37, true);
                // The flash records are joined in the order the model's dictionary yields them.
                byte[] flash = _app.Bus.Model.Devices[1].Flash.Values.SelectMany(r => r).ToArray();
                // Any message box during the recovery fails the test.
                Assert.Empty(_app.Messages.Skip(messages));
                Assert.Equal(code, flash.Take(code.Length));
                // The flash must hold more than the code, and all of the rest must be 0xFF.
                Assert.True(flash.Length > code.Length && flash.Skip(code.Length).All(b => b == 0xFF));
            }
            finally
            {
                // A single-address scan of 1 puts the controller back in the list for later tests.
                _app.Answer<FrmScan>(f =>
                {
                    f.IsSingleAddress = true;
                    f.SingleAddress = 1;
                    ((Button)N2Program.Find(f, "btOk")).PerformClick();
                });
                _app.Click("KEY_MNUBAR_NETWORK_SCAN");
                Assert.True(_app.WaitFor(() => _app.DeviceItems().Any(i => i.N2Device.N2Address == "1"), 30));
            }
        }
    }
}
