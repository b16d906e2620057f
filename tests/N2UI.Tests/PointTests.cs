/*
 * Exercises reading, writing, overriding and releasing points from the device profile tree of the
 * program under test, checking each step against the simulated bus model. A sample profile is
 * loaded by answering the file dialog before the device menu's explore command opens it. Tree
 * nodes are found by long name inside Run, and the value editor's answer is queued before the
 * profile menu command that opens it. Every bus effect is awaited with WaitFor rather than checked
 * at once.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI;
using N2Bus;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class PointTests
    {
        private readonly N2Program _app;

        public PointTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        /// <summary>The value editor the handler opens gets the value typed in and OK pressed.</summary>
        private void _answerEditor(string value)
        {
            // The editor is matched by form name, and its controls are found with Find, not typed
            // Get.
            _app.Answer("FrmNumeric", f =>
            {
                N2Program.Find(f, "txtValue").Text = value;
                ((Button)N2Program.Find(f, "btnOK")).PerformClick();
            });
        }

        [Fact]
        public void ProfilePointIsReadWrittenOverriddenAndReleasedFromTheProfileTree()
        {
            // The file dialog answer has to be in place before the explore command opens the
            // dialog.
            _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15.PRN"));
            _app.DeviceMenu("1", "KEY_CM_DEV_EXPLORE_PROFILE");
            // The tree is read from the profile manager's private field.
            TreeView tree = N2Program.Get<TreeView>(_app.Get<object>("_UIProfMngr"), "_tvN2Points");

            _app.ProfileMenu(tree.Nodes[0], "KEY_CM_PRO_GROUPBYREGION");
            N2TreeNodeItem node = null;
            // Items sit one level under the group nodes, so the search flattens the groups'
            // children; Run does this on the UI thread.
            _app.Run(() => node = tree.Nodes[0].Nodes.Cast<TreeNode>().SelectMany(g => g.Nodes.OfType<N2TreeNodeItem>()).First(n => n.N2Point.LongName == "nvoSupplyTemp"));
            Assert.Equal("Key4", node.Parent.Name); // region 5
            _app.ProfileMenu(tree.Nodes[0], "KEY_CM_PRO_GROUPBYTYPE");
            _app.Run(() => node = tree.Nodes[0].Nodes.Cast<TreeNode>().SelectMany(g => g.Nodes.OfType<N2TreeNodeItem>()).First(n => n.N2Point.LongName == "nvoSupplyTemp"));
            Assert.Equal("Key0", node.Parent.Name); // inputs: a PRN row without "*"
            ICommProN2Point supply = node.N2Point;
            // The matching model point of device 1, region 5, number 1, where the test sets and
            // checks raw values.
            N2Point modelPoint = _app.Bus.Model.Devices[1].GetPoint(5, 1);

            // A point is read as it is selected.
            modelPoint.Value = N2BusModel.Float(24.0f);
            // The model value is set first because selecting the node reads the point.
            _app.Run(() => tree.SelectedNode = node);
            Assert.True(_app.WaitFor(() => supply.Value != null && supply.Value.ToString() == "24", 20));

            // Queued before the write command, which opens the editor.
            _answerEditor("23");
            _app.ProfileMenu(node, "KEY_CM_PRO_PNT_WRITE");
            // On failure, the message shows the model's raw bytes.
            Assert.True(_app.WaitFor(() => modelPoint.Value.SequenceEqual(N2BusModel.Float(23f)), 20), BitConverter.ToString(modelPoint.Value));

            _answerEditor("30");
            _app.ProfileMenu(node, "KEY_CM_PRO_PNT_OVERRIDE");
            // An override has to set the status bit and also store the value 30 as the override
            // value.
            Assert.True(_app.WaitFor(() => (modelPoint.Status & N2Device.STATUS_OVERRIDE) != 0 && modelPoint.OverrideValue.SequenceEqual(N2BusModel.Float(30f)), 20));

            // Release is offered once the point reads back overridden.
            Assert.True(_app.WaitFor(() => supply.IsOverridden, 20));
            _app.ProfileMenu(node, "KEY_CM_PRO_PNT_RELEASE");
            Assert.True(_app.WaitFor(() => (modelPoint.Status & N2Device.STATUS_OVERRIDE) == 0, 20));
            // Moving the selection away and back makes the tree read the point again; after
            // release it shows the written 23, not the override 30.
            _app.Run(() => tree.SelectedNode = node.Parent);
            _app.Run(() => tree.SelectedNode = node);
            Assert.True(_app.WaitFor(() => supply.Value.ToString() == "23", 20));
            // Errors is shared with the handlers, so any exception caught during the steps fails
            // the test here.
            Assert.Empty(_app.Errors);
        }

        /// <summary>Numeric points of an explored .apd profile (temp_p, on the device as region 5 floats).</summary>
        [Fact]
        public void ApdProfilePointReadsBackTheValueWrittenAndOverridden()
        {
            _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "AHUSampleN2.apd"));
            _app.DeviceMenu("1", "KEY_CM_DEV_EXPLORE_PROFILE");
            object profile = _app.Get<object>("_UIProfMngr");
            // Kept outside the try so the finally can discard the loaded profile even when an
            // assert fails.
            IN2Device device = N2Program.Get<IN2Device>(profile, "_currentDevice");
            try
            {
                TreeView tree = N2Program.Get<TreeView>(profile, "_tvN2Points");
                N2TreeNodeItem[] nodes = null;
                // All flattens the whole tree, so points are found whatever the grouping.
                _app.Run(() => nodes = All(tree.Nodes).OfType<N2TreeNodeItem>().ToArray());
                N2TreeNodeItem setpoint = nodes.First(n => n.N2Point.LongName == "nciSetpoint"), space = nodes.First(n => n.N2Point.LongName == "nviSpaceTemp");

                _answerEditor("22.5");
                _app.ProfileMenu(setpoint, "KEY_CM_PRO_PNT_WRITE");
                // Compared through _is, because the shown value is the unrounded presentation
                // value.
                Assert.True(_app.WaitFor(() => _is(setpoint.N2Point.Value, 22.5), 20), setpoint.N2Point.Value.ToString());
                _app.Run(() => tree.SelectedNode = space);
                Assert.True(_app.WaitFor(() => space.N2Point.IsValueValid, 20));
                _answerEditor("35");
                _app.ProfileMenu(space, "KEY_CM_PRO_PNT_OVERRIDE");
                Assert.True(_app.WaitFor(() => space.N2Point.IsOverridden && _is(space.N2Point.Value, 35), 20), space.N2Point.Value.ToString());

                // An enum point (nciHvacMode, on the device as a region 6 integer; permanent: written only).
                N2TreeNodeItem mode = nodes.First(n => n.N2Point.LongName == "nciHvacMode");
                // The enum editor is answered by choosing the state's display text and pressing
                // its set button.
                _app.Answer("FrmEnum", f =>
                {
                    ComboBox states = (ComboBox)N2Program.Find(f, "cmbStates");
                    states.SelectedItem = "(3,HVAC_COOL)";
                    ((Button)N2Program.Find(f, "setValueBt")).PerformClick();
                });
                _app.ProfileMenu(mode, "KEY_CM_PRO_PNT_WRITE");
                Assert.True(_app.WaitFor(() => mode.N2Point.Value.ToString() == "(3,HVAC_COOL)", 20), mode.N2Point.Value.ToString());
                Assert.Empty(_app.Errors);
            }
            finally
            {
                // The other tests explore the FX15 from its .prn.
                _app.Run(() => device.DiscardProfile());
            }
        }

        /// <summary>The value as the details view shows it (°C, unrounded: 22.4999999999998 is not 22.5).</summary>
        private static bool _is(JALBERIO.Common.Types.IValue value, double expected)
        {
            // Both sides are compared as text: 22.4999999999998 gives different text from 22.5 and
            // fails.
            return ((JALBERIO.Common.Types.INumericValue)value).PresentationValue.ToString() == expected.ToString();
        }

        internal static TreeNode[] All(TreeNodeCollection nodes)
        {
            // Each node is followed by all its descendants, depth first, through recursion over
            // Nodes.
            return nodes.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(All(n.Nodes))).ToArray();
        }
    }
}
