/*
 * Paints an icon at the right end of a text cell and records where it went, so a caller can ask
 * whether a point hits the icon or the text. Paint draws the normal text cell first, clears a
 * strip to the icon's left with the back colour, draws the icon, and then stores its bounds.
 * GetItemAt reads only those stored bounds, so its answer reflects the last paint.
 */
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.UI.DataGridViewCells
{
    public class DataGridViewIconTextBoxCell : DataGridViewTextBoxCell
    {
        private const int BAR_HDISTANCE_FROM_BORDER = 3;
        private const int BAR_VDISTANCE_FROM_BORDER = 1;
        private const int BAR_HDISTANCE_FROM_TEXT = 8;
        /// <summary>
        /// Set by Paint relative to the cell's own origin, because cellBounds.X and Y are not
        /// added. GetItemAt therefore expects cell-relative coordinates, and this stays empty until
        /// the first paint that has an icon.
        /// </summary>
        private Rectangle _IcoBounds;


        public enum eClickedItem
        {
            Text,
            Icon
        }

        public eClickedItem GetItemAt(int x, int y)
        {
            // All four edges count as inside because every comparison is inclusive.
            if ((x >= _IcoBounds.X && x <= (_IcoBounds.X + _IcoBounds.Width)) &&
                (y >= _IcoBounds.Y && y <= _IcoBounds.Y + _IcoBounds.Height))
            {
                return eClickedItem.Icon;
            }

            return eClickedItem.Text;
        }

        private Icon _icoValue;
        public Icon Icon
        {
            get { return _icoValue; }
            // Assigning does not invalidate the cell; the new icon appears on the next Paint.
            set { if (_icoValue != value) _icoValue = value; }
        }
        protected override void Paint(System.Drawing.Graphics graphics, System.Drawing.Rectangle clipBounds, 
                                System.Drawing.Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, 
                                object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, 
                                DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, 
                        cellStyle, advancedBorderStyle, paintParts);
            if (Icon != null)
            {
                int iSizeX = cellBounds.Height - 2; //原來高度減二就等於箭頭大小
                // Example: a cell at X 10 that is 100 wide and 22 high gives iSizeX 20 and
                // currentX 10 + 100 - 26 = 84, so the strip cleared next spans 76 to 84.
                int currentX = cellBounds.X + cellBounds.Width - (BAR_HDISTANCE_FROM_BORDER * 2 + iSizeX);
                int currentY = cellBounds.Y + 3;

                Brush brush = new SolidBrush(cellStyle.BackColor);
                graphics.FillRectangle(brush, currentX - BAR_HDISTANCE_FROM_TEXT, cellBounds.Y + 1, 
                                    BAR_HDISTANCE_FROM_TEXT, cellBounds.Height - 3);
                brush.Dispose();
                graphics.DrawIcon(_icoValue, currentX, currentY);

                _IcoBounds = new Rectangle(cellBounds.Width - (BAR_HDISTANCE_FROM_BORDER * 2 + iSizeX), 
                    BAR_VDISTANCE_FROM_BORDER, cellBounds.Width, cellBounds.Height - BAR_VDISTANCE_FROM_BORDER*2);
            }
        }

        public override object Clone()
        {
            DataGridViewIconTextBoxCell cell = base.Clone() as DataGridViewIconTextBoxCell;
            // Copies the icon reference, so the clone and the original share one Icon object.
            cell.Icon = this.Icon;
            return cell;
        }

    }
}
