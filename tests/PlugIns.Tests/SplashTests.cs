using System.Linq;
using System.Windows.Forms;
using JALBERIO.FX.UI;
using Xunit;

// WinForms on one thread at a time, and the plug-ins keep process-wide state.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PlugIns.Tests
{
    public class SplashTests
    {
        /// <summary>
        /// 016 SplashInterop as the host calls it: Launch without automatic close shows the tool's texts and keeps the
        /// splash up once faded in; CloseSplash takes it down.
        /// </summary>
        [Fact]
        public void LaunchShowsTheToolUntilCloseSplash()
        {
            SplashInterop splash = new SplashInterop();

            splash.Launch("FX Builder", "5.0.0.0", "(c) Sample", "All rights reserved", false);

            Form shown = Application.OpenForms.Cast<Form>().Single(f => f.GetType().Name == "SplashForm");
            string[] texts = shown.Controls.Cast<Control>().Select(c => c.Text).ToArray();
            Assert.Contains("(c) Sample", texts);
            Assert.Contains("All rights reserved", texts);
            Assert.Equal(1.0, shown.Opacity, 2);

            splash.CloseSplash();

            Assert.DoesNotContain(Application.OpenForms.Cast<Form>(), f => f.GetType().Name == "SplashForm");
        }
    }
}
