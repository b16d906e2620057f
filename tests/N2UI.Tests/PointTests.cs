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

        /// <summary>An item of the profile tree's context menu, as its click reaches the profile manager.</summary>
        private void _menu(eUIOperationType operation)
        {
            object profile = _app.Get<object>("_UIProfMngr");
            _app.Run(() => profile.GetType().GetMethod("HandleCtxMenuSelectedOperation", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(profile, new object[] { operation }));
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
            _app.Select("1");
            _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15.PRN"));
            _app.Operate(eUIOperationType.ExploreProfile);
            TreeView tree = N2Program.Get<TreeView>(_app.Get<object>("_UIProfMngr"), "_tvN2Points");

            _menu(eUIOperationType.UI_ProfileMgr_GroupByRegion);
            N2TreeNodeItem node = null;
            _app.Run(() => node = tree.Nodes[0].Nodes.Cast<TreeNode>().SelectMany(g => g.Nodes.OfType<N2TreeNodeItem>()).First(n => n.N2Point.LongName == "nvoSupplyTemp"));
            Assert.Equal("Key4", node.Parent.Name); // region 5
            _menu(eUIOperationType.UI_ProfileMgr_GroupByType);
            _app.Run(() => node = tree.Nodes[0].Nodes.Cast<TreeNode>().SelectMany(g => g.Nodes.OfType<N2TreeNodeItem>()).First(n => n.N2Point.LongName == "nvoSupplyTemp"));
            Assert.Equal("Key0", node.Parent.Name); // inputs: a PRN row without "*"
            _app.Run(() => tree.SelectedNode = node);
            ICommProN2Point supply = node.N2Point;
            N2Point modelPoint = _app.Bus.Model.Devices[1].GetPoint(5, 1);

            modelPoint.Value = N2BusModel.Float(24.0f);
            _menu(eUIOperationType.PointRead);
            Assert.True(_app.WaitFor(() => supply.Value != null && supply.Value.ToString() == "24", 20));

            _answerEditor("23");
            _menu(eUIOperationType.PointWrite);
            Assert.True(_app.WaitFor(() => modelPoint.Value.SequenceEqual(N2BusModel.Float(23f)), 20), BitConverter.ToString(modelPoint.Value));

            _answerEditor("30");
            _menu(eUIOperationType.PointOverride);
            Assert.True(_app.WaitFor(() => (modelPoint.Status & N2Device.STATUS_OVERRIDE) != 0 && modelPoint.OverrideValue.SequenceEqual(N2BusModel.Float(30f)), 20));

            _menu(eUIOperationType.PointRelease);
            Assert.True(_app.WaitFor(() => (modelPoint.Status & N2Device.STATUS_OVERRIDE) == 0, 20));
            _menu(eUIOperationType.PointRead);
            Assert.True(_app.WaitFor(() => supply.Value.ToString() == "23", 20));
            Assert.Empty(_app.Errors);
        }
    }
}
