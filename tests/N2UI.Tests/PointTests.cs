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
            _app.Answer("FrmNumeric", f =>
            {
                N2Program.Find(f, "txtValue").Text = value;
                ((Button)N2Program.Find(f, "btnOK")).PerformClick();
            });
        }

        [Fact]
        public void ProfilePointIsReadWrittenOverriddenAndReleasedFromTheProfileTree()
        {
            _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15.PRN"));
            _app.DeviceMenu("1", "KEY_CM_DEV_EXPLORE_PROFILE");
            TreeView tree = N2Program.Get<TreeView>(_app.Get<object>("_UIProfMngr"), "_tvN2Points");

            _app.ProfileMenu(tree.Nodes[0], "KEY_CM_PRO_GROUPBYREGION");
            N2TreeNodeItem node = null;
            _app.Run(() => node = tree.Nodes[0].Nodes.Cast<TreeNode>().SelectMany(g => g.Nodes.OfType<N2TreeNodeItem>()).First(n => n.N2Point.LongName == "nvoSupplyTemp"));
            Assert.Equal("Key4", node.Parent.Name); // region 5
            _app.ProfileMenu(tree.Nodes[0], "KEY_CM_PRO_GROUPBYTYPE");
            _app.Run(() => node = tree.Nodes[0].Nodes.Cast<TreeNode>().SelectMany(g => g.Nodes.OfType<N2TreeNodeItem>()).First(n => n.N2Point.LongName == "nvoSupplyTemp"));
            Assert.Equal("Key0", node.Parent.Name); // inputs: a PRN row without "*"
            ICommProN2Point supply = node.N2Point;
            N2Point modelPoint = _app.Bus.Model.Devices[1].GetPoint(5, 1);

            // A point is read as it is selected.
            modelPoint.Value = N2BusModel.Float(24.0f);
            _app.Run(() => tree.SelectedNode = node);
            Assert.True(_app.WaitFor(() => supply.Value != null && supply.Value.ToString() == "24", 20));

            _answerEditor("23");
            _app.ProfileMenu(node, "KEY_CM_PRO_PNT_WRITE");
            Assert.True(_app.WaitFor(() => modelPoint.Value.SequenceEqual(N2BusModel.Float(23f)), 20), BitConverter.ToString(modelPoint.Value));

            _answerEditor("30");
            _app.ProfileMenu(node, "KEY_CM_PRO_PNT_OVERRIDE");
            Assert.True(_app.WaitFor(() => (modelPoint.Status & N2Device.STATUS_OVERRIDE) != 0 && modelPoint.OverrideValue.SequenceEqual(N2BusModel.Float(30f)), 20));

            // Release is offered once the point reads back overridden.
            Assert.True(_app.WaitFor(() => supply.IsOverridden, 20));
            _app.ProfileMenu(node, "KEY_CM_PRO_PNT_RELEASE");
            Assert.True(_app.WaitFor(() => (modelPoint.Status & N2Device.STATUS_OVERRIDE) == 0, 20));
            _app.Run(() => tree.SelectedNode = node.Parent);
            _app.Run(() => tree.SelectedNode = node);
            Assert.True(_app.WaitFor(() => supply.Value.ToString() == "23", 20));
            Assert.Empty(_app.Errors);
        }
    }
}
