/*
 * Drives the program's Tools, File and About commands. The settings dialog raises the session's
 * point poll rate, which is read by reflection before and after. A logger save must write the
 * logger's items to the chosen file. A zip with a .cn2o extension must unpack into a chosen folder
 * without any message. The About box must show the main assembly's version.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.UI;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class ToolsTests
    {
        private readonly N2Program _app;

        public ToolsTests(N2Program app)
        {
            // No ConnectAndScan here: only the logger test needs the bus, and it connects itself.
            _app = app;
        }

        [Fact]
        public void SettingsDialogChangesThePointPollRateOfTheSession()
        {
            int before = 0;
            // PointPollingRate is read by reflection on the window's thread.
            _app.Run(() => before = (int)_app.Get<object>("_UISessionMngr").GetType().GetProperty("PointPollingRate").GetValue(_app.Get<object>("_UISessionMngr")));
            // The new rate is the old one plus 1000, so the test holds whatever rate an earlier
            // test left.
            _app.Answer<FrmSettings>(f =>
            {
                ((NumericUpDown)N2Program.Find(f, "nudPointPollRate")).Value = before + 1000;
                ((Button)N2Program.Find(f, "btOk")).PerformClick();
            });
            _app.Click("KEY_MNUBAR_TOOLS_SETTINGS_CHANGE");

            int after = 0;
            _app.Run(() => after = (int)_app.Get<object>("_UISessionMngr").GetType().GetProperty("PointPollingRate").GetValue(_app.Get<object>("_UISessionMngr")));
            Assert.Equal(before + 1000, after);
        }

        [Fact]
        public void LoggerSaveWritesTheLoggedLinesToTheFile()
        {
            _app.ConnectAndScan();
            string log = Path.Combine(Path.GetTempPath(), "N2UI." + Guid.NewGuid().ToString("N") + ".txt");
            try
            {
                string shown = null;
                // The items are joined with no separator, so the saved file must hold exactly
                // their texts back to back.
                _app.Run(() => shown = string.Concat(N2Program.Get<DevComponents.DotNetBar.ComboBoxItem>(_app.Get<object>("_UILoggerMngr"), "_LoggerGphControl").Items.Cast<object>()));
                _app.AnswerFileDialog(log);
                // The handler is called directly with LoggerSave, in place of the logger raising
                // its event.
                _app.Call("_UILoggerMngr_PerformOperationEvent", _app.Get<object>("_UILoggerMngr"), new UIOperationEventArgs(eUIOperationType.LoggerSave));

                // This keeps an empty log from making the equality below pass trivially.
                Assert.False(string.IsNullOrEmpty(shown.Trim()));
                Assert.Equal(shown, File.ReadAllText(log));
            }
            finally
            {
                File.Delete(log);
            }
        }

        [Fact]
        public void UnpackSkinExtractsTheArchiveIntoTheChosenFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "N2UI." + Guid.NewGuid().ToString("N"));
            string archive = folder + ".cn2o";
            try
            {
                // The writer is disposed before the archive, so the entry is complete before the
                // zip writes its directory on close.
                using (ZipArchive zip = new ZipArchive(File.Create(archive), ZipArchiveMode.Create))
                using (StreamWriter w = new StreamWriter(zip.CreateEntry("Images/supply.txt").Open()))
                    w.Write("supply fan");
                // The folder exists before the dialog picks it, so unpacking only fills it.
                Directory.CreateDirectory(folder);
                int messages = _app.Messages.Count;
                _app.AnswerFileDialog(archive);
                _app.AnswerFolderDialog(folder);
                _app.Click("KEY_MNUBAR_TOOLS_UNPACK_SKIN");

                Assert.Equal("supply fan", File.ReadAllText(Path.Combine(folder, "Images", "supply.txt")));
                // An unchanged message count means no message box was shown while unpacking.
                Assert.Equal(messages, _app.Messages.Count);
            }
            finally
            {
                File.Delete(archive);
                if (Directory.Exists(folder))
                    Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void AboutShowsTheProgramVersion()
        {
            string version = null;
            _app.Answer<AboutForm>(f =>
            {
                version = N2Program.Find(f, "lblVersion").Text;
                ((Button)N2Program.Find(f, "btOk")).PerformClick();
            });
            _app.Click("KEY_MNUBAR_ABOUT_ABOUT");

            // The label may hold more than the version string, hence Contains.
            Assert.Contains(typeof(MainUI).Assembly.GetName().Version.ToString(), version);
        }
    }
}
