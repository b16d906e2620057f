/*
 * Mouse event data tied to a display area, with the click count fixed at 1 and the wheel delta at
 * 0.
 */
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public class AreaMouseEventArgs : MouseEventArgs
    {
        #region Construction

        public AreaMouseEventArgs( int x, int y, DisplayArea area, MouseButtons button ) : base( button, 1, x, y, 0 )
        {
            mArea = area;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Converts the event position to coordinates relative to the area's top-left corner: X 150
        /// in an area starting at X 100 gives 50.
        /// </summary>
        public Point AbsoluteLocation
        {
            get
            {
                int x = this.X - mArea.Area.X;
                int y = this.Y - mArea.Area.Y;

                return new Point( x, y );
            }
        }

        public DisplayArea Area
        {
            get { return mArea; }
        }

        #endregion

        #region Fields

        private DisplayArea mArea;

        #endregion
    }
}
