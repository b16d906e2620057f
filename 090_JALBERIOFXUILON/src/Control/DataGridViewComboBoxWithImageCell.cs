/*
 * A combo-box grid cell that can paint an image at its left edge with the cell's value as text
 * beside it. With no image set, it paints exactly like the base combo cell. With an image set, the
 * base paints the cell with an empty value, and then this class draws the text and the image on
 * top.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace JALBERIO.FX.UI.LON.Control
{
    public class DataGridViewComboBoxWithImageCell : DataGridViewComboBoxCell
    {
        private Image _imageValue;

        //This is the method to clone the cell.
        public override object Clone()
        {
            // Image is set on the clone so the copied cell paints with the same image as this one.
            DataGridViewComboBoxWithImageCell cell = base.Clone() as DataGridViewComboBoxWithImageCell;
            cell.Image = Image;
            return cell;
        }

        public Image Image
        {
            get
            {
                return _imageValue;
            }
            set
            {
                if (_imageValue != value)
                {
                    this._imageValue = value;
                }
            }
        }

        //Overrides the paint method of the DataGridViewComboBoxCell class.
        protected override void Paint(System.Drawing.Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            if (Image == null)
            {
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
            }
            else
            {
                // Empty value and formatted value stop the base from drawing the text under the
                // image; the text is drawn again below at an offset.
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, "", "", errorText, cellStyle, advancedBorderStyle, paintParts);

                // Draw text next to image
                Font oFont = cellStyle.Font;
                SolidBrush oBrush = new SolidBrush(cellStyle.ForeColor);
                if (oFont != null && oBrush != null)
                {
                    Rectangle rTextBounds = new Rectangle();

                    int rowPadding = 18;
                    Size oTextSize = TextRenderer.MeasureText(Convert.ToString(value), oFont);
                    // The text is centred against the image height, not the cell height. With a
                    // 16-pixel image and 13-pixel text, the top is cellBounds.Y + 3/2 = Y + 1
                    // (integer division).
                    rTextBounds.Y = cellBounds.Y + (Image.Size.Height - oTextSize.Height) / 2;
                    rTextBounds.X = cellBounds.X + Image.Size.Width;
                    // The text starts right after the image and stops rowPadding short of the
                    // right edge. A 100-pixel cell with a 16-pixel image gives 100 - (16 + 18) =
                    // 66 pixels for the text.
                    rTextBounds.Width = cellBounds.Width - (Image.Size.Width + rowPadding);
                    rTextBounds.Height = oTextSize.Height;

                    graphics.DrawString(Convert.ToString(value), oFont, oBrush, rTextBounds);
                }

                // The container confines SetClip to the image drawing; EndContainer restores the
                // clip that was in force before.
                GraphicsContainer qContainer = graphics.BeginContainer();
                graphics.SetClip(cellBounds); // limit paint to cell
                graphics.DrawImageUnscaled(Image, cellBounds.Location); // drawimage starting at right location
                graphics.EndContainer(qContainer);
                oBrush.Dispose();
            }
        }
    }
}
