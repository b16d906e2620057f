using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using JALBERIOBacDocLib;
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
    }

    public class MainWindowCustomPointsTests
    {
        [Fact]
        public void AnOnOffScheduleReadFromTheCustomPointsTreeIsWrittenBackFromItsEditor()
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
                List<string> seen = new List<string>();

                Assert.Equal(new[] { "Exception Day Calendar", "OnOff Scheduler" }, probe.CustomPoints().OrderBy(s => s).ToArray());
                probe.EditCustomPoint("OnOff Scheduler", delegate(Form dialog)
                {
                    // The editor is answered with OK, any other box noted and closed.
                    Button apply = dialog.Controls["btnApply"] as Button;
                    if (seen.Contains(dialog.GetType().Name + ":" + dialog.Text))
                        return;
                    seen.Add(dialog.GetType().Name + ":" + dialog.Text);
                    if (apply != null)
                        dialog.BeginInvoke(new MethodInvoker(apply.PerformClick));
                    else
                        dialog.DialogResult = DialogResult.OK;
                });

                // The controller held Monday and Tuesday 07:00-09:00 as two events; the editor writes them
                // back as one event of both days (day mask 2 + 4), the other nine free.
                byte[] expected = new byte[] { 7, 0, 9, 0, 3, 6 }.Concat(Enumerable.Repeat(new byte[] { 0, 0, 0, 0, 255, 0 }, 9).SelectMany(r => r)).ToArray();
                for (int i = 0; i < 500 && !ahu.CustomPoints[key].SequenceEqual(expected); i++)
                {
                    System.Windows.Forms.Application.DoEvents();
                    System.Threading.Thread.Sleep(20);
                }
                Assert.Equal(new[] { "FrmSchedulerEditor:On Off Scheduler" }, seen);
                Assert.Equal(expected, ahu.CustomPoints[key]);
                Assert.True(probe.Exit());
            }
            finally
            {
                Directory.SetCurrentDirectory(previous);
            }
        }
    }
}
