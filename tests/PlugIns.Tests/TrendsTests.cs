using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.FX.Interop.Trends;
using JALBERIO.FX.UI.Trends;
using Xunit;

namespace PlugIns.Tests
{
    /// <summary>
    /// The trends plug-in as FX Builder runs it (018 TrendsInterop): Initialize with the device, LaunchPlugIn (the
    /// trends window) gives the trends area back; Compile turns the application with that area into the trends tables.
    /// </summary>
    public class TrendsTests
    {
        [Fact]
        public void TrendsEditedInTheWindowComeBackAndCompileToTheTrendsTables()
        {
            TrendsInterop trends = new TrendsInterop();
            trends.Initialize(Host.DataPath, "FX15", "V2_0");
            Host.WhenShown<frmMain>(form =>
            {
                // Columns: point, data type, unit, user name, mode, sample period, start and stop condition.
                DataGridView grid = Host.Find<DataGridView>(form, "dgvTrends");
                TypeInto(grid.Rows[0].Cells[3], "SupplyTempLog");
                TypeInto(grid.Rows[0].Cells[5], "30");
                // A click on its start condition sets one: the first enumerated point's first state, OK.
                Host.WhenShown<frmCondition>(dialog => Host.Find<Button>(dialog, "btnOK").PerformClick());
                Click(grid, grid.Rows[0].Cells[6]);
                Assert.Equal("nciHvacMode <> HVAC_AUTO", grid.Rows[0].Cells[6].FormattedValue);
                Host.Find<Button>(form, "btnOK").PerformClick();
            });

            string trendStream = "";
            trends.LaunchPlugIn(Host.SampleApplication().OuterXml, ref trendStream);
            Host.ThrowIfFailed();

            XmlDocument area = new XmlDocument();
            area.LoadXml(trendStream);
            Assert.Equal("SI", area.DocumentElement.GetAttribute("TrendUoM"));
            XmlElement renamed = (XmlElement)area.SelectSingleNode("Trends_Area/Trends/Trend[@DisplayName='SupplyTempLog']");
            Assert.Equal("PGeneric_Profile\\NVS\\NV2", renamed.GetAttribute("ItemKey"));
            Assert.Equal("30", renamed.GetAttribute("SamplePeriod"));
            Assert.NotNull(renamed.SelectSingleNode("StartCondition[@ItemKey='PGeneric_Profile\\CPS\\CP2'][@Value='0']"));
            // The analog point's log-on-change trend keeps its mode, its period and its start condition.
            XmlElement onChange = (XmlElement)area.SelectSingleNode("Trends_Area/Trends/Trend[@ItemKey='PGeneric_Profile\\NVS\\NV1']");
            Assert.Equal("1", onChange.GetAttribute("TrendMode"));
            Assert.Equal("1", onChange.GetAttribute("SamplePeriod"));
            Assert.NotNull(onChange.SelectSingleNode("StartCondition[@ItemKey='PGeneric_Profile\\CPS\\CP2']"));
            Assert.Equal("90", area.SelectSingleNode("Trends_Area/TrendEvent/States/State/Parameters/Param[@Key='10']/@Value").Value);

            // FX Builder keeps the area in the application and compiles it with the points' references (a new instance).
            XmlDocument app = Host.SampleApplication();
            app.DocumentElement.ReplaceChild(app.ImportNode(area.DocumentElement, true), app.SelectSingleNode("/*/Trends_Area"));
            XmlDocumentFragment points = app.CreateDocumentFragment();
            points.InnerXml = "<ApplicationPoints><Point Key='PGeneric_Profile\\NVS\\NV1' Reference='2000' Type='105' />" +
                "<Point Key='PGeneric_Profile\\NVS\\NV2' Reference='2001' Type='105' />" +
                "<Point Key='PGeneric_Profile\\CPS\\CP2' Reference='6001' Type='108' /></ApplicationPoints><DevicePoints />";
            app.DocumentElement.AppendChild(points);
            string hex = "";
            trends = new TrendsInterop();
            trends.Initialize(Host.DataPath, "FX15", "V2_0");
            trends.Compile(app.OuterXml, 0, ref hex);
            // Header (1, trend option: buffer full broadcast, end mode stop; two trends, two conditions, 52 bytes, the
            // services' default priorities), then each trend (mode, point reference, start condition, name offset), the
            // conditions (one byte each on CP2: the new one on 0, the kept one equal to 1), and after ";" the buffer
            // full percentage, periods and names.
            Assert.Equal("011802020034" + "00000000112200340000" + "00000000" +
                         "0200200100FF0000" + "0100200001FF000E" + "2200600100FFFFFF" + "2100600101FFFFFF" +
                         ";5A000000" + "001E0001" + "537570706C7954656D704C6F6700" + "53706163652074656D706572617475726500", hex);
        }

        [Fact]
        public void OkKeepsTheStoredUnitSystemAndAClearedTrendName()
        {
            TrendsInterop trends = new TrendsInterop();
            trends.Initialize(Host.DataPath, "FX15", "V2_0");
            XmlDocument app = Host.SampleApplication();
            ((XmlElement)app.SelectSingleNode("/*/Trends_Area")).SetAttribute("TrendUoM", "US");
            string name = null;
            Host.WhenShown<frmMain>(form =>
            {
                // No unit system is picked from the unit column's menu; the first trend's name is cleared.
                DataGridView grid = Host.Find<DataGridView>(form, "dgvTrends");
                name = (string)grid.Rows[0].Cells[3].Value;
                TypeInto(grid.Rows[0].Cells[3], "");
                Host.Find<Button>(form, "btnOK").PerformClick();
            });

            string trendStream = "";
            trends.LaunchPlugIn(app.OuterXml, ref trendStream);
            Host.ThrowIfFailed();

            XmlDocument area = new XmlDocument();
            area.LoadXml(trendStream);
            Assert.Equal("US", area.DocumentElement.GetAttribute("TrendUoM"));
            Assert.Equal(name, ((XmlElement)area.SelectSingleNode("Trends_Area/Trends/Trend")).GetAttribute("DisplayName"));
        }

        [Fact]
        public void TheNotificationWindowKeepsTheLastContactClicked()
        {
            TrendsInterop trends = new TrendsInterop();
            trends.Initialize(Host.DataPath, "FX15", "V2_0");
            XmlDocument app = Host.SampleApplication();
            // Three contacts outside groups, each with an e-mail address.
            app.SelectSingleNode("/*/Services_Area/AddressBook").InnerXml =
                "<Contact><Name>Caretaker</Name><Key>C1</Key><Properties><Property><ServiceID>F3</ServiceID><Address>caretaker@example.com</Address></Property></Properties></Contact>" +
                "<Contact><Name>Engineer</Name><Key>C2</Key><Properties><Property><ServiceID>F3</ServiceID><Address>engineer@example.com</Address></Property></Properties></Contact>" +
                "<Contact><Name>Manager</Name><Key>C3</Key><Properties><Property><ServiceID>F3</ServiceID><Address>manager@example.com</Address></Property></Properties></Contact>";
            Host.WhenShown<frmMain>(form =>
            {
                DataGridView states = Host.Find<DataGridView>(form, "dgvBufferFull");
                // A right click on its e-mail cell (the grid's mouse up there), Edit Notification... in the menu shown.
                typeof(DataGridView).GetMethod("OnCellMouseUp", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(states, new object[]
                    { new DataGridViewCellMouseEventArgs(2, 0, 5, 5, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)) });
                // The window opens with the first contact ticked; the third's box and then the second's are clicked, then
                // the second's name, OK.
                Host.WhenShown<FrmNotification>(dialog =>
                {
                    DataGridView contacts = Host.Find<DataGridView>(dialog, "dgvContacts");
                    Click(contacts, contacts.Rows[2].Cells[0]);
                    Click(contacts, contacts.Rows[1].Cells[0]);
                    Click(contacts, contacts.Rows[1].Cells[1]);
                    Host.Find<Button>(dialog, "btnOk").PerformClick();
                });
                // The menu, built for the click and shown unnamed, is found among Mono's tool strips.
                ContextMenuStrip menu = ((System.Collections.Generic.List<WeakReference>)typeof(ToolStripManager)
                    .GetField("toolstrips", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null))
                    .Select(strip => strip.Target).OfType<ContextMenuStrip>().Last(strip => strip.Visible);
                menu.Items.Cast<ToolStripItem>().Single(item => item.Text == "Edit Notification...").PerformClick();
                Host.Find<Button>(form, "btnOK").PerformClick();
            });

            string trendStream = "";
            trends.LaunchPlugIn(app.OuterXml, ref trendStream);
            Host.ThrowIfFailed();
            XmlDocument area = new XmlDocument();
            area.LoadXml(trendStream);
            Assert.Equal("C2", area.SelectSingleNode("Trends_Area/TrendEvent/States/State/Notifications/Notification[@ServiceID='F3']/@DestinationKey").Value);
        }

        /// <summary>A left click in the middle of the cell, as the grid takes it.</summary>
        private static void Click(DataGridView grid, DataGridViewCell cell)
        {
            Rectangle bounds = grid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, false);
            MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, bounds.X + bounds.Width / 2, bounds.Y + bounds.Height / 2, 0);
            foreach (string method in new[] { "OnMouseDown", "OnMouseUp", "OnMouseClick" })
                typeof(DataGridView).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(grid, new object[] { e });
        }

        /// <summary>A click into the cell, the text typed into its editor, the edit ended.</summary>
        private static void TypeInto(DataGridViewCell cell, string text)
        {
            cell.DataGridView.CurrentCell = cell;
            cell.DataGridView.BeginEdit(true);
            cell.DataGridView.EditingControl.Text = text;
            cell.DataGridView.EndEdit();
        }
    }
}
