using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.UI;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class SessionTests
    {
        private readonly N2Program _app;

        public SessionTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        [Fact]
        public void SessionSavedLoadsBackTheDevicesOnANewConnection()
        {
            string file = Path.Combine(Path.GetTempPath(), "N2UI." + Guid.NewGuid().ToString("N") + ".n2ses");
            try
            {
                _app.Run(() => _app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device.Name = "AHU 1");
                _app.AnswerFileDialog(file);
                _app.Click("KEY_MNUBAR_SAVE_SESSION");
                Assert.Contains("AHU 1", File.ReadAllText(file));

                _app.AnswerFileDialog(file);
                _app.Answer<frmSession>(f => _closeWhenDone(f));
                _app.Click("KEY_MNUBAR_LOAD_SESSION");

                Assert.True(_app.WaitFor(() => _app.DeviceItems().Count == 3, 30));
                Assert.Equal("AHU 1", _app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device.Name);
                Assert.True(_app.Get<JALBERIO.FXCommProN2.Client.IN2Client>("_client").CurrentN2NetworkInterface.IsOpened);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void BrokenSessionFileIsReportedAndTheWindowStaysUsable()
        {
            string file = Path.Combine(Path.GetTempPath(), "N2UI." + Guid.NewGuid().ToString("N") + ".n2ses");
            string failed = N2Program.Get<System.Resources.ResourceManager>(_app.Get<object>("_UINetMngr"), "_rsM").GetString("KEY_SESSION_OPERATION_FAILED");
            File.WriteAllText(file, "<Session Version=\"1.0\"><Connection ComPort=");
            try
            {
                string[] report = null;
                _app.AnswerFileDialog(file);
                _app.Answer<frmSession>(f => _closeWhenDone(f, () => report = ((ListView)N2Program.Find(f, "lstvReport")).Items.Cast<ListViewItem>()
                    .Select(i => i.Text + " " + i.SubItems[1].Text).ToArray()));
                _app.Click("KEY_MNUBAR_LOAD_SESSION");

                Assert.True(_app.WaitFor(() => report != null && _app.Main.Enabled, 30));
                Assert.Contains(report, r => failed != null && r.EndsWith(" " + failed));
                // Connection > Open works again.
                _app.ConnectAndScan();
            }
            finally
            {
                File.Delete(file);
            }
        }

        /// <summary>The session dialog loads on its own; its button turns to OK once the load ended.</summary>
        private static void _closeWhenDone(frmSession form, Action done = null)
        {
            Button button = (Button)N2Program.Find(form, "btnOk_Abort");
            string ok = N2Program.Get<System.Resources.ResourceManager>(form, "_rsm").GetString("KEY_SESSION_FORM_BTN_ABORT_OK");
            Timer timer = new Timer();
            timer.Interval = 200;
            timer.Tick += (s, e) =>
            {
                if (button.Text == ok)
                {
                    timer.Stop();
                    if (done != null)
                        done();
                    button.PerformClick();
                }
            };
            timer.Start();
        }
    }
}
