/*
 * Draws a hierarchy cell whose indentation, glyph and editor position follow the owning row's
 * IndentationLevel, Expanded and ChildrenNodes. Paint records the glyph's hit box in cell-relative
 * coordinates. OnMouseDown tests clicks against that box and calls ToggleExpanded on the row, so
 * the cell must be painted before precise clicks can work.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.UI.Properties;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
	/// <summary>
	/// Tree cell that indents its content by the owning row's IndentationLevel and draws an
	/// expand/collapse glyph, an optional item image and the value text. The row must be a
	/// JALBERIOGridRow.
	/// </summary>
	public class JALBERIOTreeGridCell : DataGridViewTextBoxCell
	{
		/// <summary>
		/// Pixels of indentation per tree level.
		/// </summary>
		private const int K_LEVEL_X_OFFSET=20;
		private Image m_oItemImage;
		/// <summary>
		/// Vertical offset of the item image from the cell top; it is non-zero only when set
		/// through the two-argument constructor.
		/// </summary>
		private int m_nYoffset;
		private Rectangle m_oImageExpandedBounds;
		private bool m_bAllowPreciseClickToToggleCollapsed;

		public JALBERIOTreeGridCell() : this(null)
		{
		}

		public JALBERIOTreeGridCell(Image oImage)
		{
			m_oItemImage=oImage;
			m_nYoffset=0;
		}

		public JALBERIOTreeGridCell(Image oImage,int nYoffset):this(oImage)
		{
			m_nYoffset=nYoffset;
		}

		private JALBERIOGridRow pGetParent()
		{
			// The cast throws if the cell sits in a row that is not a JALBERIOGridRow.
			JALBERIOGridRow oTreeGridRow=(JALBERIOGridRow)this.DataGridView.Rows[this.RowIndex];
			return oTreeGridRow;
		}

		/// <summary>
		/// Shifts the editor right past the indentation, plus the collapsed glyph's width when the
		/// row has a ChildrenNodes collection. For example, at level 2 with a glyph W pixels wide,
		/// the editor starts 40 + W pixels in and is that much narrower.
		/// </summary>
		public override void PositionEditingControl(bool setLocation, bool setSize, Rectangle cellBounds, Rectangle cellClip, DataGridViewCellStyle cellStyle, bool singleVerticalBorderAdded, bool singleHorizontalBorderAdded, bool isFirstDisplayedColumn, bool isFirstDisplayedRow)
		{
			int nLevelOffset=0;
			JALBERIOGridRow oTreeGridRow=pGetParent();
			nLevelOffset=K_LEVEL_X_OFFSET*oTreeGridRow.IndentationLevel;
			if(oTreeGridRow.ChildrenNodes!=null)
			{
				nLevelOffset=nLevelOffset+global::JALBERIO.UI.Properties.Resources.img_collapsed.Width;
			}
			Rectangle oR=new Rectangle(cellBounds.X+nLevelOffset,cellBounds.Y,cellBounds.Width-nLevelOffset,cellBounds.Height);
			base.PositionEditingControl(setLocation,setSize,oR,cellClip,cellStyle,singleVerticalBorderAdded,singleHorizontalBorderAdded,isFirstDisplayedColumn,isFirstDisplayedRow);
		}

		protected override void Paint(System.Drawing.Graphics graphics, System.Drawing.Rectangle clipBounds, System.Drawing.Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
		{
			JALBERIOGridRow oTreeGridRow=pGetParent();
			int nLevelIndentation= oTreeGridRow.IndentationLevel;
			
			// Passing an empty value and formatted value makes the base paint draw the background,
			// borders and selection but no text; the text is drawn below at the indented position.
			base.Paint(graphics, clipBounds, cellBounds, rowIndex,cellState, "", "", errorText, cellStyle, advancedBorderStyle, paintParts);
			base.Paint(graphics, clipBounds, cellBounds, rowIndex,cellState, "", "", errorText, cellStyle, advancedBorderStyle, paintParts);
			
			// Saves the original clip so it can be restored after drawing is confined to the cell.
			System.Drawing.Region oCliRegionOri = graphics.Clip;
			using (Region cellRegion = new Region(cellBounds))
				graphics.Clip = cellRegion;

			Image oDrawImage=null;
			// ExpandedStatus.None draws the spacer image where the glyph would be.
			switch(oTreeGridRow.Expanded)
			{
				case ExpandedStatus.None:
					oDrawImage=global::JALBERIO.UI.Properties.Resources.img_spacer;
					break;
				case ExpandedStatus.Collapsed:
					oDrawImage=global::JALBERIO.UI.Properties.Resources.img_collapsed;
					break;
				case ExpandedStatus.Expanded:
					oDrawImage=global::JALBERIO.UI.Properties.Resources.img_expanded;
					break;
			}

			int nLevelOffset=cellBounds.X+K_LEVEL_X_OFFSET*nLevelIndentation;

			// Stored relative to the cell's left edge to match the cell-relative mouse location:
			// at level 1 the box covers x 20 to 37 and y 1 to 22.
			m_oImageExpandedBounds=new Rectangle(new Point(nLevelOffset-cellBounds.X,1),new Size(18,22));
			graphics.DrawImage(oDrawImage,nLevelOffset,cellBounds.Y);

			nLevelOffset=nLevelOffset+oDrawImage.Width;

			if (this.m_oItemImage!=null)
			{
				graphics.DrawImage(this.m_oItemImage,nLevelOffset,cellBounds.Y+m_nYoffset);
				nLevelOffset=nLevelOffset+this.m_oItemImage.Width;
			}
			// Text starts after the glyph and any item image, 5 pixels below the cell top, in the
			// style's font and fore colour.
			if (value!=null)
			{
				using (SolidBrush textBrush = new SolidBrush(cellStyle.ForeColor))
					graphics.DrawString(value.ToString(),cellStyle.Font,textBrush,nLevelOffset,cellBounds.Y+5);
			}
			graphics.Clip=oCliRegionOri;
			oCliRegionOri.Dispose();
		}

		
		protected override void OnMouseDown(DataGridViewCellMouseEventArgs e)
		{
			if(e.Button==MouseButtons.Left)
			{
				// With AllowPreciseClickToToggleCollapsed false, which is the default, any left
				// click in the cell toggles the row. When it is true, only clicks inside the
				// recorded glyph box do.
				if((this.m_oImageExpandedBounds.Contains(e.Location) || !this.m_bAllowPreciseClickToToggleCollapsed))
				{
					pGetParent().ToggleExpanded();
				}
				
			}
			base.OnMouseDown (e);
		}
		
		public Image ItemImage
		{
			get{return m_oItemImage;}
			set{m_oItemImage=value;}
		}

		public bool AllowPreciseClickToToggleCollapsed
		{
			get{return m_bAllowPreciseClickToToggleCollapsed;}
			set{m_bAllowPreciseClickToToggleCollapsed=value;}
		}

	}
}
