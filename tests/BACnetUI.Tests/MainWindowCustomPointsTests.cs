using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using JALBERIOBacDocLib;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.UI.Application.Graphics;
using Xunit;

namespace BACnetUI.Tests
{
    public partial class MainWindowProbe
    {
        /// <summary>The custom items of the FX custom points tree.</summary>
        public string[] CustomPoints()
        {
            TreeView tree = _all<TreeView>(_form).First(t => t.GetType().Name == "FxCustomProfileTreeView");
            return tree.Nodes.Cast<TreeNode>().SelectMany(n => n.Nodes.OfType<FxCustomPointTreeNodeItem>()).Select(n => n.Text).ToArray();
        }

        /// <summary>
        /// Right click on the custom item in the FX custom points tree, "Edit" of the menu the tree builds
        /// for it: the item is read from the controller and its editor opens, which onEditor answers.
        /// </summary>
        public void EditCustomPoint(string itemText, Action<Form> onEditor)
        {
            TreeView tree = _all<TreeView>(_form).First(t => t.GetType().Name == "FxCustomProfileTreeView");
            FxCustomPointTreeNodeItem node = tree.Nodes.Cast<TreeNode>().SelectMany(n => n.Nodes.OfType<FxCustomPointTreeNodeItem>()).First(n => n.Text == itemText);
            Type menuType = tree.GetType().Assembly.GetType("JALBERIO.FXCommProBacNet.UI.Application.Profile.FxCustomProfileContextMenu");
            object menu = Activator.CreateInstance(menuType, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null,
                new object[] { _field(tree, "_uiProfileManager"), node.Object, null }, null);
            List<ToolStripItem> items = new List<ToolStripItem>();
            _flatten(((ContextMenuStrip)_field(menu, "_cxMenu")).Items, items);
            // The wait form closes itself once the item is read.
            _answer(delegate(Form dialog)
            {
                if (dialog.GetType().Name != "frmScanning")
                    onEditor(dialog);
            }, null, items.First(i => i.Text == "Edit"));
        }

        /// <summary>
        /// A scheduler control's context menu (its field menuField), menu > item, as the right click
        /// shows it; the calendar's selection or the selected event is set before.
        /// </summary>
        public static void ClickSchedulerMenu(Control scheduler, string menuField, string menu, string item)
        {
            ContextMenu context = (ContextMenu)_field(scheduler, menuField);
            context.MenuItems.Cast<MenuItem>().First(m => m.Text == menu).MenuItems.Cast<MenuItem>().First(m => m.Text == item).PerformClick();
        }
    }

    public class MainWindowCustomPointsTests
    {
        [Fact]
        public void SchedulesAndTheCalendarReadFromTheCustomPointsTreeAreWrittenBackFromTheirEditors()
        {
            string previous = Directory.GetCurrentDirectory();
            try
            {
                MainWindowProbe probe = new MainWindowProbe();
                probe.Start();
                probe.OpenConnectionAndScan();
                probe.ExploreProfile(1001);
                BacDocDevice ahu = BacDocNetwork.Current.FindDevice(1001);
                string key = ahu.FindObjectByName("HeatingProgram").Identifier.ToString("X8") + ":0001C1";
                string calendarKey = ahu.FindObjectByName("Holidays").Identifier.ToString("X8") + ":0002C2";
                string weeklyKey = ahu.FindObjectByName("OccupancyProgram").Identifier.ToString("X8") + ":0003C0";
                byte[] weekly = (byte[])ahu.CustomPoints[weeklyKey].Clone();
                List<OperationStatus> writes = new List<OperationStatus>();
                probe.ServicesManager().ServiceCompletedEvent += (s, e) => { if (e.type == ServiceType.eWriteFxCustomItem) writes.Add(e.OperationStatus); };
                List<string> seen = new List<string>();
                // The item's editor: change edits its scheduler control, then OK; any other box is
                // noted and closed, and the editor cancelled.
                Action<string, Action<Control>> edit = delegate(string itemText, Action<Control> change)
                {
                    probe.EditCustomPoint(itemText, delegate(Form dialog)
                    {
                        Button apply = dialog.Controls["btnApply"] as Button;
                        if (seen.Contains(dialog.GetType().Name + ":" + dialog.Text))
                            return;
                        seen.Add(dialog.GetType().Name + ":" + dialog.Text);
                        if (apply != null)
                        {
                            change(dialog.Controls.Cast<Control>().Last());
                            dialog.BeginInvoke(new MethodInvoker(apply.PerformClick));
                            return;
                        }
                        dialog.DialogResult = DialogResult.OK;
                        Form editor = System.Windows.Forms.Application.OpenForms.Cast<Form>().First(f => f.GetType().Name == "FrmSchedulerEditor");
                        editor.BeginInvoke(new MethodInvoker(delegate { editor.DialogResult = DialogResult.Cancel; }));
                    });
                };
                Func<string, byte[], byte[]> arrived = delegate(string pointKey, byte[] expected)
                {
                    for (int i = 0; i < 500 && !ahu.CustomPoints[pointKey].SequenceEqual(expected); i++)
                    {
                        System.Windows.Forms.Application.DoEvents();
                        System.Threading.Thread.Sleep(20);
                    }
                    return ahu.CustomPoints[pointKey];
                };

                Assert.Equal(new[] { "Exception Day Calendar", "OnOff Scheduler", "Weekly Scheduler" }, probe.CustomPoints().OrderBy(s => s).ToArray());
                edit("OnOff Scheduler", delegate(Control scheduler) { });
                // The controller held Monday and Tuesday 07:00-09:00 as two events; the editor writes them
                // back as one event of both days (day mask 2 + 4), the other nine free.
                byte[] expectedOnOff = new byte[] { 7, 0, 9, 0, 3, 6 }.Concat(Enumerable.Repeat(new byte[] { 0, 0, 0, 0, 255, 0 }, 9).SelectMany(r => r)).ToArray();
                Assert.Equal(expectedOnOff, arrived(key, expectedOnOff));

                // 6 January made a holiday in the calendar (shown in the twelve months from this one):
                // written before the 24-26 December the controller held, the other 23 periods free.
                DateTime epiphany = new DateTime(DateTime.Today.Month > 1 ? DateTime.Today.Year + 1 : DateTime.Today.Year, 1, 6);
                edit("Exception Day Calendar", delegate(Control scheduler)
                {
                    object calendar = scheduler.GetType().GetField("MonthlyCalendar", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(scheduler);
                    calendar.GetType().GetProperty("SelectedDateBegin").SetValue(calendar, epiphany);
                    calendar.GetType().GetProperty("SelectedDateEnd").SetValue(calendar, epiphany.AddDays(1));
                    MainWindowProbe.ClickSchedulerMenu(scheduler, "StatusContextMenu", "Status", "Holiday");
                });
                byte[] expectedCalendar = new byte[] { 1, 6, 1, 6, 1, 12, 24, 12, 26, 1 }.Concat(Enumerable.Repeat(new byte[] { 0, 0, 0, 0, 255 }, 23).SelectMany(r => r)).ToArray();
                Assert.Equal(expectedCalendar, arrived(calendarKey, expectedCalendar));

                // The weekly group's Monday-Friday 07:00-18:00 event changed from occupied to standby (3).
                edit("Weekly Scheduler", delegate(Control scheduler)
                {
                    object resources = scheduler.GetType().GetField("ResSched", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(scheduler);
                    foreach (object appointment in (System.Collections.IEnumerable)resources.GetType().GetProperty("Appointments").GetValue(resources))
                        appointment.GetType().GetProperty("Selected").SetValue(appointment, true);
                    MainWindowProbe.ClickSchedulerMenu(scheduler, "EventContextMenu", "Change Status", "Standby");
                });
                weekly[3] = 3;
                Assert.Equal(weekly, arrived(weeklyKey, weekly));
                // Each write is reported done.
                Assert.True(probe.PumpUntil(() => writes.Count == 3));
                Assert.Equal(new[] { OperationStatus.eSuccess, OperationStatus.eSuccess, OperationStatus.eSuccess }, writes.ToArray());
                Assert.Equal(new[] { "FrmSchedulerEditor:On Off Scheduler", "FrmSchedulerEditor:Exception Days Calendar", "FrmSchedulerEditor:Week Occupancy Scheduler" }, seen);
                Assert.True(probe.Exit());
            }
            finally
            {
                Directory.SetCurrentDirectory(previous);
            }
        }
    }
}
