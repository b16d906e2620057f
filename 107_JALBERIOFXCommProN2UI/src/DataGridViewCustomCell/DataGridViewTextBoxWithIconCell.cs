/*
 * Draws a text cell with an icon at its right edge and records where the icon went, so a caller
 * can tell from a cell-relative click position whether the icon or the text was hit. Paint both
 * draws the icon and refreshes the rectangle that GetItemAt reads, so hit testing reflects the
 * most recent paint. Its Obsolete attribute is marked as an error, so any reference to the type
 * fails to compile.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace DataGridViewCustomCell
{
    [Obsolete("Function 'DoSomething()' is obsolete.", true)]
    public class DataGridViewTextBoxWithIconCell : DataGridViewTextBoxCell
    {
        public enum eClickedItem
        {
            Text = 0,
            Icon = 1
        }

        private const int BAR_HDISTANCE_FROM_BORDER = 3;
        private const int BAR_VDISTANCE_FROM_BORDER = 1;
        private const int BAR_HDISTANCE_FROM_TEXT = 8;

        /// <summary>
        /// Icon rectangle in cell-relative coordinates. Only Paint writes it; before the first
        /// paint with an icon it is an empty rectangle at 0,0.
        /// </summary>
        private Rectangle _IcoBounds;
        private Icon _icoValue;

        /// <summary>
        /// Points on the edges count as inside, because both comparisons are inclusive.
        /// </summary>
        public eClickedItem GetItemAt(int x, int y)
        {
            // x and y are relative to the cell's bounds
            if ((x >= _IcoBounds.X && x <= (_IcoBounds.X + _IcoBounds.Width))
                && (y >= _IcoBounds.Y && y <= (_IcoBounds.Y + _IcoBounds.Height)))
            {
                return eClickedItem.Icon;
            }
            else
            {
                return eClickedItem.Text;
            }
        }

        public Icon Icon
        {
            get { return _icoValue; }
            set
            {
                if (_icoValue != value)
                    _icoValue = value;
            }
        }

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

            if (Icon != null)
            {
                // The icon's position is computed from a square of the cell height minus 2. For
                // example, a cell at X 0 that is 100 wide and 22 high gives IcoHeight 20 and X =
                // 100 - 26 = 74.
                int IcoHeight = cellBounds.Height - 2;

                int X = cellBounds.X + (cellBounds.Width - (6 + IcoHeight));
                int Y = cellBounds.Y + BAR_VDISTANCE_FROM_BORDER + (2 * 1);

                // An 8-pixel strip left of the icon is cleared with the back colour, so text drawn
                // by the base stops short of the icon.
                Brush backgroundBrush = new SolidBrush(cellStyle.BackColor);
                graphics.FillRectangle(backgroundBrush, X - BAR_HDISTANCE_FROM_TEXT, cellBounds.Y + 1, BAR_HDISTANCE_FROM_TEXT, cellBounds.Height - 3);
                backgroundBrush.Dispose();

                graphics.DrawIcon(_icoValue, X, Y);

                _IcoBounds = new Rectangle(cellBounds.Width - (6 + IcoHeight), 1, cellBounds.Width, cellBounds.Height - 2);
            }
        }

        /// <summary>
        /// The base clone does not carry this class's icon field, so it is copied explicitly. The
        /// hit rectangle is not copied and is rebuilt on the clone's next paint.
        /// </summary>
        public override object Clone()
        {
            DataGridViewTextBoxWithIconCell cell = base.Clone() as DataGridViewTextBoxWithIconCell;
            cell.Icon = this.Icon;

            return cell;
        }
    }
}
