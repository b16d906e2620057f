using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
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
                // The FX15 (file system and file transfer) gets the application through its file system.
                _app.Select("1");
                _app.AnswerFileDialog(apd);
                _app.Answer<FrmDownloadAppProgress>(f => Download(f));
                _app.Operate(eUIOperationType.DownloadStdApplication);
                Assert.True(_app.Bus.Model.Devices[1].Files.ContainsKey(0), string.Join(" | ", _app.Messages));

                // The device's file system is read again after the download.
                JALBERIO.FXCommProN2.Client.IFxDevice fx = (JALBERIO.FXCommProN2.Client.IFxDevice)_app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device;
                Assert.True(_app.WaitFor(() => fx.FileSystem != null, 30));
                _app.Select("1");
                _app.Answer<frmFileSelection>(f =>
                {
                    N2Program.Find(f, "txtFolder").Text = folder;
                    ((Button)N2Program.Find(f, "btOk")).PerformClick();
                });
                _app.Answer<frmUploadProgress>(f => DeviceTests.CloseWhenDone(f));
                _app.Operate(eUIOperationType.UploadApplication);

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

        /// <summary>
        /// Clicks the browse button of the device's application cell (the file dialog is answered),
        /// Start, and OK once the download ended.
        /// </summary>
        internal static void Download(FrmDownloadAppProgress form)
        {
            DataGridView grid = (DataGridView)N2Program.Find(form, "dgDeviceList");
            MouseEventArgs click = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
            typeof(FrmDownloadAppProgress).GetMethod("dgDeviceList_CellMouseDown", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(form, new object[] { grid, new DataGridViewCellMouseEventArgs(2, 0, grid.Rows[0].Cells[2].Size.Width - 5, 5, click) });
            Button ok = (Button)N2Program.Find(form, "btOk");
            // The client leaves a dump of the zipped file in "C:\", under Mono a folder "C:" of the
            // current directory.
            string dir = Path.Combine(Path.GetTempPath(), "N2UI.Tests");
            Directory.CreateDirectory(Path.Combine(dir, "C:"));
            string current = Environment.CurrentDirectory;
            Environment.CurrentDirectory = dir;
            try
            {
                ok.PerformClick();
            }
            finally
            {
                Environment.CurrentDirectory = current;
            }
            Timer timer = new Timer();
            timer.Interval = 200;
            timer.Tick += (s, e) =>
            {
                if (ok.Enabled)
                {
                    timer.Stop();
                    ok.PerformClick();
                }
            };
            timer.Start();
        }
    }
}
