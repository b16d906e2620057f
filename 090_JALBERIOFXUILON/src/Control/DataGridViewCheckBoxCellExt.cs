/*
 * Draws a grid check box cell that can be shown greyed out. While the Enable flag is set, painting
 * is left to the base cell. When it is cleared, Paint skips the base drawing and paints the
 * requested background and borders itself. It then centres a disabled checked or unchecked glyph
 * chosen from the cell value. Clone copies the flag so cells the grid copies keep the same state.
 */
using System;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;
using System.Drawing;

namespace JALBERIO.FX.UI.LON.Control
{
	public class DataGridViewCheckBoxCellExt : DataGridViewCheckBoxCell
	{
		#region Construction
		public DataGridViewCheckBoxCellExt()
		{
		}
		#endregion Construction
	
		#region Member Clone
		public override object Clone()
		{
			// The base clone is created with the runtime type, so the cast holds; the private flag
			// is not part of the base copy and has to be set here.
			DataGridViewCheckBoxCellExt      cell = (DataGridViewCheckBoxCellExt)base.Clone();
			cell.Enable = _enabled;
			return cell;
		}
		#endregion Member Clone
		
		#region Member Paint
		protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates elementState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
		{
			if (true == _enabled)
			{
				base.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
			}
			else
			{				
				// Each part is drawn only when the grid asks for it in paintParts, matching how
				// the base cell honours partial repaints.
				if ((paintParts & DataGridViewPaintParts.Background) == DataGridViewPaintParts.Background)
				{
					SolidBrush      cellBackground = new SolidBrush(cellStyle.BackColor);
					graphics.FillRectangle(cellBackground, cellBounds);
					cellBackground.Dispose();
				}
				
				// Draw the cell borders, if specified.
				if ((paintParts & DataGridViewPaintParts.Border) == DataGridViewPaintParts.Border)
				{
					PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle);
				}
				
				// Glyph centring: for a 100x20 cell at (0,0) and a 13x13 glyph, the centre (50,10)
				// moves to (44,4) with integer division.
				Point pt = new Point(cellBounds.X, cellBounds.Y);
				pt.X += cellBounds.Width / 2;
				pt.Y += cellBounds.Height / 2;

				// A null, database null or false value draws the unchecked glyph.
				if (!(value is DBNull) && Convert.ToBoolean(value) == true)
				{
					Size szGlyph = CheckBoxRenderer.GetGlyphSize(graphics, CheckBoxState.CheckedDisabled);
					
					pt.X -= szGlyph.Width / 2;
					pt.Y -= szGlyph.Height / 2;
					
					CheckBoxRenderer.DrawCheckBox(graphics, pt, CheckBoxState.CheckedDisabled); 
				}
				else
				{
					Size szGlyph = CheckBoxRenderer.GetGlyphSize(graphics, CheckBoxState.UncheckedDisabled);
					
					pt.X -= szGlyph.Width / 2;
					pt.Y -= szGlyph.Height / 2;
					
					CheckBoxRenderer.DrawCheckBox(graphics, pt, CheckBoxState.UncheckedDisabled);
				}
			}
		}
		#endregion Member Paint
		
		#region Member's properties
		/// <summary>
		/// Starts true so new cells paint as ordinary check boxes until disabled.
		/// </summary>
		private Boolean _enabled = true;
		public Boolean Enable
		{
			get
			{
				return _enabled;
			}
			set
			{
				_enabled = value;
			}
		}
		#endregion Member's properties
	}
}
