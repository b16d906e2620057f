// Blank placeholders for the library's missing images and display fonts.
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Properties
{
    internal static class Resources
    {
        /// <summary>
        /// Allocates a new 16×16 bitmap on every call, so each property below returns a separate
        /// instance.
        /// </summary>
        private static Bitmap Blank()
        {
            return new Bitmap(16, 16);
        }

        /// <summary>
        /// Every image property calls Blank(), so all of them give the same size and the same
        /// transparent content.
        /// </summary>
        internal static Bitmap add { get { return Blank(); } }
        internal static Bitmap del { get { return Blank(); } }
        internal static Bitmap cut { get { return Blank(); } }
        internal static Bitmap copy { get { return Blank(); } }
        internal static Bitmap paste { get { return Blank(); } }
        internal static Bitmap edit { get { return Blank(); } }
        internal static Bitmap replace3 { get { return Blank(); } }
        internal static Bitmap Align { get { return Blank(); } }
        internal static Bitmap Align2 { get { return Blank(); } }
        internal static Bitmap Fit { get { return Blank(); } }

        /// <summary>
        /// Each access returns a new zero-length array.
        /// </summary>
        internal static byte[] DotMatrix { get { return new byte[0]; } }
        internal static byte[] Segment7 { get { return new byte[0]; } }
        internal static byte[] Segment { get { return new byte[0]; } }
    }
}
