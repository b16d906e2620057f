using System.Linq;
using System.Windows.Forms;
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
    }
}
