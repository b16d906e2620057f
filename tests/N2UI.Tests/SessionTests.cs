/*
 * Drives session commands of the shared running program. A session is saved after a device rename
 * and loaded back, a truncated session file is loaded, and a session is saved and reloaded after a
 * device profile has been explored from an .apd file. Each test writes to a temp file named with a
 * GUID and deletes it in a finally block. The session dialog is answered by _closeWhenDone, which
 * waits for its button to show the OK text and then clicks it.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.UI;
using Xunit;

namespace N2UI.Tests
{
    /// <summary>
    /// Every class in this collection shares one N2Program, so xUnit runs them one after another,
    /// never in parallel against the same window.
    /// </summary>
    [Collection("N2 program")]
    public class SessionTests
    {
        private readonly N2Program _app;

        public SessionTests(N2Program app)
        {
            _app = app;
            // xUnit builds a new instance for each test, so this runs before every test. State a
            // test leaves in the program, such as an explored profile, stays for later tests
            // unless that test undoes it.
            _app.ConnectAndScan();
        }

        [Fact]
        public void SessionSavedLoadsBackTheDevicesOnANewConnection()
        {
            // The GUID keeps runs from colliding on the same file name.
            string file = Path.Combine(Path.GetTempPath(), "N2UI." + Guid.NewGuid().ToString("N") + ".n2ses");
            try
            {
                // Rename: the name typed into the label editor, then Return (its key-down posted, as X11 delivers it).
                string before = _app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device.Name;
                _app.DeviceMenu("1", "KEY_CM_DEV_RENAME");
                _app.Run(() =>
                {
                    // The label editor's text box is private, so it is reached by reflection
                    // inside Run, on the window's thread.
                    ListView view = N2Program.Get<ListView>(_app.Get<object>("_UINetMngr"), "_lvDeviceView");
                    TextBox box = N2Program.Get<TextBox>(N2Program.Get<object>(view, "item_control"), "edit_text_box");
                    box.Text = "AHU 1";
                    // This puts the caret after the five characters of "AHU 1".
                    box.SelectionStart = 5;
                    N2Program.Post(box, 0x100, (int)Keys.Return, 0);
                });
                // The rename takes effect only after the posted key is handled, so the test polls
                // until the name differs from the one read before.
                Assert.True(_app.WaitFor(() => _app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device.Name != before, 20));
                _app.AnswerFileDialog(file);
                _app.Click("KEY_MNUBAR_SAVE_SESSION");
                // The saved file must hold the new name as an XML attribute.
                Assert.Contains("Name=\"AHU 1\"", File.ReadAllText(file));

                _app.AnswerFileDialog(file);
                // The answer is registered before the click that shows the dialog, so it is ready
                // when the form appears.
                _app.Answer<frmSession>(f => _closeWhenDone(f));
                _app.Click("KEY_MNUBAR_LOAD_SESSION");

                // The load reconnects and lists the devices again. Three is the device count the
                // scanned bus gives.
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
            // The failure text is read from the program's own resources, so the check follows
            // whatever language they hold.
            string failed = N2Program.Get<System.Resources.ResourceManager>(_app.Get<object>("_UINetMngr"), "_rsM").GetString("KEY_SESSION_OPERATION_FAILED");
            // The Connection attribute's value is never closed, so the XML cannot be parsed.
            File.WriteAllText(file, "<Session Version=\"1.0\"><Connection ComPort=");
            try
            {
                string[] report = null;
                _app.AnswerFileDialog(file);
                // Each report row becomes its text plus its second column. The rows are read in
                // the done callback, before the OK click closes the form.
                _app.Answer<frmSession>(f => _closeWhenDone(f, () => report = ((ListView)N2Program.Find(f, "lstvReport")).Items.Cast<ListViewItem>()
                    .Select(i => i.Text + " " + i.SubItems[1].Text).ToArray()));
                _app.Click("KEY_MNUBAR_LOAD_SESSION");

                // The main window is enabled again once the dialog is gone.
                Assert.True(_app.WaitFor(() => report != null && _app.Main.Enabled, 30));
                // If the resource key were missing, the null check fails the assertion instead of
                // matching any row that ends in a space.
                Assert.Contains(report, r => failed != null && r.EndsWith(" " + failed));
                // The load closed the connection: Connection > Open works again.
                _app.ConnectAndScan(true);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void SessionSavedWithAnExploredApdProfileLoadsBackWithItsPointsDirections()
        {
            string file = Path.Combine(Path.GetTempPath(), "N2UI." + Guid.NewGuid().ToString("N") + ".n2ses");
            _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUSampleN2.apd"));
            // The profile is explored before saving so that the session holds it.
            _app.DeviceMenu("1", "KEY_CM_DEV_EXPLORE_PROFILE");
            try
            {
                _app.AnswerFileDialog(file);
                _app.Click("KEY_MNUBAR_SAVE_SESSION");
                _app.AnswerFileDialog(file);
                _app.Answer<frmSession>(f => _closeWhenDone(f));
                _app.Click("KEY_MNUBAR_LOAD_SESSION");
                Assert.True(_app.WaitFor(() => _app.DeviceItems().Count == 3, 30), string.Join("; ", _app.Messages));

                // The device selected shows its profile's points.
                _app.Select("1");
                TreeView tree = N2Program.Get<TreeView>(_app.Get<object>("_UIProfMngr"), "_tvN2Points");
                string[] points = null;
                // Only N2TreeNodeItem nodes count, so the tree's other nodes are left out of the
                // five points.
                Assert.True(_app.WaitFor(() => (points = PointTests.All(tree.Nodes).OfType<N2TreeNodeItem>()
                    .Select(n => n.N2Point.LongName + ":" + n.N2Point.Direction).ToArray()).Length == 5, 20), string.Join(", ", points));
                // The points are sorted so the check does not depend on the tree's order.
                Assert.Equal(new[] { "nciHvacMode:Input", "nciSetpoint:Input", "nviSpaceTemp:Input", "nvoSupplyTemp:Output", "nvoValvePos:Output" }, points.OrderBy(p => p));
            }
            finally
            {
                File.Delete(file);
                // The other tests explore the FX15 from its .prn.
                _app.Run(() => _app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device.DiscardProfile());
            }
        }

        /// <summary>The session dialog loads on its own; its button turns to OK once the load ended.</summary>
        private static void _closeWhenDone(frmSession form, Action done = null)
        {
            // Both the button and its OK text are found by name, by reflection on the form.
            Button button = (Button)N2Program.Find(form, "btnOk_Abort");
            string ok = N2Program.Get<System.Resources.ResourceManager>(form, "_rsm").GetString("KEY_SESSION_FORM_BTN_ABORT_OK");
            Timer timer = new Timer();
            timer.Interval = 200;
            // This is a WinForms timer polling every 200 ms, so each check runs as one message in
            // the window's loop.
            timer.Tick += (s, e) =>
            {
                if (button.Text == ok)
                {
                    // The timer is stopped first, so a later tick cannot click the button a second
                    // time.
                    timer.Stop();
                    // The done callback runs while the form is still open, so its controls can
                    // still be read.
                    if (done != null)
                        done();
                    button.PerformClick();
                }
            };
            timer.Start();
        }
    }
}
