using System.Threading;
using JALBERIO.UI.Controls;

namespace JALBERIO.FX.UI
{
    /// <summary>
    /// The host's splash screen (SplashInterop), shown through the common SplashDialog in the
    /// host's own UI culture.
    /// </summary>
    internal static class Splasher
    {
        private static SplashDialog s_oSplash;

        /// <summary>
        /// Fades the splash in and holds it, blocking the caller; with automaticClose false it stays
        /// open until CloseSplash.
        /// </summary>
        internal static void LaunchSplash(string tool, string version, string copyright, string rights, bool automaticClose)
        {
            CloseSplash();
            s_oSplash = new SplashDialog(Thread.CurrentThread.CurrentUICulture.Name);
            s_oSplash.ToolName = tool;
            s_oSplash.ToolVersion = version;
            s_oSplash.Copyright = copyright;
            s_oSplash.Rights = rights;
            s_oSplash.AutomaticClosing = automaticClose;
            s_oSplash.ShowDialog();
        }

        internal static void CloseSplash()
        {
            if (s_oSplash != null)
            {
                s_oSplash.CloseDialog();
                s_oSplash = null;
            }
        }
    }
}
