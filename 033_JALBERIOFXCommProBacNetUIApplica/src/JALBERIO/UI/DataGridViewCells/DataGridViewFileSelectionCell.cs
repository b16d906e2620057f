/*
 * Grid text cell that, while ButtonVisible is set, reserves the rightmost BUTTON_WIDTH (22) pixels
 * for a drawn "..." button. Paint draws the text in the remaining width and renders the button
 * with ButtonRenderer. ButtonClicked hit-tests a cell-relative point against the same strip, so
 * the grid's owner can tell a button click from a text click. The flag is carried through Clone,
 * which the grid uses to make cells from a column template.
 */
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.UI.DataGridViewCells
{
    /// <summary>
    /// A text cell showing a file name with a "..." button on its right; ButtonClicked tells
    /// whether a point inside the cell falls on the button.
    /// </summary>
    public class DataGridViewFileSelectionCell : DataGridViewTextBoxCell
    {
        private const int BUTTON_WIDTH = 22;
        private bool _buttonVisible = true;

        public bool ButtonVisible
        {
            get { return _buttonVisible; }
            set
            {
                _buttonVisible = value;
                // Only a cell attached to a grid row can be invalidated; a shared or template cell
                // (RowIndex -1) just keeps the new flag.
                if (DataGridView != null && RowIndex >= 0)
                    DataGridView.InvalidateCell(this);
            }
        }

        /// <summary>
        /// location is relative to the cell, as the grid's cell mouse events give it.
        /// </summary>
        public bool ButtonClicked(Point location)
        {
            if (!_buttonVisible || DataGridView == null || RowIndex < 0)
                return false;
            Size size = Size;
            // Example: on a 100 by 20 cell, X from 78 to 99 with Y from 0 to 19 hits the button,
            // while X 77 does not.
            return location.X >= size.Width - BUTTON_WIDTH && location.X < size.Width && location.Y >= 0 && location.Y < size.Height;
        }

        public override object Clone()
        {
            DataGridViewFileSelectionCell cell = (DataGridViewFileSelectionCell)base.Clone();
            // The base clone builds a fresh cell of this type, so without this line the flag would
            // fall back to its default of true.
            cell._buttonVisible = _buttonVisible;
            return cell;
        }

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            if (!_buttonVisible)
            {
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
                return;
            }

            // The text is painted in the width left beside the button, so it cannot run underneath
            // it.
            Rectangle textBounds = new Rectangle(cellBounds.X, cellBounds.Y, cellBounds.Width - BUTTON_WIDTH, cellBounds.Height);
            base.Paint(graphics, clipBounds, textBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

            // One pixel shorter than the cell, leaving its bottom row uncovered.
            Rectangle buttonBounds = new Rectangle(cellBounds.Right - BUTTON_WIDTH, cellBounds.Y, BUTTON_WIDTH, cellBounds.Height - 1);
            ButtonRenderer.DrawButton(graphics, buttonBounds, "...", cellStyle.Font, false, System.Windows.Forms.VisualStyles.PushButtonState.Normal);
        }
    }
}
