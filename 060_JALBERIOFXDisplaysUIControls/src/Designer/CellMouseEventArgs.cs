using System;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// The display cell (column, row) under the mouse, with the button pressed.
    /// </summary>
    public class CellMouseEventArgs : EventArgs
    {
        private int mX;
        private int mY;
        private MouseButtons mButton;

        public CellMouseEventArgs(int x, int y, MouseButtons button)
        {
            mX = x;
            mY = y;
            mButton = button;
        }

        public int X
        {
            get { return mX; }
        }

        public int Y
        {
            get { return mY; }
        }

        public MouseButtons Button
        {
            get { return mButton; }
        }
    }
}
