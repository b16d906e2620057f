/*
 * Screen geometry and colours of a display: the visible rows and columns, separate virtual row and
 * column counts, and background and foreground System.Drawing.Color values. IDisplay exposes it as
 * VisualArea.
 */
using System.Drawing;

namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Contains all visual information about a display.
    /// </summary>
    public interface IVisualArea
    {
        int Rows
        {
            get;
        }

        int Cols
        {
            get;
        }

        int VirtualRows
        {
            get;
        }

        int VirtualCols
        {
            get;
        }

        Color BackgroundColor
        {
            get;
        }

        Color ForegroundColor
        {
            get;
        }
    }
}
