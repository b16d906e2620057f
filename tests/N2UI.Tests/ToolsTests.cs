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
            _app = app;
        }

        [Fact]
        public void SettingsDialogChangesThePointPollRateOfTheSession()
        {
            int before = 0;
            _app.Run(() => before = (int)_app.Get<object>("_UISessionMngr").GetType().GetProperty("PointPollingRate").GetValue(_app.Get<object>("_UISessionMngr")));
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
        public void AboutShowsTheProgramVersion()
        {
            string version = null;
            _app.Answer<AboutForm>(f =>
            {
                version = N2Program.Find(f, "lblVersion").Text;
                ((Button)N2Program.Find(f, "btOk")).PerformClick();
            });
            _app.Click("KEY_MNUBAR_ABOUT_ABOUT");

            Assert.Contains(typeof(MainUI).Assembly.GetName().Version.ToString(), version);
        }
    }
}
