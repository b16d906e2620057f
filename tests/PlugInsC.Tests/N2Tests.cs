using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.FX.Interop.N2;
using JALBERIO.FX.UI.N2;
using Xunit;

namespace PlugInsC.Tests
{
    public class N2Tests
    {
        /// <summary>
        /// 013 WrapperPlugInN2 in FX Builder's order on the sample with two switch outputs (FxBuilderHost's n2 verb): the
        /// FX15 is supported, the generic platform device is not; the editor opens on the fast-mapped profile, a long
        /// name typed in the grid is kept when the editor closes with OK; the profile then synchronizes unchanged, both
        /// structs' fields kept, and is written to a PRN and documented with the new name, and compiles to the N2 table;
        /// the verb, handed the saved profile, gives it back with both switches and the same table.
        /// </summary>
        [Fact]
        public void EditedProfileSynchronizesWritesThePrnAndIsDocumentedAndCompiled()
        {
            // The sample with two switch outputs (struct SNVT 95): their fields are N2 points of their own.
            string apd = File.ReadAllText(Host.SampleApd).Replace("<ApPoint Key=\"PGeneric_Profile\\CPS\\CP1\"",
                "<ApPoint Key=\"PGeneric_Profile\\NVS\\NV4\" Name=\"nvoFanCmd\" Direction=\"Out\" Type=\"95\"><ExtendedInfo Location=\"0;0\" ExportIndex=\"3\" /></ApPoint>"
                + "<ApPoint Key=\"PGeneric_Profile\\NVS\\NV5\" Name=\"nvoPumpCmd\" Direction=\"Out\" Type=\"95\"><ExtendedInfo Location=\"0;0\" ExportIndex=\"4\" /></ApPoint>"
                + "<ApPoint Key=\"PGeneric_Profile\\CPS\\CP1\"");
            WrapperPlugInN2 n2 = new WrapperPlugInN2();
            n2.Initialize("FX15", "V2_0", "SI", Path.Combine(Host.DataPath, "Types", "SNVTs.xml"));
            Assert.True(n2.IsDeviceSupported("FX15"));
            Assert.False(n2.IsDeviceSupported("FXGEN"));

            string profile = "";
            Host.WhenShown<N2PlugInForm>(form =>
            {
                GridStandardPoint grid = form.GridStandardPoint;
                DataGridViewRow row = grid.Rows.Cast<DataGridViewRow>().Single(r => Convert.ToString(r.Cells[0].Value) == "nviSpaceTemp");
                row.Cells[(int)GridStandardPoint.eColumnType.LongName].Value = "SPACE_TEMP";
                Host.Call(grid, "OnCellEnd", grid, new DataGridViewCellEventArgs((int)GridStandardPoint.eColumnType.LongName, row.Index));
                form.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick();
            });
            n2.LaunchPlugIn(apd, ref profile);
            Host.ThrowIfFailed();
            Assert.Contains("SPACE_TEMP", profile);

            bool changed = true;
            string synchronized = profile;
            n2.SynchronizePlugIn(apd, ref synchronized, ref changed);
            Assert.False(changed);
            Assert.Equal(profile, synchronized);
            Assert.Contains("LName=\"nvoFanCmd.state\"", synchronized);
            Assert.Contains("LName=\"nvoPumpCmd.state\"", synchronized);

            string prn = Path.Combine(Path.GetTempPath(), "N2Tests.prn");
            File.Delete(prn);
            n2.GeneratePRN(apd, profile, prn);
            Assert.Contains("SPACE_TEMP", File.ReadAllText(prn));

            string doc = Path.Combine(Path.GetTempPath(), "N2Tests.doc");
            File.Delete(doc);
            n2.GenerateDocumentation(apd, profile, doc);
            Assert.Contains("SPACE_TEMP", File.ReadAllText(doc));

            string standard = "", extended = "";
            n2.CompilePlugIn(apd, profile, ref standard, ref extended);
            // FX15 exports the extended table only: byte 0, a length per region 1-7 (ADF 6, ADI 1, BD 2), then per point
            // its slot (permanent, type length), export index, offset and factor.
            Assert.Equal("", standard);
            Assert.Equal("0000000000060102" + "20000002" + "20010002" + "20020003" + "100300FF" + "100400FF" + "A0000002" + "900100FF" + "100301FF" + "100401FF", extended);

            // The verb on the application and its saved profile, the editor closed with OK.
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            File.WriteAllText(Path.Combine(folder, "app.apd"), apd);
            File.WriteAllText(Path.Combine(folder, "saved.xml"), profile);
            Host.WhenShown<N2PlugInForm>(form => form.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick());
            Assert.Equal(0, FxBuilderHost.Program.Main(new[] { "n2", Path.Combine(folder, "app.apd"), Path.Combine(folder, "saved.xml"), Path.Combine(folder, "n2.xml") }));
            Host.ThrowIfFailed();
            Assert.Equal(profile, File.ReadAllText(Path.Combine(folder, "n2.xml")));
            Assert.Equal("\n" + extended + "\n", File.ReadAllText(Path.Combine(folder, "n2.hex")));
            Directory.Delete(folder, true);
        }
    }
}
