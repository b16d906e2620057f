using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using FxBuilderHost;
using JALBERIO.FX.Interop.AppPointPlugIn;
using JALBERIO.FX.UI.AppPointPlugIn;
using PlugIns.Tests;
using Xunit;

namespace PlugInsAppPoint.Tests
{
    public class AppPointTests
    {
        /// <summary>
        /// FX Builder launches the plug-in on the sample application; in the supervisor grid the user ticks Permanent on
        /// and renames the input nviSpaceTemp and ticks the trend of nvoValvePos, then OK: the points come back with the
        /// input permanent under its new name and the trends with a new one for nvoValvePos beside the sample's, the
        /// sample's event kept.
        /// </summary>
        [Fact]
        public void LaunchRenamesAPointAndAddsATrendInTheSupervisorGrid()
        {
            XmlDocument apd = new XmlDocument();
            apd.Load(Path.Combine(Host.DataPath, "Samples", "AHUSample.apd"));
            AppPointsHost host = new AppPointsHost(apd);
            string events = host.EventsXml;
            string trends = host.TrendsXml;
            string conditions = "";

            Host.WhenShown<AppPointPlugInFrm>(form =>
            {
                // The grids take edits once the form's first snapshot of the application is done.
                DateTime started = DateTime.Now;
                while (form.Cursor != Cursors.Default && (DateTime.Now - started).TotalSeconds < 20)
                    Application.DoEvents();
                TreeGrid grid = form.SupervisorGrid;
                Raise(grid.InnerGrid, "OnCellClick", new DataGridViewCellEventArgs((int)AppPointGridCells.Permanent, Row(grid, "nviSpaceTemp").Index));
                TreeGridNode spaceTemp = Row(grid, "nviSpaceTemp");
                grid.InnerGrid.CurrentCell = spaceTemp.Cells[(int)AppPointGridCells.Name];
                Raise(grid.InnerGrid, "OnCellValidating", Activator.CreateInstance(typeof(DataGridViewCellValidatingEventArgs),
                    BindingFlags.Instance | BindingFlags.NonPublic, null, new object[] { (int)AppPointGridCells.Name, spaceTemp.Index, "nviRoomTemp" }, null));
                Raise(grid.InnerGrid, "OnCellClick", new DataGridViewCellEventArgs((int)AppPointGridCells.Trend, Row(grid, "nvoValvePos").Index));
                Host.Find<Button>(form, "btnOk").PerformClick();
            });
            ProfileItems items = new AppPointPlugIn().Launch(host, host.Device, host.Profile, host.Devices, "SI", Host.DataPath,
                ref events, ref trends, ref conditions, false);
            Host.ThrowIfFailed();

            // FX Builder reads the items through Count and the indexer.
            Assert.Contains(Enumerable.Range(0, items.Count).Select(n => items[n]), i => i.Key == "P1" && i.Name == "nviRoomTemp" && i.ItemType == "NETWORK_ITEM" && i.Permanent);
            XmlDocument trendsDoc = new XmlDocument();
            trendsDoc.LoadXml(trends);
            Assert.Equal(new[] { "P1", "P2", "P3" }, trendsDoc.SelectNodes("//Trend/@ItemKey").Cast<XmlNode>().Select(a => a.Value).OrderBy(k => k));
            Assert.NotNull(trendsDoc.SelectSingleNode("//Trend[@ItemKey='P3' and @DisplayName='nvoValvePos']"));
            XmlDocument eventsDoc = new XmlDocument();
            eventsDoc.LoadXml(events);
            Assert.NotNull(eventsDoc.SelectSingleNode("/Devices/Device[@Key='D1']/Events/Event[@Name='HeatingMode']"));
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

        private static TreeGridNode Row(TreeGrid grid, string name)
        {
            return grid.InnerGrid.Rows.Cast<TreeGridNode>().First(r => r.ItemName == name);
        }

        /// <summary>
        /// What the grid raises when the user leaves an edited cell or clicks one.
        /// </summary>
        private static void Raise(DataGridView grid, string method, object e)
        {
            typeof(DataGridView).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { e.GetType() }, null).Invoke(grid, new[] { e });
        }
    }
}
