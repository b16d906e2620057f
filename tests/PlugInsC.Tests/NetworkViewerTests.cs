/*
 * Tests for the network viewer plug-in, driven the way the host drives it: an XML network tree
 * goes in through RefreshGrid, Show opens a NetworkViewFrm, and user actions are played as
 * right-click mouse messages or as direct calls to the form's private cell-validating handler.
 * Every event the viewer raises back is recorded in m_events, and m_cancel decides whether the
 * host vetoes it. Each test closes its form in a finally block so that the next test's Single
 * lookup on Application.OpenForms still finds one form. The last test also runs FxBuilderHost's
 * networkviewer verb and reads back the host-side calls it logged.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.FX.Interop.NetworkViewer;
using JALBERIO.FX.UI.NetworkViewer;
using JALBERIO.UI.UserControls.TableDataGridView;
using Xunit;

// WinForms on one thread at a time, and the plug-ins keep process-wide state.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PlugInsC.Tests
{
    public class NetworkViewerTests
    {
        /// <summary>
        /// One FX15 controller holding two IOMs, both at N2 address 3, and a gateway at 7, which
        /// makes four grid rows. The duplicate 3 is what makes RefreshGrid report an address
        /// change.
        /// </summary>
        private const string NETWORK =
            "<Network><NetItem Type='FXDEVICE' SubType='FX15' Key='D1' Name='AHU Sample' N2Address='1' IsIomSupported='True'>" +
            "<NetItem Type='IOM' SubType='XM07' Key='IOM1' Name='XM07_3' N2Address='3' Device='XM07' Enable='true'/>" +
            "<NetItem Type='IOM' SubType='XM07' Key='IOM2' Name='XM07_b' N2Address='3' Device='XM07' Enable='true'/>" +
            "<NetItem Type='Gateway' SubType='N2Open' Key='GW1' Name='VAV1' N2Address='7' Device='N2Open' Enable='true'/>" +
            "</NetItem></Network>";

        /// <summary>
        /// Each raised event, stored as its kind followed by the XML or key it carried; tests clear
        /// it before the action they check.
        /// </summary>
        private readonly List<string> m_events = new List<string>();
        /// <summary>
        /// Written back through ref cancel by every handler when the event is raised, so setting it
        /// true makes the viewer drop the change, as in the removal that leaves five rows.
        /// </summary>
        private bool m_cancel;

        private NetworkViewerInterop NewViewer()
        {
            NetworkViewerInterop viewer = new NetworkViewerInterop();
            // The handlers are attached before Init and before any RefreshGrid, so the readdress
            // that RefreshGrid itself reports is recorded too.
            viewer.DeviceAdded += delegate(string xml, ref bool cancel) { m_events.Add("Added " + xml); cancel = m_cancel; };
            viewer.DeviceChanged += delegate(string xml, ref bool cancel) { m_events.Add("Changed " + xml); cancel = m_cancel; };
            viewer.DeviceAddressChanged += delegate(string xml, ref bool cancel) { m_events.Add("Address " + xml); cancel = m_cancel; };
            viewer.DeviceRemoved += delegate(string key, ref bool cancel) { m_events.Add("Removed " + key); cancel = m_cancel; };
            viewer.Init(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"));
            return viewer;
        }

        private static JALBERIOGrid Grid(Form form)
        {
            // Single fails the test unless the form holds exactly one such grid among its direct
            // controls.
            return form.Controls.OfType<JALBERIOGrid>().Single();
        }

        private static JALBERIOGridRow Row(JALBERIOGrid grid, string key)
        {
            // Rows are matched on the bound NetworkViewItem's Key, so a missing or repeated key
            // fails the test.
            return grid.Rows.Cast<JALBERIOGridRow>().Single(r => ((NetworkViewItem)r.BoundItem).Key == key);
        }

        /// <summary>
        /// The user's right click on the row's first cell (its mouse messages): the menu that opened.
        /// </summary>
        private static ContextMenuStrip RightClick(JALBERIOGrid grid, JALBERIOGridRow row)
        {
            // Column 0 of the row, in the inner grid's client coordinates, which the mouse
            // messages below expect.
            System.Drawing.Rectangle at = grid.InnerGrid.GetCellDisplayRectangle(0, row.Index, false);
            // 0x204 and 0x205 are right button down and up. wParam is (0x205 - message) * 2, which
            // gives 2 (right button held) on down and 0 on up. lParam packs y into the high word
            // and x into the low: at (40, 22) it is 27 << 16 | 45, five pixels inside the cell.
            foreach (int message in new[] { 0x204, 0x205 })
                Host.Call(grid.InnerGrid, "WndProc", Message.Create(grid.InnerGrid.Handle, message, (IntPtr)((0x205 - message) * 2), (IntPtr)((at.Y + 5) << 16 | at.X + 5)));
            // Only the clicked cell's own menu is checked and returned, so the caller's Items
            // lookups act on that row.
            Assert.True(row.Cells[0].ContextMenuStrip.Visible);
            return row.Cells[0].ContextMenuStrip;
        }

        private static string Attribute(string xml, string name)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            // Event XML is a one-item network, so the attribute is read from its first NetItem.
            return ((XmlElement)doc.SelectSingleNode("Network/NetItem")).GetAttribute(name);
        }

        /// <summary>
        /// The host's tree as XmlDocument.Save writes it, with an XML declaration: the grid shows it.
        /// </summary>
        [Fact]
        public void ANetworkWithAnXmlDeclarationIsShown()
        {
            NetworkViewerInterop viewer = NewViewer();
            viewer.RefreshGrid("<?xml version=\"1.0\" encoding=\"utf-8\"?>" + NETWORK);
            viewer.Show(IntPtr.Zero, 0, 0, 300, 200);
            // Single also asserts that no form from an earlier test is still open.
            NetworkViewFrm form = Application.OpenForms.OfType<NetworkViewFrm>().Single();
            try
            {
                // Four rows means the declaration did not stop the tree from loading.
                Assert.Equal(4, Grid(form).Rows.Count);
            }
            finally
            {
                form.Close();
            }
        }

        /// <summary>
        /// The host calls Show again on the same viewer: an IOM the user adds reaches the host once.
        /// </summary>
        [Fact]
        public void AViewerShownTwiceReportsAnAddedIomOnce()
        {
            NetworkViewerInterop viewer = NewViewer();
            viewer.RefreshGrid(NETWORK);
            viewer.Show(IntPtr.Zero, 0, 0, 300, 200);
            // A second Show on the same viewer, without a RefreshGrid in between.
            viewer.Show(IntPtr.Zero, 0, 0, 300, 200);
            // The second Show must not leave a second form open.
            NetworkViewFrm form = Application.OpenForms.OfType<NetworkViewFrm>().Single();
            try
            {
                // Drops the readdress that RefreshGrid already reported for the duplicate IOM.
                m_events.Clear();
                JALBERIOGrid grid = Grid(form);
                ((ToolStripMenuItem)RightClick(grid, Row(grid, "D1")).Items["mnuAddIom"]).DropDownItems["XM14"].PerformClick();
                // One Added event, not one per Show.
                Assert.Single(m_events);
            }
            finally
            {
                form.Close();
            }
        }

        /// <summary>
        /// An IOM the host disables reaches the host disabled when the user readdresses it.
        /// </summary>
        [Fact]
        public void ADisabledIomIsReportedDisabled()
        {
            NetworkViewerInterop viewer = NewViewer();
            viewer.RefreshGrid(NETWORK);
            viewer.Show(IntPtr.Zero, 0, 0, 300, 200);
            NetworkViewFrm form = Application.OpenForms.OfType<NetworkViewFrm>().Single();
            try
            {
                // Disabled by the host before the user edits the address.
                viewer.EnableDevice("IOM1", false);
                JALBERIOGrid grid = Grid(form);
                JALBERIOGridRow row = Row(grid, "IOM1");
                m_events.Clear();
                Host.Call(form, "m_oGrid_OnCellValidating", grid, new JALBERIOGridCellEventArgs((int)NetworkViewColumns.Address, row.Index, row, "9"));
                // The check is case-sensitive: the IOM must report "false", whereas the gateway
                // below reports "False".
                Assert.Equal("false", Attribute(m_events.Single().Substring("Address ".Length), "Enable"));
            }
            finally
            {
                form.Close();
            }
        }

        /// <summary>
        /// The host's tree, read from its file, is shown with its duplicate address made free (DeviceAddressChanged);
        /// adding an IOM from the controller's menu (right click), readdressing it and removing it from its menu each
        /// reach the host, and the grid follows; a gateway the host disables is renamed as disabled; the host's
        /// RemoveAllRows empties the grid. On the sample (FxBuilderHost's networkviewer verb) the FX15 takes IOMs: its
        /// Add IOM is offered and adds an XM07, shown at once under the controller, its first IOM.
        /// </summary>
        [Fact]
        public void UserChangesReachTheHostAsEvents()
        {
            NetworkViewerInterop viewer = NewViewer();
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml");
            File.WriteAllText(file, NETWORK);
            // The file is deleted right after this, so the grid depends only on the string
            // returned here.
            viewer.RefreshGrid(viewer.GetXmlFromFile(file));
            File.Delete(file);
            // The only event so far is one of the two IOMs at address 3 being reported at 4.
            Assert.Equal("4", Attribute(m_events.Single().Substring("Address ".Length), "N2Address"));
            m_events.Clear();

            viewer.Show(IntPtr.Zero, 0, 0, 300, 200);
            NetworkViewFrm form = Application.OpenForms.OfType<NetworkViewFrm>().Single();
            try
            {
                JALBERIOGrid grid = Grid(form);
                Assert.Equal(4, grid.Rows.Count);

                // Right click on the controller, Add IOM > XM14.
                ((ToolStripMenuItem)RightClick(grid, Row(grid, "D1")).Items["mnuAddIom"]).DropDownItems["XM14"].PerformClick();
                string added = m_events.Single().Substring("Added ".Length);
                Assert.Equal("XM14", Attribute(added, "SubType"));
                // With 1, 3, 4 and 7 already taken, the new IOM is reported at 5, under the
                // controller D1.
                Assert.Equal("5", Attribute(added, "N2Address"));
                Assert.Equal("D1", Attribute(added, "ParentKey"));
                Assert.Equal(5, grid.Rows.Count);

                string key = Attribute(added, "Key");
                JALBERIOGridRow row = Row(grid, key);
                // Address 4 now belongs to the readdressed IOM, so the handler must set Cancel on
                // these args.
                JALBERIOGridCellEventArgs taken = new JALBERIOGridCellEventArgs((int)NetworkViewColumns.Address, row.Index, row, "4");
                Host.Call(form, "m_oGrid_OnCellValidating", grid, taken);
                Assert.True(taken.Cancel);
                Host.Call(form, "m_oGrid_OnCellValidating", grid, new JALBERIOGridCellEventArgs((int)NetworkViewColumns.Address, row.Index, row, "10"));
                // A free address goes through and is the last event reported.
                Assert.Equal("10", Attribute(m_events.Last().Substring("Address ".Length), "N2Address"));

                m_cancel = true;
                // The host's handler cancels Removed, so the row stays and the count holds at
                // five.
                RightClick(grid, row).Items["mnuRemove"].PerformClick();
                Assert.Equal(5, grid.Rows.Count);
                m_cancel = false;
                RightClick(grid, row).Items["mnuRemove"].PerformClick();
                Assert.Equal("Removed " + key, m_events.Last());
                Assert.Equal(4, grid.Rows.Count);
                // After the removal the root item is back to three children.
                Assert.Equal(3, form.RootItem.Children.Count);

                viewer.EnableDevice("GW1", false);
                JALBERIOGridRow gateway = Row(grid, "GW1");
                // The disabled gateway is renamed through the Device column; the Changed event
                // must carry its disabled state.
                Host.Call(form, "m_oGrid_OnCellValidating", grid, new JALBERIOGridCellEventArgs((int)NetworkViewColumns.Device, gateway.Index, gateway, "VAV2"));
                Assert.Equal("False", Attribute(m_events.Last().Substring("Changed ".Length), "Enable"));

                viewer.RemoveAllRows();
                Assert.Empty(grid.Rows);
            }
            finally
            {
                form.Close();
            }

            // Log file the verb writes: its first line starts "RefreshGrid ", and the user's
            // additions appear as "DeviceAdded " lines.
            string log = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".txt");
            // Registered before Main, because its timer has to fire while the verb has the viewer
            // up.
            Host.WhenShown<NetworkViewFrm>(shown =>
            {
                ToolStripMenuItem addIom = (ToolStripMenuItem)RightClick(Grid(shown), Row(Grid(shown), "D1")).Items["mnuAddIom"];
                Assert.True(addIom.Enabled);
                addIom.DropDownItems["XM07"].PerformClick();
                // Only the controller and the new XM07 are visible rows.
                Assert.Equal(2, Grid(shown).Rows.GetRowCount(DataGridViewElementStates.Visible));
                // Closing the viewer lets the verb's Main return.
                shown.Close();
            });
            Assert.Equal(0, FxBuilderHost.Program.Main(new[] { "networkviewer", Host.SampleApd, log }));
            Host.ThrowIfFailed();
            string[] lines = File.ReadAllLines(log);
            File.Delete(log);
            // The tree the verb hands to RefreshGrid marks the FX15 as taking IOMs.
            Assert.Equal("True", Attribute(lines[0].Substring("RefreshGrid ".Length), "IsIomSupported"));
            // Exactly one DeviceAdded line, and it carries the XM07 picked from the menu.
            Assert.Equal("XM07", Attribute(lines.Single(l => l.StartsWith("DeviceAdded ")).Substring("DeviceAdded ".Length), "SubType"));
        }
    }
}
