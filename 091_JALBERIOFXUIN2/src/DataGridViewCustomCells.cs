/*
 * Two DataGridView cell types that change how a cell is painted. The image text cell paints its
 * normal background and border with empty text. It then draws its own text shifted right past the
 * image, and the image itself at the cell's top-left corner. The check box cell paints normally
 * while enabled; when disabled it paints the background, the border and a greyed glyph centred in
 * the cell. Both override Clone so their extra state survives copying.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
namespace JALBERIO.FX.UI.N2
{
    /// <summary>
    /// Text cell that paints an optional image at its left edge; with no image set it behaves as a
    /// plain text box cell.
    /// </summary>
    public class DataGridViewTextBoxWithImageCell : DataGridViewTextBoxCell
    {
        Image _imageValue;

        public DataGridViewTextBoxWithImageCell()
            : base()
        {
        }

        /// <summary>
        /// base.Clone creates a cell of this type but copies only the base cell's settings, so the
        /// image reference is assigned here and both cells then share the same Image object.
        /// </summary>
        public override object Clone()
        {
            DataGridViewTextBoxWithImageCell ret = (DataGridViewTextBoxWithImageCell)base.Clone();
            ret.Image = this.Image;
            return ret;
        }

        //Gets or sets the image for the DataGridViewTextBoxWithImageCell.
        public Image Image
        {
            get
            {
                return _imageValue;
            }
            set
            {
                if (this._imageValue != value)
                {
                    this._imageValue = value;
                }
            }
        }

        //Override Paint to draw the image to the left of the text.
        protected override void Paint(Graphics graphics,
            Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates cellState, object value,
            object formattedValue, string errorText, DataGridViewCellStyle cellStyle,
            DataGridViewAdvancedBorderStyle advancedBorderStyle,
            DataGridViewPaintParts paintParts)
        {
            // Without an image, all painting, including formatting and selection colours, is left
            // to the base cell.
            if (this.Image == null)
            {
                //Use the base CellTextBox Paint method
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState,
                           value, formattedValue, errorText, cellStyle,
                           advancedBorderStyle, paintParts);
            }
            else
            {
                //Draw a blank DataGridViewTextBoxWithImageCell (text is "") 
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState,
                            "", "", errorText, cellStyle,
                            advancedBorderStyle, paintParts);

                //Brush information for painting in the DataGridViewTextBoxWithImageCell
                Font font = cellStyle.Font;
                // The brush is disposed at the end of this branch; the font belongs to the cell
                // style and is not disposed here.
                SolidBrush brush = new SolidBrush(cellStyle.ForeColor);

                //Paint the text and image within the DataGridCell
                if (font != null && brush != null)
                {
                    //Calculate the size of the text to display when painting
                    Size sizeText = TextRenderer.MeasureText(Convert.ToString(value), font);

                    //Draw the text with a different size for the cell rectangle
                    int prevHeight = cellBounds.Height;
                    // The text moves down by half the difference between image and text heights,
                    // so it lines up with the image's middle rather than the cell's. A 16-pixel
                    // image with 13-pixel text gives (16 - 13) / 2 = 1 pixel; text taller than the
                    // image moves up instead.
                    cellBounds.Y += (Image.Size.Height - sizeText.Height) / 2;
                    cellBounds.Height = sizeText.Height;
                    // Shifting X and shrinking Width by the image width keeps the text from
                    // overlapping the image, which is drawn at the original left edge.
                    cellBounds.X += Image.Size.Width;
                    cellBounds.Width -= Image.Size.Width;
                    graphics.DrawString(Convert.ToString(value), font, brush, cellBounds);
                    //Change back to original cellBounds
                    cellBounds.X -= Image.Size.Width;
                    // cellBounds is restored in reverse so the clip below covers the whole cell
                    // rather than only the text strip.
                    cellBounds.Width += Image.Size.Width;
                    cellBounds.Y -= (Image.Size.Height - sizeText.Height) / 2;
                    cellBounds.Height = prevHeight;
                }

                //Draw the image clipped to the cell
                System.Drawing.Drawing2D.GraphicsContainer container =
                    graphics.BeginContainer();
                // The container scopes this clip, so EndContainer puts back the previous graphics
                // state for whatever paints next.
                graphics.SetClip(cellBounds);
                // DrawImageUnscaled draws at the image's own size; any part beyond the cell is cut
                // off by the clip.
                graphics.DrawImageUnscaled(Image, cellBounds.Location);
                graphics.EndContainer(container);

                //Clean Up
                brush.Dispose();
            }
        }

    }

    /// <summary>
    /// Check box cell that paints a greyed glyph when Enable is false; Enable changes only how the
    /// cell is painted here.
    /// </summary>
    public class DataGridViewCheckBoxCellExt : DataGridViewCheckBoxCell
    {
        private bool _enabled = true;

        public DataGridViewCheckBoxCellExt()
            : base()
        {
        }
        public bool Enable
        {
            get { return _enabled; }
            set { _enabled = value; }
        }
        /// <summary>
        /// Enable is copied explicitly because base.Clone carries only the base check box cell's
        /// settings.
        /// </summary>
        public override object Clone()
        {
            DataGridViewCheckBoxCellExt ret = (DataGridViewCheckBoxCellExt)base.Clone();
            ret.Enable = _enabled;
            return ret;
        }
        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates elementState, object value, object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            if (_enabled)
            {
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, formattedValue, errorText,
                    cellStyle, advancedBorderStyle, paintParts);
            }
            else
            {
                // Each part is painted only when the grid asks for it in paintParts, so partial
                // repaints do not overdraw other parts.
                if ((paintParts & DataGridViewPaintParts.Background) == DataGridViewPaintParts.Background)
                {
                    SolidBrush cellBackground = new SolidBrush(cellStyle.BackColor);
                    graphics.FillRectangle(cellBackground, cellBounds);
                    cellBackground.Dispose();
                }
                if ((paintParts & DataGridViewPaintParts.Border) == DataGridViewPaintParts.Border)
                {
                    PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle);
                }
                Point point = new Point(cellBounds.X, cellBounds.Y);

                // The point starts at the cell centre, and half the glyph size is subtracted
                // afterwards to get its top-left corner. For example, a 100x20 cell at (0,0) with
                // a 13x13 glyph gives (50,10) minus (6,6) = (44,4).
                point.X += cellBounds.Width / 2;
                point.Y += cellBounds.Height / 2;
                // A null or database null value paints unchecked. Any other value that cannot
                // convert to bool throws here.
                if (!(value is DBNull) && Convert.ToBoolean(value))
                {
                    // The glyph size is measured for the same state it is drawn in, so the
                    // centring matches the glyph actually painted.
                    Size glyphSize = CheckBoxRenderer.GetGlyphSize(graphics, System.Windows.Forms.VisualStyles.CheckBoxState.CheckedDisabled);
                    point.X -= glyphSize.Width / 2;
                    point.Y -= glyphSize.Height / 2;
                    CheckBoxRenderer.DrawCheckBox(graphics, point, System.Windows.Forms.VisualStyles.CheckBoxState.CheckedDisabled);

                }
                else
                {
                    Size glyphSize = CheckBoxRenderer.GetGlyphSize(graphics, System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedDisabled);
                    point.X -= glyphSize.Width / 2;
                    point.Y -= glyphSize.Height / 2;
                    CheckBoxRenderer.DrawCheckBox(graphics, point, System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedDisabled);
                }


            }
        }

    }
}
