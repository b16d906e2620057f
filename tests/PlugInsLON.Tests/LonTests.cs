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
            string folder = Path.Combine(Path.GetTempPath(), "lontests-" + Guid.NewGuid().ToString("N"));
            string output = Path.Combine(Directory.CreateDirectory(folder).FullName, "ahu.xml");
            string renamed = "nvRenamed";
            Host.WhenShown<SelectMapping>(selection =>
            {
                ((RadioButton)Field(selection, "btnFastMap")).Checked = true;
                Host.WhenShown<LONPlugInForm>(form =>
                {
                    DataGridViewPoint grid = form.GetTabPagePoints().GetNetworkItemGrid();
                    DataGridViewRowFastMap row = grid.Rows.OfType<DataGridViewRowFastMap>().First(r => r.LONNetworkItem is LONNetworkNV
                        && r.LONNetworkItem.OnTheNetwork && !r.LONNetworkItem.IsSystemVariable);
                    object args = Activator.CreateInstance(typeof(DataGridViewCellValidatingEventArgs), BindingFlags.NonPublic | BindingFlags.Instance,
                        null, new object[] { (int)eColumnType.LONName, row.Index, renamed }, null);
                    Host.Call(Field(form, "_controller"), "OnTabPagePointsCellValidatingHandler", grid, args);
                    ((Button)Field(form, "btnConfirm")).PerformClick();
                });
                ((Button)Field(selection, "btnConfirm")).PerformClick();
            });
            Assert.Equal(0, FxBuilderHost.Program.Main(new[] { "lon", Host.SampleApd, "-", output }));
            Host.ThrowIfFailed();

            Assert.Contains("\"" + renamed + "\"", File.ReadAllText(output));
            string doc = File.ReadAllText(Path.ChangeExtension(output, ".doc"));
            Assert.Contains(renamed, doc);
            Assert.Contains("SNVT_temp_p", doc);
            Assert.NotEqual("", File.ReadAllText(Path.ChangeExtension(output, ".hex")).Trim());
            Assert.Contains(renamed, File.ReadAllText(Path.ChangeExtension(output, ".xif")));
            Assert.True(File.Exists(Path.Combine(folder, "AHU_UCPTS.XML")));
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// The program ID tab's "Standard LonMark certified" choice gives the profile a program ID of format 8.
        /// </summary>
        [Fact]
        public void TheLonMarkCertifiedChoiceWritesAFormat8ProgramID()
        {
            string apd = File.ReadAllText(Host.SampleApd);
            WrapperPlugInLON lon = new WrapperPlugInLON();
            string device = "FX15";
            lon.Initialize(ref device, "SI", Host.DataPath);

            string profile = "";
            Host.WhenShown<SelectMapping>(selection =>
            {
                ((RadioButton)Field(selection, "btnFastMap")).Checked = true;
                Host.WhenShown<LONPlugInForm>(form =>
                {
                    TabPageProgramID page = (TabPageProgramID)Field(form, "tabPageProgramID");
                    ((RadioButton)Field(page, "btnLonMarkCertified")).Checked = true;
                    Host.Call(page, "ClickProgramIDFormat", page, EventArgs.Empty);
                    Host.Call(form, "btnConfirm_Click", form, EventArgs.Empty);
                });
                Host.Call(selection, "btnConfirm_Click", selection, EventArgs.Empty);
            });
            lon.LaunchPlugIn(apd, ref profile);
            Host.ThrowIfFailed();

            Assert.Contains("ProgramID=\"8", profile);
        }
    }
}
