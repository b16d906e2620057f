using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Applications;


namespace JALBERIO.FX.UI.AppPointPlugIn
{
    /// <summary>
    /// Defines a Value Cell within a DataGridView
    /// </summary>
    class ValueCell : DataGridViewTextBoxCell
    {
		public ValueCell()
		{
			ToolTipText = "";
		}

        private TreeGridNode
        pGetParent()
        {
            // Every row in this grid must be a TreeGridNode, and the cell must belong to a row.
            return (TreeGridNode)DataGridView.Rows[RowIndex];
        }

        protected override void Paint(System.Drawing.Graphics graphics, System.Drawing.Rectangle clipBounds, System.Drawing.Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            // Item types other than network and device items always show their value.
            bool bShowIcon = false;
            TreeGridNode node = pGetParent();

            // Scheduled items show a calendar icon instead of their value
            if (node.ItemType == ItemTypes.NetworkItem)
                bShowIcon = node.IsPermanent() && node.IsScheduler();
            else if (node.ItemType == ItemTypes.DeviceItem)
                bShowIcon = node.IsExplicitCP() && node.IsScheduler();

            if (bShowIcon)
            {
                // Paint the cell WITHOUT the value
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, "", "", errorText, cellStyle, advancedBorderStyle, paintParts);

                // Save the current clipping region, then clip to the cell bounds
                System.Drawing.Region oldRegion = graphics.Clip;
                // This stops an image larger than the cell from drawing over neighbouring cells.
                // The saved region is put back afterwards.
                using (Region cellRegion = new Region(cellBounds))
                    graphics.Clip = cellRegion;

                // Draw the image
                Image img = Resources.img_calendar;
                // Centered horizontally and aligned to the top of the cell. With a 100-pixel cell
                // and a 16-pixel image, the image is drawn at X+42.
                graphics.DrawImage(img, cellBounds.X + (cellBounds.Width / 2) - (img.Width / 2), cellBounds.Y);

                // Restore the old clip region
                graphics.Clip = oldRegion;
                oldRegion.Dispose();
            }
            else
            {
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
            }
        }
    }
}
