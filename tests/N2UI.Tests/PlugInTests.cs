/*
 * Drives the box flow plug-in wizard of the program under test against the simulated N2 bus and
 * checks what its pages read and what the simulated VMA ends up holding. The Answer calls are
 * registered before Click, which opens the plug-in from its menu entry, so they act as handlers
 * taken up in the order the wizard shows its forms: main form, network page, start mode, test
 * parameters, testing, results. Values are captured inside those callbacks into locals and
 * asserted only after Click returns. The last test calls the text export directly, with an empty
 * device list and a temporary folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.FxVMAPlugin.Export;
using JALBERIO.FxCommProN2.FxVMAPlugin;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;
using JALBERIO.FxCommProN2.FxVMAPlugin.UI;
using Xunit;

namespace N2UI.Tests
{
    /// <summary>
    /// xUnit gives every test class in the "N2 program" collection the same shared N2Program
    /// fixture through the constructor, and tests in one collection never run in parallel.
    /// </summary>
    [Collection("N2 program")]
    public class PlugInTests
    {
        private readonly N2Program _app;

        public PlugInTests(N2Program app)
        {
            _app = app;
            // Each test first connects and scans, so the bus devices are known before the wizard
            // lists them.
            _app.ConnectAndScan();
        }

        [Fact]
        public void BoxFlowPlugInFromTheToolsMenuListsTheVmaOfTheNetwork()
        {
            // This stays null if the network page never appears, and the final Assert.Equal then
            // fails.
            string[] listed = null;
            _app.Answer<Mainform>(f => N2Program.Get<Button>(f, "_btnGo").PerformClick());
            _app.Answer<NetworkForm>(f =>
            {
                DataGridView grid = N2Program.Get<DataGridView>(f, "_dataGridViewNetwork");
                // Takes the third cell of each row, which holds the address the VMA is listed
                // under.
                listed = grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[2].Value.ToString()).ToArray();
                // Cancel on a wizard page asks for confirmation, which AnswerMessageBox answers
                // with Yes.
                N2Program.Get<Button>(f, "_btnCancel").PerformClick();
            });
            // Closing the wizard is confirmed.
            _app.AnswerMessageBox(DialogResult.Yes);
            _app.Click("JALBERIO.FXCommProN2.FxVMAPlugin.dll");

            // Exactly one row is expected, because the simulated network has one VMA at address 2.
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
                // Reaches through the wizard manager to the first device's first box flow test
                // object, where the parameters loaded for the ticked VMA are kept.
                read = N2Program.Get<FxVMAWizardManager>(f, "_wizardManager").IFxVMADeviceDatas()[0].IBoxFlowTestObjects[0].BoxFlowTestParams;
                // string.Concat turns a null cell value into "", so an empty note and a missing
                // one both match the "" checked below.
                note = string.Concat(N2Program.Get<DataGridView>(f, "_dataGridViewStartPos").Rows[0].Cells[3].Value);
                N2Program.Get<Button>(f, "_btnCancel").PerformClick();
            });
            _app.AnswerMessageBox(DialogResult.Yes);
            _app.Click("JALBERIO.FXCommProN2.FxVMAPlugin.dll");

            // The failure text joins the captured message box texts, so an error reported by the
            // plug-in shows instead of a bare null.
            Assert.True(read != null, string.Join(" | ", _app.Messages));
            Assert.Equal("", note);
            Assert.Equal(5, read.TestSteps);
            Assert.Equal(30, read.SettlingTime);
            // EffStrokeTime is a decimal, hence the 90m literal.
            Assert.Equal(90m, read.EffStrokeTime);
        }

        [Fact]
        public void BoxFlowTestRunsOnTheVmaAndShowsItsResult()
        {
            string[] row = null, history = null, labels = null, headers = null;
            // The shared fixture keeps messages from earlier tests, so the count is taken here and
            // the end check expects exactly one more.
            int messages = _app.Messages.Count;
            _app.Answer<Mainform>(f => N2Program.Get<Button>(f, "_btnGo").PerformClick());
            _app.Answer<NetworkForm>(f =>
            {
                // Collects only the visible column headers and then the select check box text, to
                // compare with the expected labels below.
                labels = N2Program.Get<DataGridView>(f, "_dataGridViewNetwork").Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).Select(c => c.HeaderText).Append(N2Program.Get<CheckBox>(f, "_ckBoxSelect").Text).ToArray();
                N2Program.Get<Button>(f, "_btnGo").PerformClick();
            });
            // The start mode the VMA reports (Close) is kept.
            _app.Answer<FxVMAsStartModeForm>(f => N2Program.Get<Button>(f, "_btnGo").PerformClick());
            _app.Answer<FxVMAsTestParamsForm>(f => N2Program.Get<Button>(f, "_btnGo").PerformClick());
            // The testing page turns Next on once its "test completed" box is answered.
            _app.Answer<FxVMAsTestingForm>(f =>
            {
                // A WinForms timer ticks on the UI thread every 200 ms, so it can wait for the
                // test to finish without blocking the form inside the callback.
                Timer timer = new Timer { Interval = 200 };
                timer.Tick += (s, e) =>
                {
                    // Until Go is enabled, each tick returns and waits for the next one.
                    if (!N2Program.Get<Button>(f, "_btnGo").Enabled)
                        return;
                    // Stopping before clicking keeps a later tick from pressing Go a second time.
                    timer.Stop();
                    history = N2Program.Get<TextBox>(f, "txtHistory").Lines;
                    N2Program.Get<Button>(f, "_btnGo").PerformClick();
                };
                timer.Start();
            });
            // This OK answers the test completed box, the one message the count check below
            // expects.
            _app.AnswerMessageBox(DialogResult.OK);
            // The results page has no Cancel: Next ends the wizard.
            _app.Answer<FxVMAsResultsForm>(f =>
            {
                row = N2Program.Get<DataGridView>(f, "_dgResult").Rows[0].Cells.Cast<DataGridViewCell>().Select(c => string.Concat(c.Value)).ToArray();
                // Go's text is appended because on the results page it reads "Finish".
                headers = N2Program.Get<DataGridView>(f, "_dgResult").Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText).Append(N2Program.Get<Button>(f, "_btnGo").Text).ToArray();
                N2Program.Get<Button>(f, "_btnGo").PerformClick();
            });
            _app.Click("JALBERIO.FXCommProN2.FxVMAPlugin.dll");

            // Errors are added to the failure text because the run can fail before any message
            // box.
            Assert.True(row != null, string.Join(" | ", _app.Messages.Concat(_app.Errors.Select(e => e.Message))));
            Assert.Equal(messages + 1, _app.Messages.Count);
            // The test's end is told in the box and in the log's last line.
            Assert.StartsWith("Box Flow Test: Test completed", _app.Messages.Last());
            Assert.EndsWith(": Box flow test completed.", history.Last(l => l != ""));
            // Address, the flow at 0 %..100 % from the closed start, rated flow, status.
            // The network page's and the results page's headers, check box and button read 103's string table.
            Assert.Equal(new[] { "Test", "Device", "Address", "Deselect all" }, labels);
            Assert.Equal(new[] { "Device", "Address", "0%", "20%", "40%", "60%", "80%", "100%", "Rated box flow", "Status", "Error summary", "Finish" }, headers);
            // Skip(1) drops the first cell, then Take(9) takes address 2, the six flows 0 to 100,
            // rated flow 100 and the status.
            Assert.Equal(new[] { "2", "0", "20", "40", "60", "80", "100", "100", "eAtSetpoint" }, row.Skip(1).Take(9));
            // Devices is indexed by address, so [2] is the tested VMA.
            N2Bus.N2Device vma = _app.Bus.Model.Devices[2];
            // The VMA kept its start mode, wrote its result (file 1) and had its test turned off at the end.
            Assert.Equal(new byte[] { 1 }, vma.Records[0x2002]);
            Assert.True(vma.BoxFlowFiles.ContainsKey(1));
            Assert.Equal(new byte[] { 0 }, vma.Records[0x2001]);
        }

        [Fact]
        public void BoxFlowResultsSavedWithNoOnlineDeviceTestedGetTheHeaderOnly()
        {
            // A GUID in "N" format makes the folder name unique; the finally deletes it with
            // everything in it.
            string folder = Path.Combine(Path.GetTempPath(), "N2UI.Export." + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // Reads the string table from the plug-in's own assembly, the one the export takes
                // its header text from.
                ResourceManager rsm = new ResourceManager("JALBERIO.FXCommProN2.FxVMAPlugin.Resources.Resource", typeof(TxtExport).Assembly);
                new TxtExport(folder, new List<IFxVMADeviceData>(), rsm).DoExport();

                // Assert.Single checks that the export wrote exactly one file and returns its
                // path.
                string[] lines = File.ReadAllLines(Assert.Single(Directory.GetFiles(folder)));
                // Only the end of the single line is checked; with no device tested, the header is
                // all that is written.
                Assert.EndsWith("\tAddress\tCommand\t100%\tRated box flow\tError Summary", Assert.Single(lines));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
