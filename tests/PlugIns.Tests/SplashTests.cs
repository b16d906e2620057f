using System.Drawing;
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
            // What the screen shows where the rights are written: the splash's background and the text on it.
            Control rights = shown.Controls.Cast<Control>().Single(c => c.Text == "All rights reserved");
            Rectangle area = rights.RectangleToScreen(rights.ClientRectangle);
            using (Bitmap screen = new Bitmap(area.Width, area.Height))
            {
                using (Graphics g = Graphics.FromImage(screen))
                    g.CopyFromScreen(area.Location, Point.Empty, area.Size);
                int[] seen = Enumerable.Range(0, area.Width * area.Height).Select(i => screen.GetPixel(i % area.Width, i / area.Width).ToArgb()).Distinct().ToArray();
                Assert.Contains(rights.BackColor.ToArgb(), seen);
                Assert.Contains(rights.ForeColor.ToArgb(), seen);
            }

            splash.CloseSplash();

            Assert.DoesNotContain(Application.OpenForms.Cast<Form>(), f => f.GetType().Name == "SplashForm");
        }
    }
}
