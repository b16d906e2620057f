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
        /// 070 WrapperPlugInLON in FX Builder's order on the sample: a new profile is fast-mapped from the mode
        /// selection, an NV renamed in the editor's grid is kept when the editor closes with OK and through the
        /// synchronization; the profile is then valid, documented, compiles and is written to the XIF (and its UCPT file) with the new name.
        /// </summary>
        [Fact]
        public void EditedProfileSynchronizesCompilesAndWritesTheXif()
        {
            string apd = File.ReadAllText(Host.SampleApd);
            WrapperPlugInLON lon = new WrapperPlugInLON();
            string device = "FX15";
            lon.Initialize(ref device, "SI", Host.DataPath);
            Assert.Equal("FX15", device);

            string profile = "";
            string renamed = null;
            Host.WhenShown<SelectMapping>(selection =>
            {
                ((RadioButton)Field(selection, "btnFastMap")).Checked = true;
                Host.WhenShown<LONPlugInForm>(form =>
                {
                    DataGridViewPoint grid = form.GetTabPagePoints().GetNetworkItemGrid();
                    DataGridViewRowFastMap row = grid.Rows.OfType<DataGridViewRowFastMap>().First(r => r.LONNetworkItem is LONNetworkNV
                        && r.LONNetworkItem.OnTheNetwork && !r.LONNetworkItem.IsSystemVariable);
                    renamed = "nvRenamed";
                    object args = Activator.CreateInstance(typeof(DataGridViewCellValidatingEventArgs), BindingFlags.NonPublic | BindingFlags.Instance,
                        null, new object[] { (int)eColumnType.LONName, row.Index, renamed }, null);
                    Host.Call(Field(form, "_controller"), "OnTabPagePointsCellValidatingHandler", grid, args);
                    Host.Call(form, "btnConfirm_Click", form, EventArgs.Empty);
                });
                Host.Call(selection, "btnConfirm_Click", selection, EventArgs.Empty);
            });
            lon.LaunchPlugIn(apd, ref profile);
            Host.ThrowIfFailed();
            Assert.Contains("\"" + renamed + "\"", profile);

            bool changed = false;
            lon.SynchronizePlugIn(apd, ref profile, ref changed);
            Assert.Contains("\"" + renamed + "\"", profile);
            string reason = "";
            Assert.True(lon.IsValid(apd, profile, ref reason), reason);

            string doc = Path.Combine(Path.GetTempPath(), "LonTests.doc");
            File.Delete(doc);
            lon.GenerateDocumentation(apd, profile, doc);
            Assert.Contains(renamed, File.ReadAllText(doc));

            string compiled = "";
            lon.CompilePlugIn(apd, profile, ref compiled);
            Assert.NotEqual("", compiled);

            // The plug-in upper-cases the whole path for the UCPT file's name (FX Builder runs on Windows): an
            // upper-case name in an upper-case working folder keeps it the same file here.
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "LONTESTS")).FullName;
            string cwd = Environment.CurrentDirectory;
            Environment.CurrentDirectory = folder;
            try
            {
                File.Delete("LONTESTS.XIF");
                lon.GenerateXIF(apd, ref profile, "LONTESTS.XIF");
            }
            finally
            {
                Environment.CurrentDirectory = cwd;
            }
            Assert.Contains(renamed, File.ReadAllText(Path.Combine(folder, "LONTESTS.XIF")));
            Assert.True(File.Exists(Path.Combine(folder, "LONTESTS_UCPTS.XML")));
            Assert.Contains("LONTESTS_UCPTS.XML", profile);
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
