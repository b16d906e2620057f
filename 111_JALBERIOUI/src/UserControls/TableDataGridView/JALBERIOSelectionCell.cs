/*
 * A text-box cell with a push button painted at its right edge and an optional icon or image at
 * its left. Paint pads the text away from both, paints the base cell, then the button with
 * ButtonText and ButtonState, then the picture. It also records where the button starts so that
 * other code in the assembly can read ButtonXPosition. When both an icon and an image are set, the
 * icon is drawn.
 */
using System.Windows.Forms;
using System.Drawing;
using System.Windows.Forms.VisualStyles;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
    public class JALBERIOSelectionCell : DataGridViewTextBoxCell
    {
        private const string DEFAULT_BUTTON_TEXT = "...";
        private const int DEFAULT_BUTTON_WIDTH = 25;
        private const int DEFAULT_ICO_X_OFFSET = 5;

        /// <summary>
        /// Set only by Paint, so it stays 0 until the cell is first painted.
        /// </summary>
        private int _buttonXPosition;
        private int _imgWidth, _imgHeight;

        private string _buttonText = DEFAULT_BUTTON_TEXT;
        private int _buttonWidth = DEFAULT_BUTTON_WIDTH;
        
        private Icon _ico;
        private Image _img;
        private PushButtonState _buttonState = System.Windows.Forms.VisualStyles.PushButtonState.Normal;

        #region Constructors

        public JALBERIOSelectionCell() { }
        #endregion

        /// <summary>
        /// Does not clear an image set earlier; Paint draws the icon in preference to it.
        /// </summary>
        public void SetImage(Icon Ico)
        {
            _ico = Ico;
            _imgWidth = _ico.Width;
            _imgHeight = _ico.Height;
        }

        public void SetImage(Image Image)
        {
            _img = Image;
            _imgWidth = _img.Width;
            _imgHeight = _img.Height;
        }
        
        public string ButtonText
        {
            get { return _buttonText; }
            set { _buttonText = value; }
        }

        public int ButtonWidth
        {
            get { return _buttonWidth; }
            set { _buttonWidth = value; }
        }

        /// <summary>
        /// Drawn as given, since nothing in this class changes it; callers set states such as
        /// Pressed or Hot themselves.
        /// </summary>
        public PushButtonState ButtonState
        {
            get { return _buttonState; }
            set { _buttonState = value; }
        }

        public Icon Icon
        {
            get { return _ico; }
        }

        public Image Image
        {
            get { return _img; }
        }

        /// <summary>
        /// Measured from the cell's left edge, not from the grid's.
        /// </summary>
        internal int ButtonXPosition
        {
            get { return _buttonXPosition; }
        }

        #region Override

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {                        
            int leftOffset = 0;
            // The right padding always equals the button width, so the text is laid out clear of
            // the button.
            int rightOffset = _buttonWidth;

            if (_ico != null || _img != null)
            {
                leftOffset = _imgWidth + DEFAULT_ICO_X_OFFSET;
            }

            cellStyle.Padding = new Padding(leftOffset, cellStyle.Padding.Top, 
                rightOffset, cellStyle.Padding.Bottom);
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

            // Paint button
            int dx = cellBounds.X + cellBounds.Width - _buttonWidth; // X offset             
            // The button fills the cell height less one pixel. For example, a cell at X 50 with
            // width 150 and the default 25-pixel button puts the button at X 175.
            Rectangle r = new Rectangle(dx, cellBounds.Y, _buttonWidth, cellBounds.Height - 1);
            ButtonRenderer.DrawButton(graphics, r, _buttonText, this.DataGridView.Font, TextFormatFlags.HorizontalCenter, false, _buttonState);
                                    
            // Cell-relative: for that example, 150 - 25 = 125.
            _buttonXPosition = cellBounds.Width - _buttonWidth;

            // Paint image o Icon
            dx = cellBounds.X + DEFAULT_ICO_X_OFFSET; // X offset             
            // The picture is centred vertically; like the left padding, its size comes from the
            // last SetImage call.
            int dy = (cellBounds.Height - _imgHeight) / 2; // Y offset
            if (_ico != null)
            {
                graphics.DrawIcon(_ico, dx, cellBounds.Y + dy);
            }
            else if (_img != null)
            {
                graphics.DrawImage(_img, dx, cellBounds.Y + dy);
            }
        }
        #endregion
    }    
}
