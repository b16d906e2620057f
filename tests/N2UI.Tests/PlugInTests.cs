using System.Linq;
using System.Windows.Forms;
using JALBERIO.FxCommProN2.FxVMAPlugin;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;
using JALBERIO.FxCommProN2.FxVMAPlugin.UI;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class PlugInTests
    {
        private readonly N2Program _app;

        public PlugInTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        [Fact]
        public void BoxFlowPlugInFromTheToolsMenuListsTheVmaOfTheNetwork()
        {
            string[] listed = null;
            _app.Answer<Mainform>(f => N2Program.Get<Button>(f, "_btnGo").PerformClick());
            _app.Answer<NetworkForm>(f =>
            {
                DataGridView grid = N2Program.Get<DataGridView>(f, "_dataGridViewNetwork");
                listed = grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[2].Value.ToString()).ToArray();
                N2Program.Get<Button>(f, "_btnCancel").PerformClick();
            });
            // Closing the wizard is confirmed.
            _app.AnswerMessageBox(DialogResult.Yes);
            _app.Click("JALBERIO.FXCommProN2.FxVMAPlugin.dll");

            Assert.Equal(new[] { "2" }, listed);
        }

        [Fact]
        public void BoxFlowWizardReadsTheTestParametersOfTheChosenVma()
        {
            IBoxFlowTestParams read = null;
            string note = null;
            _app.Answer<Mainform>(f => N2Program.Get<Button>(f, "_btnGo").PerformClick());
            // The VMA is ticked on the network page.
            _app.Answer<NetworkForm>(f => N2Program.Get<Button>(f, "_btnGo").PerformClick());
            // The parameters read (test table, then each input's record) show on the start mode page.
            _app.Answer<FxVMAsStartModeForm>(f =>
            {
                read = N2Program.Get<FxVMAWizardManager>(f, "_wizardManager").IFxVMADeviceDatas()[0].IBoxFlowTestObjects[0].BoxFlowTestParams;
                note = string.Concat(N2Program.Get<DataGridView>(f, "_dataGridViewStartPos").Rows[0].Cells[3].Value);
                N2Program.Get<Button>(f, "_btnCancel").PerformClick();
            });
            _app.AnswerMessageBox(DialogResult.Yes);
            _app.Click("JALBERIO.FXCommProN2.FxVMAPlugin.dll");

            Assert.True(read != null, string.Join(" | ", _app.Messages));
            Assert.Equal("", note);
            Assert.Equal(5, read.TestSteps);
            Assert.Equal(30, read.SettlingTime);
            Assert.Equal(90m, read.EffStrokeTime);
        }
    }
}
