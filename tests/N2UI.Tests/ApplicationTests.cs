using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class ApplicationTests
    {
        private readonly N2Program _app;

        public ApplicationTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        [Fact]
        public void ApplicationDownloadedByTheWizardUploadsBackEqual()
        {
            string apd = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUSample.apd");
            string folder = Path.Combine(Path.GetTempPath(), "N2UI.Upload." + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // The FX15 (file system and file transfer) gets the application, found compatible with its
                // firmware, through its file system.
                string notes = null;
                _app.AnswerFileDialog(apd);
                _app.Answer<FrmDownloadAppProgress>(f => notes = Download(f));
                _app.DeviceMenu("1", eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION.ToString());
                Assert.True(_app.Bus.Model.Devices[1].Files.ContainsKey(0), string.Join(" | ", _app.Messages.Concat(_app.Errors.Select(e => e.Message))));
                Assert.Equal("Compatible", notes);

                // The device's file system is read again after the download: its menu offers the upload.
                JALBERIO.FXCommProN2.Client.IFxDevice fx = (JALBERIO.FXCommProN2.Client.IFxDevice)_app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device;
                Assert.True(_app.WaitFor(() => fx.FileSystem != null, 30));
                _app.Answer<frmFileSelection>(f =>
                {
                    N2Program.Find(f, "txtFolder").Text = folder;
                    ((Button)N2Program.Find(f, "btOk")).PerformClick();
                });
                _app.Answer<frmUploadProgress>(f => DeviceTests.CloseWhenDone(f));
                _app.DeviceMenu("1", eKeyDeviceOperation.KEY_UPLOAD_APPLICATION.ToString());

                string uploaded = Assert.Single(Directory.GetFiles(folder, "*.apd"));
                // The .apd read back, merged with the controller's database: the same export and values.
                XmlDocument expected = new XmlDocument(), actual = new XmlDocument();
                expected.Load(apd);
                actual.Load(uploaded);
                Assert.Equal(expected.SelectSingleNode("//Export").InnerText, actual.SelectSingleNode("//Export").InnerText);
                Assert.Equal("21", ((XmlElement)actual.SelectSingleNode("//ApPoint[@Name='nciSetpoint']")).GetAttribute("Value"));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void ApplicationDownloadStartsWhenASelectedDeviceIsOffline()
        {
            // The VMA stops answering: polling finds it offline; it stays selected beside the FX15.
            N2Bus.N2Device vma = _app.Bus.Model.Devices[2];
            IN2Device offline = _app.DeviceItems().First(i => i.N2Device.N2Address == "2").N2Device;
            _app.Bus.Model.Devices.Remove(2);
            _app.Bus.Model.Devices[1].Files.Remove(0);
            try
            {
                Assert.True(_app.WaitFor(() => offline.NetworkStatus == NetworkStatus.Offline, 60));
                string notes = null;
                _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUSample.apd"));
                _app.Answer<FrmDownloadAppProgress>(f => notes = Download(f));
                _app.Run(() => _app.DeviceItems().ForEach(i => i.Selected = i.N2Device.N2Address != "3"));
                _app.Call("btDownloadApd_Click");

                Assert.Empty(_app.Errors);
                Assert.Equal("Compatible", notes);
                Assert.True(_app.Bus.Model.Devices[1].Files.ContainsKey(0));
            }
            finally
            {
                _app.Bus.Model.Add(vma);
                _app.WaitFor(() => offline.NetworkStatus == NetworkStatus.Online, 60);
            }
        }

        /// <summary>
        /// Clicks the browse button of the device's application (or firmware) cell (the file dialog is
        /// answered), Start, which must be enabled, and OK once the download ended; gives the row's notes.
        /// </summary>
        internal static string Download(FrmDownloadAppProgress form)
        {
            DataGridView grid = (DataGridView)N2Program.Find(form, "dgDeviceList");
            MouseEventArgs click = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
            typeof(DataGridView).GetMethod("OnCellMouseDown", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(grid, new object[] { new DataGridViewCellMouseEventArgs(2, 0, grid.Rows[0].Cells[2].Size.Width - 5, 5, click) });
            string notes = (string)grid.Rows[0].Cells[grid.ColumnCount - 1].Value;
            Button ok = (Button)N2Program.Find(form, "btOk");
            Assert.True(ok.Enabled, notes);
            ok.PerformClick();
            Timer timer = new Timer();
            timer.Interval = 200;
            timer.Tick += (s, e) =>
            {
                // A firmware download over a direct connection ends with the connection, closing the form.
                if (form.IsDisposed)
                    timer.Stop();
                else if (ok.Enabled)
                {
                    timer.Stop();
                    ok.PerformClick();
                }
            };
            timer.Start();
            return notes;
        }
    }
}
