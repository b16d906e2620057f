using System.Drawing;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents the visible apt of a display.
    /// </summary>
    public interface IVisualArea
    {
        /// <summary>
        /// Gets the visible rows.
        /// </summary>
        int Rows { get; }

        /// <summary>
        /// Gets the visible columns.
        /// </summary>
        int Cols { get; }

        /// <summary>
        /// Gets the virtual rows.
        /// </summary>
        int VirtualRows { get; }

        /// <summary>
        /// Gets the virtual columns.
        /// </summary>
        int VirtualCols { get; }

        /// <summary>
        /// Gets the color of the background.
        /// </summary>
        Color BackgroundColor { get; }

        /// <summary>
        /// Gets the color of the foreground.
        /// </summary>
        Color ForegroundColor { get; }
    }
}
