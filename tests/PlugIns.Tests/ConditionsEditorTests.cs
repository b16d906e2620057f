using System.Linq;
using System.Windows.Forms;
using JALBERIO.FX.Interop.ConditionEditor;
using JALBERIO.FX.UI.ConditionsEditor;
using Xunit;

namespace PlugIns.Tests
{
    /// <summary>
    /// The conditions editor as FX Builder runs it (009 PluginLauncher): Initialize, then LaunchPlugIn with the
    /// application profile and the conditions. Ok compiles every condition with the VB CodeDom compiler, which
    /// Mono here lacks (vbnc), so the window is left with Cancel.
    /// </summary>
    public class ConditionsEditorTests
    {
        private const string CONDITIONS =
            "<Conditions><Condition Name=\"Heating\" Description=\"Heating mode\"><Expression>%PHvac% = 1</Expression>" +
            "<RelatedElements><Element Key=\"X1\" /></RelatedElements></Condition></Conditions>";

        [Fact]
        public void TheWindowShowsTheHostsConditionsOverThePermanentEnumeratedPoints()
        {
            PluginLauncher launcher = new PluginLauncher();
            launcher.Initialize(Host.DataPath);
            string[] conditions = null, variables = null;
            Host.WhenShown<MainForm>(form =>
            {
                TreeView tree = Host.Find<TreeView>(form, "_ConditionsTreeView");
                conditions = tree.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray();
                variables = Host.Find<ListView>(form, "_lvVariables").Items.Cast<ListViewItem>().Select(i => i.Text).ToArray();
                Host.AnswerMessageBox("Yes");
                Host.Find<Button>(form, "_btnCancel").PerformClick();
            });

            string stream = CONDITIONS;
            launcher.LaunchPlugIn(Host.SampleProfile(), ref stream);
            Host.ThrowIfFailed();

            Assert.Equal(new[] { "Heating" }, conditions);
            Assert.Equal(new[] { "nciHvacMode" }, variables);
            Assert.Equal(CONDITIONS, stream);
        }
    }
}
