using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI;
using JALBERIO.UI.UserControls.TableDataGridView;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class CustomPointTests
    {
        private readonly N2Program _app;

        public CustomPointTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        /// <summary>
        /// The FX15 explored from an .apd whose N2 profile holds a custom point (the holiday period, record 6002):
        /// the Custom points tab lists it, selected it is read from the device (Dec 24 - Jan 2); its context menu's
        /// edit opens the struct editor, a field changed there (end_day 2 -> 3) is written to the device's record
        /// and read back into the point.
        /// </summary>
        [Fact]
        public void CustomPointEditedInTheProfileViewIsWrittenToTheDeviceRecord()
        {
            IN2Device device = null;
            try
            {
                _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUSampleN2.apd"));
                _app.DeviceMenu("1", "KEY_CM_DEV_EXPLORE_PROFILE");
                object profile = _app.Get<object>("_UIProfMngr");
                device = N2Program.Get<IN2Device>(profile, "_currentDevice");
                TreeView tree = N2Program.Get<TreeView>(profile, "_tvCustomPoints");
                N2TreeNodeItem node = null;
                _app.Run(() => node = tree.Nodes.Count > 0 ? tree.Nodes[0].Nodes.OfType<N2TreeNodeItem>().SingleOrDefault() : null);
                Assert.True(node != null, string.Join("; ", _app.Messages));
                ICommProCustomPoint holiday = Assert.IsAssignableFrom<ICommProCustomPoint>(node.N2Point);
                Assert.Equal("nciHoliday", holiday.LongName);
                Assert.Equal("6002", holiday.RecordID);

                // The Custom points tab to the front.
                _app.Run(() =>
                {
                    object tabs = N2Program.Get<object>(profile, "_TabProfileView");
                    tabs.GetType().GetProperty("SelectedTabIndex").SetValue(tabs, 1);
                });

                // The editor (of the value read as the point was selected): the end_day row double-clicked,
                // 3 typed in its value editor, then Set value.
                string read = null;
                _app.Answer("FrmStructItem", f =>
                {
                    read = holiday.Value.ToString();
                    JALBERIOGrid grid = (JALBERIOGrid)N2Program.Find(f, "jalberioGrid1");
                    DataGridViewRow row = grid.Rows.Cast<DataGridViewRow>().Single(r => ((IItem)((JALBERIOGridRow)r).BoundItem).Name == "end_day");
                    _app.Answer("FrmNumeric", n =>
                    {
                        N2Program.Find(n, "txtValue").Text = "3";
                        ((Button)N2Program.Find(n, "btnOK")).PerformClick();
                    });
                    object dataGrid = typeof(JALBERIOGrid).GetField("DataGrid", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(grid);
                    typeof(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(dataGrid, new object[] { new DataGridViewCellEventArgs(1, row.Index) });
                    ((Button)N2Program.Find(f, "setValueBt")).PerformClick();
                });
                _app.ProfileMenu(node, N2Program.Get<System.Resources.ResourceManager>(profile, "_rsM").GetString("KEY_CM_PRO_CUSPNT_EDIT"));
                Assert.True(read != null && read.StartsWith("{12 24 1 2 "), read);

                byte[] record = null;
                Assert.True(_app.WaitFor(() => (record = _app.Bus.Model.Devices[1].Records[0x6002])[3] == 3, 20), string.Join("; ", _app.Messages));
                Assert.Equal(new byte[] { 12, 24, 1, 3, 1 }, record);
                Assert.True(_app.WaitFor(() => holiday.Value.ToString().StartsWith("{12 24 1 3 "), 20), holiday.Value.ToString());
                Assert.Empty(_app.Errors);
            }
            finally
            {
                // The other tests explore the FX15 from its .prn (an explored .apd profile would be reloaded instead).
                if (device != null)
                    _app.Run(() => device.DiscardProfile());
            }
        }
    }
}
