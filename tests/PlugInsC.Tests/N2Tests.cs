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
            string apd = TwoSwitches();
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

        /// <summary>
        /// The editor on the sample: a point taken off the network and put back keeps its address, and an address typed
        /// in the grid is shown as typed and kept 0-based in the profile.
        /// </summary>
        [Fact]
        public void AddressesTypedOrKeptInTheGridStay()
        {
            WrapperPlugInN2 n2 = new WrapperPlugInN2();
            n2.Initialize("FX15", "V2_0", "SI", Path.Combine(Host.DataPath, "Types", "SNVTs.xml"));
            Host.WhenShown<N2PlugInForm>(form =>
            {
                GridStandardPoint grid = form.GridStandardPoint;
                int on = (int)GridStandardPoint.eColumnType.OnTheNetwork, number = (int)GridStandardPoint.eColumnType.Number;
                DataGridViewRow second = grid.Rows.Cast<DataGridViewRow>().First(r => Convert.ToString(r.Cells[number].Value) == "2");
                foreach (bool value in new[] { false, true })
                {
                    second.Cells[on].Value = value;
                    Host.Call(grid, "OnCellContentClick", new DataGridViewCellEventArgs(on, second.Index));
                }
                Assert.Equal("2", Convert.ToString(second.Cells[number].Value));
                DataGridViewRow row = grid.Rows.Cast<DataGridViewRow>().Single(r => Convert.ToString(r.Cells[0].Value) == "nviSpaceTemp");
                row.Cells[number].Value = "9";
                Host.Call(grid, "OnCellEnd", grid, new DataGridViewCellEventArgs(number, row.Index));
                Assert.Equal("9", Convert.ToString(row.Cells[number].Value));
                form.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick();
            });
            string profile = "";
            n2.LaunchPlugIn(File.ReadAllText(Host.SampleApd), ref profile);
            Host.ThrowIfFailed();
            Assert.Contains("Number=\"8\" SName=\"", profile);
        }

        /// <summary>
        /// The sample with two switch outputs (struct SNVT 95): their fields are N2 points of their own.
        /// </summary>
        static string TwoSwitches()
        {
            return File.ReadAllText(Host.SampleApd).Replace("<ApPoint Key=\"PGeneric_Profile\\CPS\\CP1\"",
                "<ApPoint Key=\"PGeneric_Profile\\NVS\\NV4\" Name=\"nvoFanCmd\" Direction=\"Out\" Type=\"95\"><ExtendedInfo Location=\"0;0\" ExportIndex=\"3\" /></ApPoint>"
                + "<ApPoint Key=\"PGeneric_Profile\\NVS\\NV5\" Name=\"nvoPumpCmd\" Direction=\"Out\" Type=\"95\"><ExtendedInfo Location=\"0;0\" ExportIndex=\"4\" /></ApPoint>"
                + "<ApPoint Key=\"PGeneric_Profile\\CPS\\CP1\"");
        }

        /// <summary>
        /// The host's n2 verb on the sample with two switches: by mouse (X), each switch's state point's Point Type
        /// clicked, clicked again to edit, its list pressed open and BI picked with the button released on it, then OK:
        /// the editor stays up, and the profile written holds both points in the BI region (2).
        /// </summary>
        [Fact]
        public void PointTypesPickedByMouseOnTwoPointsAreWritten()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            File.WriteAllText(Path.Combine(folder, "app.apd"), TwoSwitches());
            Host.WhenShown<N2PlugInForm>(form =>
            {
                GridStandardPoint grid = form.GridStandardPoint;
                foreach (string point in new[] { "nvoFanCmd.state", "nvoPumpCmd.state" })
                {
                    DataGridViewCell type = grid.Rows.Cast<DataGridViewRow>().Single(r => Convert.ToString(r.Cells[0].Value) == point).Cells[(int)GridStandardPoint.eColumnType.Region];
                    System.Drawing.Rectangle at = grid.RectangleToScreen(grid.GetCellDisplayRectangle(type.ColumnIndex, type.RowIndex, false));
                    Assert.True(X("mousemove " + (at.X + 10) + " " + (at.Y + at.Height / 2) + " click 1", () => grid.CurrentCell == type), point);
                    Assert.True(X("click 1", () => grid.EditingControl is ComboBox), point);
                    ComboBox list = (ComboBox)grid.EditingControl;
                    // The list's button pressed, the pointer dragged to BI and released there.
                    Assert.True(X("mousemove " + (at.Right - 6) + " " + (at.Y + at.Height / 2) + " mousedown 1", () => list.DroppedDown), point);
                    Assert.True(X("mousemove " + (at.X + 10) + " " + (at.Bottom + list.ItemHeight * list.Items.IndexOf("BI") + list.ItemHeight / 2) + " mouseup 1", () => !list.DroppedDown && list.Text == "BI"), point);
                }
                Button ok = form.Controls.OfType<Button>().Single(b => b.Text == "OK");
                System.Drawing.Point okAt = ok.PointToScreen(new System.Drawing.Point(ok.Width / 2, ok.Height / 2));
                Assert.True(X("mousemove " + okAt.X + " " + okAt.Y + " click 1", () => form.DialogResult == DialogResult.OK), "OK");
            });
            // An exception the editor leaves unhandled fails the test: Mono's own handler would close the window from within
            // X's message loop, and the dialog's loop would then never return.
            System.Threading.ThreadExceptionEventHandler unhandled = (sender, e) => System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.Exception).Throw();
            Application.ThreadException += unhandled;
            int exit = FxBuilderHost.Program.Main(new[] { "n2", Path.Combine(folder, "app.apd"), "-", Path.Combine(folder, "n2.xml") });
            Application.ThreadException -= unhandled;
            Host.ThrowIfFailed();
            Assert.Equal(0, exit);
            XmlDocument profile = new XmlDocument();
            profile.Load(Path.Combine(folder, "n2.xml"));
            Assert.Equal(2, profile.SelectNodes("/N2Profile/Region[@ID='2']/Point[@LName='nvoFanCmd.state' or @LName='nvoPumpCmd.state']").Count);
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// The user's mouse through X (xdotool with these arguments), then the window's messages handled until done
        /// holds, 5 seconds at most.
        /// </summary>
        static bool X(string xdotool, Func<bool> done)
        {
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("xdotool", xdotool) { UseShellExecute = false }).WaitForExit();
            for (DateTime start = DateTime.Now; !done() && DateTime.Now - start < TimeSpan.FromSeconds(5); System.Threading.Thread.Sleep(20))
                Application.DoEvents();
            return done();
        }
    }
}
