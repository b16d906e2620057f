// Blank placeholders for the editor's missing images.
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Properties
{
    /// <summary>
    /// Every property builds a new 16 by 16 Bitmap on each access, so two reads never share an
    /// instance, and disposing one does not affect later reads.
    /// </summary>
    internal static class Resources
    {
        /// <summary>
        /// A Bitmap created with only a size has nothing drawn on it, so all of its pixels are
        /// transparent.
        /// </summary>
        private static Bitmap Blank()
        {
            return new Bitmap(16, 16);
        }

        internal static Bitmap play { get { return Blank(); } }
        internal static Bitmap folder { get { return Blank(); } }
        internal static Bitmap calendar { get { return Blank(); } }
        internal static Bitmap trends { get { return Blank(); } }
        internal static Bitmap earth { get { return Blank(); } }
        internal static Bitmap ball_green { get { return Blank(); } }
        internal static Bitmap adim { get { return Blank(); } }
        internal static Bitmap file_temp { get { return Blank(); } }
        internal static Bitmap _01_Logo { get { return Blank(); } }
        internal static Bitmap _02_ResizableArea { get { return Blank(); } }
        internal static Bitmap _03_ToolName { get { return Blank(); } }
    }
}
