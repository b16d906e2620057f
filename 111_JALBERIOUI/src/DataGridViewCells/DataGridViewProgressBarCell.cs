/*
 * Draws an integer cell value as a percentage bar inside a DataGridView text cell. SetValue
 * replaces any int outside 0 to 100 with 0 before storing it. Paint lets the base cell paint,
 * covers it with the background colour, then draws a gradient bar, graduation lines in the
 * background colour and the centred percentage. Strings are repainted only when StringColor
 * differs from the default. The bar, background and text colours are static, so all cells share
 * them.
 */
using System.Drawing;
using System.Windows.Forms;

using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.UI.DataGridViewCells
{
	public class DataGridViewProgressBarCell : DataGridViewTextBoxCell
	{
		private static Color _BackGroundColor = SystemColors.Window;
		private static Color _BarColor = SystemColors.Highlight;
		private static Color _TextColor = SystemColors.WindowText;
		private Color _StringColor = SystemColors.WindowText;
		private const int BAR_HDISTANCE_FROM_BORDER = 3;
		private const int BAR_VDISTANCE_FROM_BORDER = 3;
		private const int BAR_NUMBER_OF_STEP = 20;

		/// <summary>
		/// Because _BarColor is static, each new cell resets the bar colour for all cells: lime
		/// green when visual styles are active, the highlight colour otherwise.
		/// </summary>
		public DataGridViewProgressBarCell()
		{
			if (!Application.RenderWithVisualStyles)
			{
				_BarColor = SystemColors.Highlight;
			}
			else
			{
				_BarColor = Color.LimeGreen;
			}
		}

		/// <summary>
		/// Out-of-range ints are replaced with 0, not clamped: 150 and -5 both store 0. Non-int
		/// values are stored as given.
		/// </summary>
		protected override bool SetValue(int rowIndex, object value)
		{
			if (value != null)
			{
				if (value is int)
				{
					if (((int)value) < 0 || ((int)value) > 100)
						value = 0;
				}
			}

			return base.SetValue(rowIndex, value);
		}

		protected override void Paint(System.Drawing.Graphics graphics, System.Drawing.Rectangle clipBounds, System.Drawing.Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
		{
			// initialise
			this.DataGridView.SuspendLayout();

			this.Style.ForeColor = _BackGroundColor;
			base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

			if (value is int)
			{
				Brush oBrush = new SolidBrush(_BackGroundColor);
				graphics.FillRectangle(oBrush, cellBounds.X, cellBounds.Y, cellBounds.Width - 1, cellBounds.Height - 1);

				//bar
				float fbarWidth = cellBounds.Width - 2 * BAR_HDISTANCE_FROM_BORDER - 1;
				float fbarPosLeft = cellBounds.X + BAR_HDISTANCE_FROM_BORDER;
				float fbarPosTop = cellBounds.Y + BAR_VDISTANCE_FROM_BORDER;
				// Worked example for a 106 by 22 cell at value 50: width is 106 - 6 - 1 = 99, the
				// fill is 99 / 100 * 50 = 49.5, drawn as 49 pixels, and the height is 22 - 6 = 16.
				float fbarValue = fbarWidth / 100 * (int)value;
				float fbarheight = cellBounds.Height - 2 * BAR_VDISTANCE_FROM_BORDER;

				//< first half
				Color oColor = Color.FromArgb(100, _BarColor.R, _BarColor.G, _BarColor.B);
				// Both brushes span the full bar height but run in opposite directions. The colour
				// with alpha 100 of 255 therefore sits at the top and bottom edges, and the bar is
				// most opaque at its middle.
				Brush oBarGradient = new System.Drawing.Drawing2D.LinearGradientBrush(new Rectangle((int)fbarPosLeft, (int)fbarPosTop, cellBounds.Width, (int)fbarheight), _BarColor, oColor, System.Drawing.Drawing2D.LinearGradientMode.Vertical);
				graphics.FillRectangle(oBarGradient, (int)fbarPosLeft, (int)(fbarPosTop + fbarheight / 2), (int)fbarValue, (int)(fbarheight / 2));
				oBarGradient.Dispose();

				//< second half
				Brush oBarGradient1 = new System.Drawing.Drawing2D.LinearGradientBrush(new Rectangle((int)fbarPosLeft, (int)fbarPosTop, cellBounds.Width, (int)fbarheight), oColor, _BarColor, System.Drawing.Drawing2D.LinearGradientMode.Vertical);
				graphics.FillRectangle(oBarGradient1, (int)fbarPosLeft, (int)fbarPosTop, (int)fbarValue, (int)(fbarheight / 2));
				oBarGradient1.Dispose();

				//<< Draw graduations
				Pen oWhitePen = new Pen(oBrush);
				// Tick spacing uses integer division: 99 / 20 = 4. Ticks start 4 pixels in and
				// then repeat every 6 pixels (the spacing plus 2) until left plus cell width minus
				// 6. The do-while always draws at least one tick, cutting the bar into segments.
				int nGraduationSpace = (int)fbarWidth / BAR_NUMBER_OF_STEP;
				int nBarGraduationPos = (int)fbarPosLeft + nGraduationSpace;
				int nBarMaxPos = (int)fbarPosLeft + cellBounds.Width - 2 * BAR_HDISTANCE_FROM_BORDER;
				do
				{
					// drawline
					graphics.DrawLine(oWhitePen, new Point(nBarGraduationPos, (int)fbarPosTop),
						new Point(nBarGraduationPos, (int)(fbarPosTop + fbarheight)));

					nBarGraduationPos = nBarGraduationPos + nGraduationSpace + 2;
				}
				while (nBarGraduationPos < nBarMaxPos);
				oWhitePen.Dispose();
				oBrush.Dispose();

				//<< draw value
				FontFamily oFontFamily = new FontFamily("Microsoft Sans Serif");
				Font oFont = new Font(oFontFamily, (float)7, new FontStyle(), GraphicsUnit.Point, (byte)0);

				// The padding spaces widen the background box that is filled behind the text.
				string strValue = " " + ((int)value).ToString() + "% ";

				System.Drawing.SizeF oSizeF = graphics.MeasureString(strValue, oFont);

				// Centres the text horizontally within the whole cell; its top sits 5 pixels below
				// the cell edge.
				float fTextXPos = cellBounds.Width / 2 - oSizeF.Width / 2;

				float fPosLeft = cellBounds.X + fTextXPos;
				float fPostop = cellBounds.Y + BAR_VDISTANCE_FROM_BORDER + 2;

				Brush oBackGroundColorBrush = new SolidBrush(_BackGroundColor);
				graphics.FillRectangle(oBackGroundColorBrush, fPosLeft, fPostop, oSizeF.Width, oSizeF.Height);

				Brush oBrown = new SolidBrush(_TextColor);
				graphics.DrawString(strValue, oFont, oBrown, fPosLeft, fPostop);
				oBrown.Dispose();
				oBackGroundColorBrush.Dispose();
				oFont.Dispose();
				oFontFamily.Dispose();
			}
			else if (value is string && _StringColor != SystemColors.WindowText)
			{
				Brush oStringColorBrush = new SolidBrush(SystemColors.Window);
				graphics.FillRectangle(oStringColorBrush, cellBounds.X, cellBounds.Y, cellBounds.Width - 1, cellBounds.Height - 1);

				FontFamily oFontFamily = new FontFamily("Microsoft Sans Serif");
				Font oFont = new Font(oFontFamily, (float)8, new FontStyle(), GraphicsUnit.Point, (byte)0);
				Brush oStringBrush = new SolidBrush(_StringColor);
				graphics.DrawString((string)value, oFont, oStringBrush, cellBounds.X + 1, cellBounds.Y + 4);
				oStringBrush.Dispose();
				oStringColorBrush.Dispose();
				oFont.Dispose();
				oFontFamily.Dispose();
			}
			this.DataGridView.ResumeLayout();
		}

		public Color StringColor
		{
			get
			{
				return _StringColor;
			}
			set
			{
				_StringColor = value;
			}
		}
	}
}
