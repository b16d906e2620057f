/*
 * Text cell that draws one icon or image beside its text, on the left or the right, and widens the
 * style's padding so the text does not run under it. SetImage stores the picture and its size.
 * Paint sets the left or right padding from that size, lets the base class draw the text, and then
 * draws the picture on top, centred vertically. An image takes priority over an icon when both
 * have been set.
 */
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using JALBERIO.UI.DataGridViewCells;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
    public class JALBERIOTextImageCell : DataGridViewTextBoxCell
    {
        private const int DEFAULT_IMG_X_OFFSET = 5;
        private const ImageAlignment DEFAULT_IMG_ALIGN = ImageAlignment.Left;

        private ImageAlignment _imgAlignment;
        /// <summary>
        /// Width and height come from whichever SetImage overload ran last, even when the other
        /// picture is the one painted.
        /// </summary>
        private int _imgWidth;
        private int _imgHeight;
        private Icon _ico = null;
        private Image _img = null;

        public JALBERIOTextImageCell() : base() { }

        // #################################################################################################################
        // Function : SetImage
        // Icon property method
        // #################################################################################################################

        public void SetImage(Icon Ico)
        {
            // Passing a null icon throws NullReferenceException when its width is read. Setting an
            // icon does not clear an earlier image.
            _ico = Ico;
            _imgWidth = _ico.Width;
            _imgHeight = _ico.Height;
        }

        // #################################################################################################################
        // Function : SetImage
        // Image property method
        // #################################################################################################################

        public void SetImage(Image Image)
        {
            // Same rules as the icon overload: a null image throws, and an icon set earlier is
            // kept.
            _img = Image;
            _imgWidth = _img.Width;
            _imgHeight = _img.Height;
        }

        // #################################################################################################################
        // Function : Properties
        // #################################################################################################################

        public ImageAlignment ImageAlignment
        {
            get { return _imgAlignment; }
            set { _imgAlignment = value; }
        }

        public Image Image
        {
            get { return _img; }
        }

        public Icon Icon
        {
            get { return _ico; }
        }

        // #################################################################################################################
        // Function :  Paint
        // #################################################################################################################

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds,
                                      int rowIndex, DataGridViewElementStates cellState,
                                      object value, object formattedValue, string errorText,
                                      DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle,
                                      DataGridViewPaintParts paintParts)
        {
            int iPadLeft = 0;
            int iPadRight = 0;
            int imgStartX = 0;

            if ((_ico != null) || (_img != null))
            {
                // Example with a 16-pixel picture: Left pads the text by 21 and draws at
                // cellBounds.X + 5, while Right in a cell at X 50 that is 120 wide pads the right
                // by 21 and draws at 50 + 120 - 16 - 5 = 149. Any other alignment reserves no
                // padding and leaves imgStartX at 0.
                if (_imgAlignment == ImageAlignment.Left)
                {
                    /* Offset text by image width */
                    iPadLeft = _imgWidth + DEFAULT_IMG_X_OFFSET;

                    /* Align image with the offset left border => the cell left border */
                    imgStartX = cellBounds.X + DEFAULT_IMG_X_OFFSET;
                }
                else if (_imgAlignment == ImageAlignment.Right)
                {
                    /* Do not offset the text */

                    /* Avoid text to overscale the image */
                    iPadRight = _imgWidth + DEFAULT_IMG_X_OFFSET;

                    /* Align image with the cell right border */
                    imgStartX = cellBounds.X + cellBounds.Width - _imgWidth - DEFAULT_IMG_X_OFFSET;
                }
            }

            // Left and right padding on the style passed in are replaced on every paint, so with
            // no picture both become 0. Top and bottom padding are kept.
            cellStyle.Padding = new Padding(iPadLeft, cellStyle.Padding.Top, iPadRight, cellStyle.Padding.Bottom);

            // The text is painted first, so the picture drawn afterwards sits on top of the padded
            // area.
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText,
                       cellStyle, advancedBorderStyle, paintParts);

            // Integer centring within the cell: a height of 22 and a 16-pixel picture give 3. A
            // picture taller than the cell gives a negative offset and starts above the cell's
            // top.
            int imgStartY = (cellBounds.Height - _imgHeight) / 2;

            if (_img != null)
            {
                graphics.DrawImage(_img, imgStartX, cellBounds.Y + imgStartY);
            }
            else if (_ico != null)
            {
                graphics.DrawIcon(_ico, imgStartX, cellBounds.Y + imgStartY);
            }
        }
    }
}
