/*
 * Renders an integer percentage cell value as a gradient progress bar with evenly spaced divider
 * lines and a centred "N% " label. String values are redrawn in a custom colour, but only when one
 * has been set. SetValue replaces out-of-range integers with 0 before they are stored, so Paint
 * only ever sees 0 to 100. The bar, background and text colours are static, so every instance
 * shares them. The Obsolete attribute is marked as an error, so any code that references this type
 * fails to compile.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataGridViewCustomCell
{
    [Obsolete("Class 'DataGridViewProgressBarCell' is obsolete. Use JALBERIO.Common.UI.Controls.DataGridViewProgressBarCell", true)]
    public class DataGridViewProgressBarCell : DataGridViewTextBoxCell
    {
        /// <summary>
        /// Insets in pixels between the cell border and the bar; the bar's width and height each
        /// shrink by twice this value.
        /// </summary>
        private const int BAR_HDISTANCE_FROM_BORDER = 3;
        private const int BAR_VDISTANCE_FROM_BORDER = 3;
        /// <summary>
        /// Number of segments the bar width is divided into when spacing the divider lines.
        /// </summary>
        private const int BAR_NUMBER_OF_STEP = 20;

        /// <summary>
        /// These colours are static, so a write from any instance changes the look of every
        /// progress cell.
        /// </summary>
        private static Color _BackGroundColor = SystemColors.Window;
        private static Color _BarColor = SystemColors.Highlight;
        private static Color _TextColor = SystemColors.WindowText;

        /// <summary>
        /// Per-instance colour for string values. While it stays at the default window-text colour,
        /// Paint skips its own string drawing.
        /// </summary>
        private Color _StringColor = SystemColors.WindowText;

        /// <summary>
        /// Picks the bar colour based on whether visual styles are on. Because the field is static,
        /// the most recently constructed cell sets it for all cells.
        /// </summary>
        public DataGridViewProgressBarCell()
        {
            if (Application.RenderWithVisualStyles == false)
            {
                _BarColor = SystemColors.Highlight;
            }
            else
            {
                _BarColor = Color.LimeGreen;
            }
        }

        /// <summary>
        /// Only int values are checked. Anything below 0 or above 100, such as 150 or -5, is stored
        /// as 0. Strings, null and other types pass through unchanged.
        /// </summary>
        protected override bool SetValue(int rowIndex, object value)
        {
            if ((value != null) && (value is int))
            {
                if (((int)value < 0) || ((int)value > 100))
                {
                    value = 0;
                }
            }

            return base.SetValue(rowIndex, value);
        }

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            // Layout is suspended for the whole drawing and resumed after either branch finishes.
            DataGridView.SuspendLayout();

            Style.ForeColor = _BackGroundColor; // intercell drawing in base method
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
            
            // Only int values get a bar. The base has already drawn the borders and background for
            // every value type.
            if (value is int)
            {
                Brush backgroundBrush = new SolidBrush(_BackGroundColor);
                graphics.FillRectangle(backgroundBrush, cellBounds.X, cellBounds.Y, cellBounds.Width - 1, cellBounds.Height - 1);

                // Worked example for a cell 106 pixels wide at 50%: totalWidth = 106 - 6 - 1 = 99,
                // X is 3 pixels in, and barWidth = 99 / 100 * 50 = 49.5, which is truncated to 49
                // when drawn.
                float totalWidth = cellBounds.Width - (2 * BAR_HDISTANCE_FROM_BORDER) - 1;
                float X = cellBounds.X + BAR_HDISTANCE_FROM_BORDER;
                float Y = cellBounds.Y + BAR_VDISTANCE_FROM_BORDER;
                float barWidth = (totalWidth / 100) * (int)value; // at %
                float barHeight = cellBounds.Height - (2 * BAR_VDISTANCE_FROM_BORDER);

                // This is the same hue at alpha 100. Both brushes span the full bar height. The
                // lower half is drawn with the first brush and the upper half with the reversed
                // second brush, so the halves meet in matching colours at the middle and fade
                // toward the top and bottom edges.
                Color endBarColor = Color.FromArgb(100, _BarColor.R, _BarColor.G, _BarColor.B);
                System.Drawing.Drawing2D.LinearGradientBrush gradientBarBrush1 = new System.Drawing.Drawing2D.LinearGradientBrush(new Rectangle((int)X, (int)Y, cellBounds.Width, (int)barHeight), _BarColor, endBarColor, System.Drawing.Drawing2D.LinearGradientMode.Vertical);
                graphics.FillRectangle(gradientBarBrush1, (int)X, (int)(Y + barHeight / 2), (int)barWidth, (int)(barHeight / 2));
                gradientBarBrush1.Dispose();

                System.Drawing.Drawing2D.LinearGradientBrush gradientBarBrush2 = new System.Drawing.Drawing2D.LinearGradientBrush(new Rectangle((int)X, (int)Y, cellBounds.Width, (int)barHeight), endBarColor, _BarColor, System.Drawing.Drawing2D.LinearGradientMode.Vertical);
                graphics.FillRectangle(gradientBarBrush2, (int)X, (int)Y, (int)barWidth, (int)(barHeight / 2));
                gradientBarBrush2.Dispose();

                // Divider lines are drawn in the background colour across the whole track, whether
                // filled or not. With totalWidth 99, oneHachWidth is 99 / 20 = 4, so lines fall at
                // X+4, X+10, X+16 and so on (a step of 4 + 2) while below X+100. The do-while
                // always draws at least one line.
                Pen hachPen = new Pen(backgroundBrush);
                int oneHachWidth = (int)totalWidth / BAR_NUMBER_OF_STEP;
                int hpos = (int)X + oneHachWidth;
                int barEnd = (int)X + (cellBounds.Width - (2 * BAR_HDISTANCE_FROM_BORDER));
                do
                {
                    graphics.DrawLine(hachPen, new Point(hpos, (int)Y), new Point(hpos, (int)(Y + barHeight)));
                    hpos = hpos + oneHachWidth + 2;
                }
                while (hpos < barEnd);
                hachPen.Dispose();
                backgroundBrush.Dispose();

                // The label is centred on the cell, not on the bar. Its rectangle is filled with
                // the background colour first so that neither the bar nor the divider lines cross
                // the digits.
                Font textFont = new Font("Microsoft Sans Serif", 7, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
                string textToWrite = " " + ((int)value).ToString() + "% ";

                SizeF textSize = graphics.MeasureString(textToWrite, textFont);
                float width = (cellBounds.Width / 2) - (textSize.Width / 2);

                float writeX = cellBounds.X + width;
                float writeY = cellBounds.Y + BAR_VDISTANCE_FROM_BORDER + (2 * 1);

                Brush backgroundTextBrush = new SolidBrush(_BackGroundColor);
                graphics.FillRectangle(backgroundTextBrush, writeX, writeY, textSize.Width, textSize.Height);

                Brush textBrush = new SolidBrush(_TextColor);
                graphics.DrawString(textToWrite, textFont, textBrush, writeX, writeY);
                textBrush.Dispose();
                backgroundTextBrush.Dispose();
                textFont.Dispose();
            }
            else
            {
                // The cell is cleared to the window colour and the string is drawn at a fixed 1,4
                // pixel offset from the cell corner.
                if ((value is string) && (_StringColor != SystemColors.WindowText))
                {
                    Brush backgroundBrush = new SolidBrush(SystemColors.Window);
                    graphics.FillRectangle(backgroundBrush, cellBounds.X, cellBounds.Y, cellBounds.Width - 1, cellBounds.Height - 1);

                    Font textFont = new Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
                    Brush textBrush = new SolidBrush(_StringColor);
                    graphics.DrawString((string)value, textFont, textBrush, cellBounds.X + 1, cellBounds.Y + 4);
                    textBrush.Dispose();
                    backgroundBrush.Dispose();
                    textFont.Dispose();
                }
            }

            DataGridView.ResumeLayout();
        }

        /// <summary>
        /// Setting this does not invalidate the cell; the new colour appears at the next repaint.
        /// </summary>
        public Color StringColor
        {
            get { return _StringColor; }
            set { _StringColor = value; }
        }
    }
}
