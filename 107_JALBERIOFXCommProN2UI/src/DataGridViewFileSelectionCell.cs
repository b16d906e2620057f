/*
 * A grid text cell that paints a "..." button over its rightmost strip. ButtonClicked lets the
 * grid's handlers test whether a click, given relative to the cell, hit that strip. The visibility
 * flag drives painting and hit testing alike, and Clone carries it over.
 */
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Text cell of the download grid with a browse button at its right edge.
    /// </summary>
    public class DataGridViewFileSelectionCell : DataGridViewTextBoxCell
    {
        /// <summary>
        /// Painting and hit testing both use this width, so the drawn button and the clickable area
        /// stay the same.
        /// </summary>
        private const int BUTTON_WIDTH = 20;
        private bool _buttonVisible = true;

        public bool ButtonVisible
        {
            get { return _buttonVisible; }
            set
            {
                _buttonVisible = value;
                // Only a cell that sits in a grid and in a real row (index zero or above) is
                // repainted. Otherwise the new value is just stored.
                if (this.DataGridView != null && this.RowIndex >= 0)
                    this.DataGridView.InvalidateCell(this);
            }
        }

        /// <summary>
        /// True when the point, relative to the cell, lies on the visible button.
        /// </summary>
        public bool ButtonClicked(Point location)
        {
            if (!_buttonVisible || this.DataGridView == null || this.RowIndex < 0)
                return false;
            Size size = this.Size;
            // For a cell 120 pixels wide, X values from 100 through 119 count as a click on the
            // button.
            return location.X >= size.Width - BUTTON_WIDTH && location.X < size.Width;
        }

        public override object Clone()
        {
            // base.Clone creates the derived type but copies only base cell state, so the flag has
            // to be copied here.
            DataGridViewFileSelectionCell cell = (DataGridViewFileSelectionCell)base.Clone();
            cell._buttonVisible = _buttonVisible;
            return cell;
        }

        protected override void Paint(System.Drawing.Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates cellState, object value, object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            // The base text is painted first, so the button is drawn over the right end of the
            // text.
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
            if (_buttonVisible)
            {
                Rectangle button = new Rectangle(cellBounds.Right - BUTTON_WIDTH, cellBounds.Top, BUTTON_WIDTH, cellBounds.Height - 1);
                ControlPaint.DrawButton(graphics, button, ButtonState.Normal);
                TextRenderer.DrawText(graphics, "...", cellStyle.Font, button, SystemColors.ControlText);
            }
        }
    }
}
