/*
 * A text-box cell that paints an optional image or icon to the left or right of its text. SetImage
 * stores the picture and its size. Paint reserves padding on the chosen side from that size,
 * paints the base cell, and then draws the picture over it, centred vertically. If both an image
 * and an icon were set, the image is drawn.
 */
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.UI.DataGridViewCells
{
    public class DataGridViewImageTextBoxCell : DataGridViewTextBoxCell
    {
        private const int DEFAULT_IMG_X_OFFSET = 5;
        private const ImageAlignment DEFAULT_IMG_ALIGN = ImageAlignment.Left;

        private ImageAlignment _imgAlignment;
        /// <summary>
        /// These come from the last SetImage call. ResetImage leaves them as they are, but Paint
        /// reserves and draws nothing once both pictures are null.
        /// </summary>
        private int _imgWidth, _imgHeight;
        
        private Icon _ico;
        private Image _img;

        public DataGridViewImageTextBoxCell() {}

        /// <summary>
        /// Setting an icon does not clear an image set earlier, and that image still wins when
        /// painting.
        /// </summary>
        public void SetImage(Icon ico)
        {
            _ico = ico;
            _setDimension((int) ico.Width, (int) ico.Height);
        }

        public void SetImage(Image image)
        {
            _img = image;
            _setDimension((int)image.Width, (int)image.Height);
        }

        public void ResetImage()
        {
            _img = null;
            _ico = null;
        }

        #region Properties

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

        #endregion

        private void _setDimension(int width, int height)
        {
            _imgWidth = width;
            _imgHeight = height;
        }

        #region Override

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            int leftOffset = 0;
            int rightOffset = 0;
            int pointX = 0;

            if (_ico != null || _img != null)
            {
                if (_imgAlignment == ImageAlignment.Left)
                {                    
                    // With a 16-pixel picture on the left, this gives 21 pixels of left padding,
                    // and the picture is drawn at cellBounds.X + 5.
                    leftOffset = _imgWidth + DEFAULT_IMG_X_OFFSET; // padding left
                    pointX = cellBounds.X + DEFAULT_IMG_X_OFFSET; // X Image Offset   
                }
                else if (_imgAlignment == ImageAlignment.Right)
                {
                    rightOffset = _imgWidth + DEFAULT_IMG_X_OFFSET; // padding right                    
                    // With a cell at X 100 and width 120 and a 16-pixel picture, pointX is 100 +
                    // 120 - 16 - 5 = 199, and 21 pixels are kept free on the right. With any other
                    // alignment, no padding is reserved and pointX stays 0.
                    pointX = cellBounds.X + cellBounds.Width - _imgWidth - DEFAULT_IMG_X_OFFSET; // X Image Offset
                }

            }

            // Left and right padding are replaced here; top and bottom are kept from the style.
            cellStyle.Padding = new Padding(leftOffset, cellStyle.Padding.Top, 
                rightOffset, cellStyle.Padding.Bottom);

            // The base cell is painted first so the picture drawn afterwards lands on top of it.
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

            
            // Centres the picture vertically: a 22-pixel cell and a 16-pixel image give a pointY
            // of 3.
            int pointY = (cellBounds.Height - _imgHeight) / 2; // Y offset
            if (_img != null)
            {
                graphics.DrawImage(_img, pointX, cellBounds.Y + pointY);
            }
            else if (_ico != null)
            {                
                graphics.DrawIcon(_ico, pointX, cellBounds.Y + pointY);
            }
        }
        #endregion
    }
}
