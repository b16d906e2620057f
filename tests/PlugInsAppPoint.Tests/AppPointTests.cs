using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using FxBuilderHost;
using JALBERIO.FX.Interop.AppPointPlugIn;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.UI.AppPointPlugIn;
using PlugIns.Tests;
using Xunit;

namespace PlugInsAppPoint.Tests
{
    public class AppPointTests
    {
        /// <summary>
        /// The host's apppoints verb on the sample with a new CP nciNew of type 105 or 81: the supervisor grid lists the
        /// application's CPs, nciSetpoint's unit °C; nciNew's Type cell shows its type's name, its type list the types' names and opens on its type,
        /// and the user picks 81 in it (its linked items' events and trends are looked up through its targets; the cell then
        /// shows lev_percent), ticks Permanent on the input nviSpaceTemp, types its value 22.5 and its new name, ticks the
        /// trend of nvoValvePos, then OK: the points come back with nciNew of type 81, the input permanent under its new
        /// name and its value, the macro input it feeds still fed by it (not permanent of its own; in the application handed
        /// back, by the CP itself, as the sample's CP feeds its own macro input), the trends with a new one for nvoValvePos
        /// beside the sample's, the sample's event kept.
        /// </summary>
        [Fact]
        public void LaunchMakesAnInputPermanentRenamesItAndAddsATrendInTheSupervisorGrid()
        {
            Host.WhenShown<AppPointPlugInFrm>(form =>
            {
                TreeGrid grid = Ready(form);
                Assert.NotNull(Row(grid, "nciSetpoint"));
                Assert.NotNull(Row(grid, "nciHvacMode"));
                Assert.Equal("°C", Row(grid, "nciSetpoint").Cells[(int)AppPointGridCells.Unit].FormattedValue);
                DataGridViewCell type = Row(grid, "nciNew").Cells[(int)AppPointGridCells.Type];
                Assert.Equal("temp_p", type.FormattedValue);
                Click(grid, type);
                Click(grid, type);
                ComboBox types = (ComboBox)grid.InnerGrid.EditingControl;
                Assert.Equal(new[] { "temp_p", "lev_percent" }, types.Items.Cast<object>().Select(t => types.GetItemText(t)));
                Assert.Equal("temp_p", types.Text);
                types.SelectedIndex = 1;
                Click(grid, Row(grid, "nviSpaceTemp").Cells[(int)AppPointGridCells.Permanent]);
                TypeIn(grid, Row(grid, "nviSpaceTemp").Cells[(int)AppPointGridCells.Value], "22.5");
                TypeIn(grid, Row(grid, "nviSpaceTemp").Cells[(int)AppPointGridCells.Name], "nviRoomTemp");
                Click(grid, Row(grid, "nvoValvePos").Cells[(int)AppPointGridCells.Trend]);
                Assert.Equal("lev_percent", type.FormattedValue);
                Host.Find<Button>(form, "btnOk").PerformClick();
            });
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            string items = Path.Combine(folder, "items.txt"), events = Path.Combine(folder, "events.xml"), trends = Path.Combine(folder, "trends.xml");
            int result = FxBuilderHost.Program.Main(new[] { "apppoints", Path.Combine(Host.DataPath, "Samples", "AHUSample.apd"), items, events, trends, "SI", "nciNew=105,81" });
            Host.ThrowIfFailed();
            Assert.Equal(0, result);

            // Key, name, item type, type, permanent, value, type override.
            string[] lines = File.ReadAllLines(items);
            Assert.Contains("P1\tnviRoomTemp\tNETWORK_ITEM\t105\t1\t22.5\t", lines);
            Assert.Contains("D1\\AHU\\SpaceTemp\tSpaceTemp\tDEVICE_ITEM\t105\t0\t\t", lines);
            Assert.Contains("P6\tnciNew\tNETWORK_ITEM\t81\t1\t0\t", lines);
            Assert.Equal(4, lines.Count(l => l.Split('\t')[4] == "1"));
            // In the application handed back, the permanent input and the sample's CP feed the device's own items.
            JALBERIO.FX.Applications.Application app = (JALBERIO.FX.Applications.Application)AppPointPlugInSvr.GetInstance().FxApp;
            var device = app.DeviceApplications[0].Profile;
            foreach (string name in new[] { "nviRoomTemp", "nciSetpoint" })
            {
                NetworkCP cp = app.NetworkProfile.CPs.OfType<NetworkCP>().Single(c => c.Name == name);
                Assert.Contains(device.VolatilesItems.Concat(device.PermanentItems), d => d == cp.Targets.Cast<object>().Single() && ((DeviceItem)d).Source == cp);
            }
            XmlDocument trendsDoc = new XmlDocument();
            trendsDoc.Load(trends);
            Assert.Equal(new[] { "P1", "P2", "P3" }, trendsDoc.SelectNodes("//Trend/@ItemKey").Cast<XmlNode>().Select(a => a.Value).OrderBy(k => k));
            Assert.NotNull(trendsDoc.SelectSingleNode("//Trend[@ItemKey='P3' and @DisplayName='nvoValvePos']"));
            XmlDocument eventsDoc = new XmlDocument();
            eventsDoc.Load(events);
            Assert.NotNull(eventsDoc.SelectSingleNode("/Devices/Device[@Key='D1']/Events/Event[@Name='HeatingMode']"));
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// The apppoints verb under US units: nciSetpoint's 21 °C shows as 69.8 °F; 70 typed into its value is taken in the
        /// unit shown, shows 70 and comes back 70.
        /// </summary>
        [Fact]
        public void LaunchUnderUSUnitsTakesATypedValueInTheUnitShown()
        {
            Host.WhenShown<AppPointPlugInFrm>(form =>
            {
                TreeGrid grid = Ready(form);
                DataGridViewCell value = Row(grid, "nciSetpoint").Cells[(int)AppPointGridCells.Value];
                Assert.Equal("69.8", value.FormattedValue);
                Assert.Equal("°F", Row(grid, "nciSetpoint").Cells[(int)AppPointGridCells.Unit].FormattedValue);
                TypeIn(grid, value, "70");
                Assert.Equal("70", value.FormattedValue);
                Host.Find<Button>(form, "btnOk").PerformClick();
            });
            string items = Path.GetTempFileName(), events = Path.GetTempFileName(), trends = Path.GetTempFileName();
            int result = FxBuilderHost.Program.Main(new[] { "apppoints", Path.Combine(Host.DataPath, "Samples", "AHUSample.apd"), items, events, trends, "US" });
            Host.ThrowIfFailed();
            Assert.Equal(0, result);
            Assert.Contains("P4\tnciSetpoint\tNETWORK_ITEM\t105\t1\t70\t", File.ReadAllLines(items));
            foreach (string file in new[] { items, events, trends })
                File.Delete(file);
        }

        /// <summary>
        /// FX Builder's other calls: the sample is within the device's limits, the first of a list of types is the one
        /// the type defaults rank first, an enum's default comes as its state "(value,name)" or, flat, as its number, and the start-up
        /// application is written out.
        /// </summary>
        [Fact]
        public void CheckLimitsDefaultsAndStartupApplication()
        {
            XmlDocument apd = new XmlDocument();
            apd.Load(Path.Combine(Host.DataPath, "Samples", "AHUSample.apd"));
            AppPointsHost host = new AppPointsHost(apd);
            AppPointPlugIn plugIn = new AppPointPlugIn();

            Assert.True(plugIn.CheckLimits(host.Profile, host.Devices, "SI", Host.DataPath));
            Assert.Equal("105", plugIn.GetDefaultType("81,105", Host.DataPath));
            Assert.Equal("(0,HVAC_AUTO)", plugIn.GetDefaultValue("108", Host.DataPath, false));
            Assert.Equal("0", plugIn.GetDefaultValue("108", Host.DataPath, true));
            string file = Path.Combine(Path.GetTempPath(), "startup-" + Guid.NewGuid().ToString("N") + ".apd");
            plugIn.ExtractAPD(file);
            XmlDocument startup = new XmlDocument();
            startup.Load(file);
            File.Delete(file);
            Assert.Equal("Configuration", startup.DocumentElement.Name);
        }

        /// <summary>
        /// The form's grid, once its first snapshot of the application is done (the grids take edits from then on).
        /// </summary>
        private static TreeGrid Ready(AppPointPlugInFrm form)
        {
            DateTime started = DateTime.Now;
            while (form.Cursor != Cursors.Default && (DateTime.Now - started).TotalSeconds < 20)
                Application.DoEvents();
            return form.SupervisorGrid;
        }

        private static TreeGridNode Row(TreeGrid grid, string name)
        {
            return grid.InnerGrid.Rows.Cast<TreeGridNode>().First(r => r.ItemName == name);
        }

        /// <summary>
        /// The user's click on the cell (its mouse messages).
        /// </summary>
        private static void Click(TreeGrid grid, DataGridViewCell cell)
        {
            System.Drawing.Rectangle at = grid.InnerGrid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, false);
            foreach (int message in new[] { 0x201, 0x202 })
                typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(grid.InnerGrid,
                    new object[] { Message.Create(grid.InnerGrid.Handle, message, (IntPtr)(0x202 - message), (IntPtr)((at.Y + at.Height / 2) << 16 | at.X + at.Width / 2)) });
        }

        /// <summary>
        /// The text typed into the cell, then Return.
        /// </summary>
        private static void TypeIn(TreeGrid grid, DataGridViewCell cell, string text)
        {
            grid.InnerGrid.CurrentCell = cell;
            grid.InnerGrid.BeginEdit(true);
            Control editor = grid.InnerGrid.EditingControl;
            editor.Text = text;
            Message key = Message.Create(editor.Handle, 0x100, (IntPtr)Keys.Return, IntPtr.Zero);
            editor.PreProcessControlMessage(ref key);
            Assert.False(grid.InnerGrid.IsCurrentCellInEditMode);
        }
    }
}
