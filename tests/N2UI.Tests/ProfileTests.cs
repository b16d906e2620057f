using System;
using System.IO;
using System.Linq;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI;
using JALBERIO.Skin.Core.UI.Controls;
using N2Bus;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class ProfileTests
    {
        private readonly N2Program _app;

        public ProfileTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        [Fact]
        public void ExploredPrnFillsTheProfileTreeWithTheDevicePoints()
        {
            _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15.PRN"));
            _app.DeviceMenu("1", "KEY_CM_DEV_EXPLORE_PROFILE");

            TreeView tree = N2Program.Get<TreeView>(_app.Get<object>("_UIProfMngr"), "_tvN2Points");
            string[] points = null;
            _app.Run(() => points = _all(tree.Nodes).Select(n => n.Text).ToArray());
            Assert.Contains(points, p => p.Contains("nvoSupplyTemp"));
        }

        /// <summary>
        /// Graphic commissioning of the FX15 explored from the N2 sample, with the sample's skin
        /// (Data/Samples/AHUSampleN2.skc): a wrong skin file is reported; the skin shows the device's
        /// values (21 and 16 °F) in °C, left open asks the device for its points every second (its polling
        /// interval) with the process near idle, follows a value changed on the device within seconds, follows it
        /// again after a digit typed over the setpoint (kept there while the device's value changes), Escape and a
        /// digit typed on the grid, and a setpoint typed in it is written to the device.
        /// </summary>
        [Fact]
        public void GraphicCommissioningRunsTheSkinOnTheExploredDevice()
        {
            string samples = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples");
            _app.AnswerFileDialog(Path.Combine(samples, "AHUSampleN2.apd"));
            _app.DeviceMenu("1", "KEY_CM_DEV_EXPLORE_PROFILE");
            IN2Device device = N2Program.Get<IN2Device>(_app.Get<object>("_UIProfMngr"), "_currentDevice");
            N2Point setpoint = _app.Bus.Model.Devices[1].GetPoint(5, 3), supply = _app.Bus.Model.Devices[1].GetPoint(5, 1);
            setpoint.Value = N2BusModel.Float(21f);
            supply.Value = N2BusModel.Float(16f);
            SkinManager skin = null;
            try
            {
                string wrong = N2Program.Get<ResourceManager>(_app.Get<object>("_UINetMngr"), "_rsM").GetString("KEY_MSGBOX_SKIN_ERROR1");
                _app.AnswerFileDialog(Path.Combine(samples, "FX15.PRN"));
                _app.DeviceMenu("1", "KEY_GRAPHIC_COMMISSIONING");
                Assert.True(_app.WaitFor(() => _app.Messages.Any(m => m.Contains(wrong)), 30));

                _app.AnswerFileDialog(Path.Combine(samples, "AHUSampleN2.skc"));
                _app.DeviceMenu("1", "KEY_GRAPHIC_COMMISSIONING");
                Assert.True(_app.WaitFor(() => (skin = Application.OpenForms.Cast<Form>().SelectMany(f => f.Controls.OfType<SkinManager>()).FirstOrDefault()) != null, 30), string.Join(" | ", _app.Messages));
                PropertyGrid grid = null;
                _app.Run(() => grid = skin.Skin.Tabs.SelectedTab.EditableUnit.Grid);
                // The rows' texts as the grid shows them (read on the window's thread).
                string last = null;
                Func<string, string> shown = label =>
                {
                    GridItem row = _entries(grid).First(i => i.Label.Trim() == label);
                    return last = label + " " + row.GetType().GetProperty("ValueText").GetValue(row);
                };
                Assert.True(_app.WaitFor(() => shown("Setpoint") == "Setpoint -6.1 °C" && shown("Supply temperature") == "Supply temperature -8.9 °C", 30), last);

                // Six seconds with nothing typed: about six reads of each of the skin's points, and under a quarter
                // of that time in CPU (the skin's value cache went over its values without a pause: a core busy).
                int before;
                lock (_app.Bus.Model)
                    before = _app.Bus.Model.Requests.Count;
                TimeSpan cpu = System.Diagnostics.Process.GetCurrentProcess().TotalProcessorTime;
                System.Threading.Thread.Sleep(6000);
                double used = (System.Diagnostics.Process.GetCurrentProcess().TotalProcessorTime - cpu).TotalSeconds;
                lock (_app.Bus.Model)
                    foreach (string read in new[] { ">011501", ">011503", ">011600" })
                        Assert.InRange(_app.Bus.Model.Requests.Skip(before).Count(r => r.StartsWith(read)), 4, 8);
                Assert.True(used < 1.5, used + " s of CPU in 6 s");

                supply.Value = N2BusModel.Float(50f);
                Assert.True(_app.WaitFor(() => shown("Supply temperature") == "Supply temperature 10.0 °C", 5), last);

                // The setpoint's value box clicked, 2 typed, Escape, then 5 typed on the grid itself (no value box open):
                // by the mouse and keys through X. The old value is back and the skin follows the device again (68 °F
                // set on the stand-in).
                TextBox box = N2Program.Get<TextBox>(N2Program.Get<Control>(N2Program.Get<Control>(grid, "property_grid_view"), "grid_textbox"), "textbox");
                System.Drawing.Point at = System.Drawing.Point.Empty;
                _app.Run(() => at = box.PointToScreen(new System.Drawing.Point(4, 5)));
                _xdotool("mousemove " + at.X + " " + at.Y + " click 1 key End type 2");
                Assert.True(_app.WaitFor(() => (last = box.Text).EndsWith("2"), 30), last);
                // The device's value changed while it is typed over: the typed text stays in the box past two polls.
                setpoint.Value = N2BusModel.Float(50f);
                System.Threading.Thread.Sleep(2500);
                Assert.Equal(last, box.Text);
                _xdotool("key Escape type 5");
                setpoint.Value = N2BusModel.Float(68f);
                Assert.True(_app.WaitFor(() => (last = shown("Setpoint") + " | " + box.Text) == "Setpoint 20.0 °C | 20.0 °C", 10), last);

                // The setpoint's value box clicked, its text deleted, 22 typed, Return: by their mouse and key messages.
                _app.Run(() =>
                {
                    Assert.Equal("Setpoint", grid.SelectedGridItem.Label.Trim());
                    _post(box, 0x201, 1);
                    _post(box, 0x202, 0);
                    _post(box, 0x100, (int)Keys.End);
                    foreach (char c in box.Text)
                        _post(box, 0x102, '\b');
                    _post(box, 0x102, '2');
                    _post(box, 0x102, '2');
                });
                Assert.True(_app.WaitFor(() => (last = box.Text) == "22", 30), last);
                _app.Run(() => _post(box, 0x100, (int)Keys.Return));
                Assert.True(_app.WaitFor(() => setpoint.Value.SequenceEqual(N2BusModel.Float(71.6f)), 30), BitConverter.ToString(setpoint.Value));
                Assert.True(_app.WaitFor(() => shown("Setpoint") == "Setpoint 22.0 °C", 30), last);
                Assert.Empty(_app.Errors);
            }
            finally
            {
                // The other tests explore the FX15 from its .prn.
                _app.Run(() => { if (skin != null) skin.FindForm().Close(); device.DiscardProfile(); });
            }
        }

        /// <summary>The rows of the grid (its categories' entries).</summary>
        private static GridItem[] _entries(PropertyGrid grid)
        {
            GridItem root = grid.SelectedGridItem;
            while (root.Parent != null)
                root = root.Parent;
            return root.GridItems.Cast<GridItem>().SelectMany(c => c.GridItems.Cast<GridItem>()).ToArray();
        }

        /// <summary>Mouse and keys through the X server (the tests run under Xvfb), by xdotool.</summary>
        private static void _xdotool(string args)
        {
            using (System.Diagnostics.Process x = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("xdotool", args) { UseShellExecute = false }))
                x.WaitForExit();
        }

        /// <summary>A window message to the control at its point (4, 5).</summary>
        private static void _post(Control control, int message, int wParam)
        {
            N2Program.Post(control, message, wParam, 5 << 16 | 4);
        }

        private static TreeNode[] _all(TreeNodeCollection nodes)
        {
            return nodes.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(_all(n.Nodes))).ToArray();
        }
    }
}
