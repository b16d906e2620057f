/*
 * Drives the LON plug-in through its dialogs and checks what it produces. Each test first
 * registers nested Host.WhenShown callbacks for the mode selection, the plug-in form and, where
 * used, the network item form. It then starts the plug-in through FxBuilderHost.Program.Main or
 * WrapperPlugInLON.LaunchPlugIn, and calls Host.ThrowIfFailed before asserting. The callbacks
 * reach private controls, the form's _controller and private handlers by reflection, through Field
 * and Host.Call. Values read inside the callbacks go into locals captured by the lambdas and are
 * asserted after the launch returns.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using JALBERIO.FX.Interop.LON;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.UI.LON;
using JALBERIO.FX.UI.LON.Control;
using PlugInsC.Tests;
using Xunit;

namespace PlugInsLON.Tests
{
    public class LonTests
    {
        /// <summary>
        /// Reads a private instance field by name with reflection. GetField searches the runtime
        /// type with only these flags. A misspelled name, or a private field declared on a base
        /// class, gives null, and the GetValue call then throws NullReferenceException.
        /// </summary>
        private static object Field(object owner, string name)
        {
            return owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }

        /// <summary>
        /// The host's lon verb (070 WrapperPlugInLON in FX Builder's order) on the sample: a new profile is fast-mapped
        /// from the mode selection, an NV renamed in the editor's grid is kept when the editor closes with OK and
        /// through the synchronization; the profile is then valid, documented with each NV's SNVT, compiled and
        /// written to the XIF (and its UCPT file) with the new name, in a folder with lower-case letters.
        /// </summary>
        [Fact]
        public void EditedProfileSynchronizesCompilesAndWritesTheXif()
        {
            // Each run gets its own folder. The GUID in "N" format is 32 lower-case hex digits
            // without hyphens, so the folder name has no upper-case letters.
            string folder = Path.Combine(Path.GetTempPath(), "lontests-" + Guid.NewGuid().ToString("N"));
            // CreateDirectory returns the DirectoryInfo, so the folder exists before the host
            // writes ahu.xml and the files derived from its name beside it.
            string output = Path.Combine(Directory.CreateDirectory(folder).FullName, "ahu.xml");
            string renamed = "nvRenamed";
            Host.WhenShown<SelectMapping>(selection =>
            {
                ((RadioButton)Field(selection, "btnFastMap")).Checked = true;
                Host.WhenShown<LONPlugInForm>(form =>
                {
                    DataGridViewPoint grid = form.GetTabPagePoints().GetNetworkItemGrid();
                    // Takes the first row whose item is a LON NV on the network and not a system
                    // variable; First throws if there is no such row.
                    DataGridViewRowFastMap row = grid.Rows.OfType<DataGridViewRowFastMap>().First(r => r.LONNetworkItem is LONNetworkNV
                        && r.LONNetworkItem.OnTheNetwork && !r.LONNetworkItem.IsSystemVariable);
                    // The event args type has no public constructor, so it is built by reflection.
                    // Its arguments are the index of the LON name column, the row index and the
                    // new name as the formatted value.
                    object args = Activator.CreateInstance(typeof(DataGridViewCellValidatingEventArgs), BindingFlags.NonPublic | BindingFlags.Instance,
                        null, new object[] { (int)eColumnType.LONName, row.Index, renamed }, null);
                    // Calls the controller's private validating handler directly with those args,
                    // rather than typing into the grid cell.
                    Host.Call(Field(form, "_controller"), "OnTabPagePointsCellValidatingHandler", grid, args);
                    ((Button)Field(form, "btnConfirm")).PerformClick();
                });
                ((Button)Field(selection, "btnConfirm")).PerformClick();
            });
            // Runs the lon verb on the sample application with output as the target; 0 is the
            // expected exit code.
            Assert.Equal(0, FxBuilderHost.Program.Main(new[] { "lon", Host.SampleApd, "-", output }));
            Host.ThrowIfFailed();

            Assert.Contains("\"" + renamed + "\"", File.ReadAllText(output));
            // ChangeExtension turns ahu.xml into ahu.doc, and below into ahu.hex and ahu.xif, all
            // in the same folder.
            string doc = File.ReadAllText(Path.ChangeExtension(output, ".doc"));
            Assert.Contains(renamed, doc);
            Assert.Contains("SNVT_temp_p", doc);
            Assert.NotEqual("", File.ReadAllText(Path.ChangeExtension(output, ".hex")).Trim());
            Assert.Contains(renamed, File.ReadAllText(Path.ChangeExtension(output, ".xif")));
            // The UCPT file name is upper case, unlike the folder, and does not take the output's
            // file name.
            Assert.True(File.Exists(Path.Combine(folder, "AHU_UCPTS.XML")));
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// The program ID tab's "Standard LonMark certified" choice gives the profile a program ID of format 8.
        /// </summary>
        [Fact]
        public void TheLonMarkCertifiedChoiceWritesAFormat8ProgramID()
        {
            // Calls the plug-in wrapper directly instead of going through the host program, and
            // passes the sample's text rather than its path.
            string apd = File.ReadAllText(Host.SampleApd);
            WrapperPlugInLON lon = new WrapperPlugInLON();
            string device = "FX15";
            // device is passed by ref, so Initialize may replace it.
            lon.Initialize(ref device, "SI", Host.DataPath);

            string profile = "";
            Host.WhenShown<SelectMapping>(selection =>
            {
                ((RadioButton)Field(selection, "btnFastMap")).Checked = true;
                Host.WhenShown<LONPlugInForm>(form =>
                {
                    TabPageProgramID page = (TabPageProgramID)Field(form, "tabPageProgramID");
                    ((RadioButton)Field(page, "btnLonMarkCertified")).Checked = true;
                    // Invokes the page's private format handler, then the form's private confirm
                    // handler, by name instead of clicking buttons.
                    Host.Call(page, "ClickProgramIDFormat", page, EventArgs.Empty);
                    Host.Call(form, "btnConfirm_Click", form, EventArgs.Empty);
                });
                Host.Call(selection, "btnConfirm_Click", selection, EventArgs.Empty);
            });
            lon.LaunchPlugIn(apd, ref profile);
            Host.ThrowIfFailed();

            // Only the first character of the ProgramID attribute value is checked; it must be 8.
            Assert.Contains("ProgramID=\"8", profile);
        }

        /// <summary>
        /// Two inputs added one after the other with Add Network Variable; receive heartbeat ticked on the second, then on
        /// the first; Remove Network Variable on the first: it leaves the receive heartbeat CP and the second one, which
        /// takes its index, stays linked.
        /// </summary>
        [Fact]
        public void RemovingAnInputUnlinksItFromTheReceiveHeartBeat()
        {
            // Filled inside the form callback and compared after Main returns.
            string[] linked = null;
            string kept = null;
            Host.WhenShown<SelectMapping>(selection =>
            {
                ((RadioButton)Field(selection, "btnFastMap")).Checked = true;
                Host.WhenShown<LONPlugInForm>(form =>
                {
                    DataGridViewPoint grid = form.GetTabPagePoints().GetNetworkItemGrid();
                    // Each pass registers a network item form callback before calling the add
                    // handler. The foreach variable is fresh per pass, so each lambda types its
                    // own name.
                    foreach (string name in new[] { "nviFirst", "nviSecond" })
                    {
                        Host.WhenShown<ManageNetworkItemForm>(item =>
                        {
                            ((TextBox)Field(item, "txtName")).Text = name;
                            ((Button)Field(item, "btnConfirm")).PerformClick();
                        });
                        Host.Call(grid, "OnAddNetworkVariable", grid, EventArgs.Empty);
                    }
                    // Keeps the inputs on the network that are not system variables, ordered by
                    // LON index. Skip(1) drops the lowest, so inputs[0] and inputs[1] are the next
                    // two by index, which the test takes to be the two it just added.
                    DataGridViewRowFastMap[] inputs = grid.Rows.OfType<DataGridViewRowFastMap>().Where(r => r.LONNetworkItem is LONNetworkNV
                        && r.LONNetworkItem.OnTheNetwork && !r.LONNetworkItem.IsSystemVariable && r.LONNetworkItem.Direction == JALBERIO.Common.Items.eDirection.Input)
                        .OrderBy(r => r.LONNetworkItem.LONIndex).Skip(1).ToArray();
                    LONPlugInFormControllerFastMap controller = (LONPlugInFormControllerFastMap)Field(form, "_controller");
                    foreach (DataGridViewRowFastMap row in new[] { inputs[1], inputs[0] })
                        controller.EnableReceiveHeartBeat(row, true);
                    // The name is taken before the removal, because the second input's index
                    // shifts when the first goes.
                    kept = inputs[1].LONNetworkItem.Name;
                    // Selects the first added input's row as the current cell, the row the remove
                    // handler is called on.
                    grid.CurrentCell = inputs[0].Cells[0];
                    // The timer answers Yes to a message box raised during the removal. It is
                    // stopped once the handler returns, so it stays off for later boxes.
                    Timer yes = PlugIns.Tests.Host.AnswerMessageBox("Yes");
                    Host.Call(grid, "OnRemoveNetworkVariable", grid, EventArgs.Empty);
                    yes.Stop();
                    // Read before Cancel closes the form, so the names come from the edited
                    // profile in memory.
                    linked = controller.Profile.GetReceiveHeartBeatVariable().LinkedItem.Select(nv => nv.Name).ToArray();
                    ((Button)Field(form, "btnCancel")).PerformClick();
                });
                ((Button)Field(selection, "btnConfirm")).PerformClick();
            });
            FxBuilderHost.Program.Main(new[] { "lon", Host.SampleApd, "-", Path.Combine(Path.GetTempPath(), "lontests-" + Guid.NewGuid().ToString("N") + ".xml") });
            Host.ThrowIfFailed();

            // Exactly one linked input must remain, and it must be the kept one.
            Assert.Equal(new[] { kept }, linked);
        }

        /// <summary>
        /// Edit Network Variable on the receive heartbeat CP shows it under its own storage class.
        /// </summary>
        [Fact]
        public void EditingTheReceiveHeartBeatShowsItsClass()
        {
            object shownClass = null;
            Host.WhenShown<SelectMapping>(selection =>
            {
                ((RadioButton)Field(selection, "btnFastMap")).Checked = true;
                Host.WhenShown<LONPlugInForm>(form =>
                {
                    DataGridViewPoint grid = form.GetTabPagePoints().GetNetworkItemGrid();
                    LONProfile profile = ((BaseLONPlugInFormController)Field(form, "_controller")).Profile;
                    // Single requires exactly one row holding the receive heartbeat variable and
                    // throws otherwise.
                    grid.CurrentCell = grid.Rows.OfType<DataGridViewRowFastMap>().Single(r => r.LONNetworkItem == profile.GetReceiveHeartBeatVariable()).Cells[0];
                    Host.WhenShown<ManageNetworkItemForm>(item =>
                    {
                        shownClass = ((ComboBox)Field(item, "cbStorageClass")).SelectedItem;
                        ((Button)Field(item, "btnCancel")).PerformClick();
                    });
                    Host.Call(grid, "OnEditNetworkVariable", grid, EventArgs.Empty);
                    ((Button)Field(form, "btnCancel")).PerformClick();
                });
                ((Button)Field(selection, "btnConfirm")).PerformClick();
            });
            FxBuilderHost.Program.Main(new[] { "lon", Host.SampleApd, "-", Path.Combine(Path.GetTempPath(), "lontests-" + Guid.NewGuid().ToString("N") + ".xml") });
            Host.ThrowIfFailed();

            Assert.Equal("Receive Heart beat", shownClass);
        }

        /// <summary>
        /// A change-of-value CP added with Add Network Variable on a pressure (SNVT_press_p) with -50 Pa shows -50 in
        /// Edit Network Variable.
        /// </summary>
        [Fact]
        public void EditingAChangeOfValueCPShowsItsValue()
        {
            // Stays 0 if the edit form never appears, which makes the final assert fail.
            decimal shown = 0;
            Host.WhenShown<SelectMapping>(selection =>
            {
                ((RadioButton)Field(selection, "btnFastMap")).Checked = true;
                Host.WhenShown<LONPlugInForm>(form =>
                {
                    DataGridViewPoint grid = form.GetTabPagePoints().GetNetworkItemGrid();
                    Host.WhenShown<ManageNetworkItemForm>(item =>
                    {
                        ((ComboBox)Field(item, "cbStorageClass")).SelectedItem = "Change of value";
                        ComboBox types = (ComboBox)Field(item, "cbSNVTType");
                        // Cast throws if any item is not a Type, and Single throws if no type, or
                        // more than one, has NumericID 113.
                        types.SelectedItem = types.Items.Cast<JALBERIO.Common.Types.Type>().Single(t => t.NumericID == 113);
                        ((TextBox)Field(item, "txtName")).Text = "cpPressDelta";
                        ((NumericUpDown)Field(item, "txtValue")).Value = -50;
                        ((Button)Field(item, "btnConfirm")).PerformClick();
                    });
                    // Answers OK to a message box shown while the add runs, and is stopped right
                    // after it.
                    Timer ok = PlugIns.Tests.Host.AnswerMessageBox("OK");
                    Host.Call(grid, "OnAddNetworkVariable", grid, EventArgs.Empty);
                    ok.Stop();
                    // Finds the added CP by its name and makes its row current for the edit
                    // handler.
                    grid.CurrentCell = grid.Rows.OfType<DataGridViewRowFastMap>().Single(r => r.LONNetworkItem.Name == "cpPressDelta").Cells[0];
                    Host.WhenShown<ManageNetworkItemForm>(item =>
                    {
                        shown = ((NumericUpDown)Field(item, "txtValue")).Value;
                        ((Button)Field(item, "btnCancel")).PerformClick();
                    });
                    Host.Call(grid, "OnEditNetworkVariable", grid, EventArgs.Empty);
                    ((Button)Field(form, "btnCancel")).PerformClick();
                });
                ((Button)Field(selection, "btnConfirm")).PerformClick();
            });
            FxBuilderHost.Program.Main(new[] { "lon", Host.SampleApd, "-", Path.Combine(Path.GetTempPath(), "lontests-" + Guid.NewGuid().ToString("N") + ".xml") });
            Host.ThrowIfFailed();

            Assert.Equal(-50m, shown);
        }
    }
}
