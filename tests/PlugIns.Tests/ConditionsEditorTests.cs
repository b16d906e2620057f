using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.FX.Interop.ConditionEditor;
using JALBERIO.FX.UI.ConditionsEditor;
using Xunit;

namespace PlugIns.Tests
{
    /// <summary>
    /// The conditions editor as FX Builder runs it (009 PluginLauncher): Initialize, then LaunchPlugIn with the
    /// application profile and the conditions. Add and Ok compile the conditions with the VB CodeDom compiler (Mono
    /// runs vbnc from PATH: .ci/bin/vbnc).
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

        [Fact]
        public void AConditionAddedInTheWindowCompilesAndComesBack()
        {
            PluginLauncher launcher = new PluginLauncher();
            launcher.Initialize(Host.DataPath);
            Host.WhenShown<MainForm>(form =>
            {
                try
                {
                    // New... on the conditions' root, then the name and the expression, Add, Ok.
                    ((ToolStripMenuItem)typeof(MainForm).GetField("addToolStripMenuItem", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form)).PerformClick();
                    Host.Find<TextBox>(form, "txtConditionName").Text = "Cooling";
                    Control syntax = Host.Find<Control>(form, "_txtSyntax");
                    syntax.Focus();
                    syntax.Text = "nciHvacMode = 3x";
                    // Add (the click focuses the button: the expression is colored) rejects it; it is corrected in place.
                    Button add = Host.Find<Button>(form, "btnApply");
                    add.Focus();
                    Timer answering = Host.AnswerMessageBox("OK");
                    add.PerformClick();
                    answering.Stop();
                    Assert.True(syntax.Focused);
                    foreach (int key in new[] { 35, 8, 8, 8, 8, '=', ' ', '3' }) // End, BackSpace, characters
                        Type(syntax, key == 35 ? 0x100 : 0x102, key);
                    syntax.Refresh();
                    Click(form, "btnApply", "OK");
                    // Mono asks whether to exit as soon as Ok sets the DialogResult (see Host.AnswerMessageBox).
                    Click(form, "_btnOk", "Yes");
                }
                catch
                {
                    // The window asks before it closes otherwise: leave it by Cancel, Yes.
                    Host.AnswerMessageBox("Yes");
                    Host.Find<Button>(form, "_btnCancel").PerformClick();
                    throw;
                }
            });

            string stream = "";
            launcher.LaunchPlugIn(Host.SampleProfile(), ref stream);
            Host.ThrowIfFailed();

            XmlDocument conditions = new XmlDocument();
            conditions.LoadXml(stream);
            Assert.Equal("%PGeneric_Profile\\CPS\\CP2% = 3", conditions.SelectSingleNode("//Condition[@Name='Cooling']/Expression").InnerText);
        }

        /// <summary>A key (WM_KEYDOWN) or character (WM_CHAR) as the window system hands it to the control.</summary>
        private static void Type(Control box, int message, int code)
        {
            Message m = Message.Create(box.Handle, message, (System.IntPtr)code, System.IntPtr.Zero);
            typeof(Control).GetMethod("WndProc", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(box, new object[] { m });
        }

        /// <summary>
        /// Clicks the button and answers the box it shows; a syntax error fails the test with the window's error list.
        /// </summary>
        private static void Click(Form form, string button, string answer)
        {
            Timer answering = Host.AnswerMessageBox(answer);
            Host.Find<Button>(form, button).PerformClick();
            answering.Stop();
            string[] errors = Host.Find<ListView>(form, "lvErrors").Items.Cast<ListViewItem>().Select(i => i.Text).ToArray();
            if (errors.Length > 0)
                throw new System.InvalidOperationException(string.Join(" | ", errors));
        }
    }
}
