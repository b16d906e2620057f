/*
 * Provides two grid building blocks: a row bound to a network item and a text cell that can draw
 * an image before its text. The row keeps the item in its Tag and fields. Its virtual create
 * methods add a cell to Cells first and then style it through pEnableCell or pDisableCell. Those
 * helpers switch read-only state, colours, the combo box button style and the Enable flag of
 * DataGridViewCheckBoxCellExt together.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.UI.LON.Control
{
	public class DataGridViewRowPoint : DataGridViewRow
	{
		#region Public methods...

		/// <summary>
		/// Null when the row was built from a plain INetworkItem or by the protected constructor.
		/// </summary>
		protected ILONNetworkItem _lonItem = null;
		protected INetworkItem _oNetworkItem = null;

		/// <summary>
		/// lonItem is dereferenced at once, so it must not be null.
		/// </summary>
		public DataGridViewRowPoint(ILONNetworkItem lonItem) : base()
		{
			_lonItem = lonItem;
			_oNetworkItem = _lonItem.NetworkItem;

			Tag = _lonItem.NetworkItem;
		}

		/// <summary>
		/// Leaves the LON item null, so both create methods produce empty, disabled cells.
		/// </summary>
		public DataGridViewRowPoint(INetworkItem item) : base()
		{
			_oNetworkItem = item;
			Tag = item;
		}

		protected DataGridViewRowPoint() : base()
		{

		}

		public ILONNetworkItem LONNetworkItem
		{
			get
			{
				return _lonItem;
			}
			set
			{
				_lonItem = value;
			}
		}
		
		/// <summary>
		/// The setter of LONNetworkItem does not change this value or Tag; both are fixed by the
		/// constructor.
		/// </summary>
		public INetworkItem AppPoint
		{
			get
			{
				return _oNetworkItem;
			}
		}
		
		#endregion Member's Functions...
		
		#region Public Gui methods 
		public static Color GetForeColor()
		{
			return SystemColors.WindowText;
		}

		public static Color GetBackColorDisable()
		{
			 return SystemColors.ButtonFace;
		}
		
		public static Color GetBackColorEnable()
		{
			return SystemColors.Window;
		}
		#endregion Public Gui methods
		
		/// <summary>
		/// The selection colours match the disabled background, so a selected disabled cell shows
		/// no highlight.
		/// </summary>
		protected void pDisableCell(DataGridViewCell oCell)
		{
			oCell.ReadOnly = true;
			oCell.Style.BackColor          = GetBackColorDisable();
			oCell.Style.SelectionForeColor = Color.Black;
			oCell.Style.SelectionBackColor = GetBackColorDisable();

			if (oCell is DataGridViewComboBoxCell)
			{
				DataGridViewComboBoxCell      cell = (DataGridViewComboBoxCell)oCell;
				cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
			}

			if (oCell is DataGridViewCheckBoxCellExt)
			{
				DataGridViewCheckBoxCellExt cell = (DataGridViewCheckBoxCellExt)oCell;
				cell.Enable = false;
			}
		}
		
		protected void pEnableCell(DataGridViewCell oCell)
		{
			oCell.ReadOnly = false;
			oCell.Style.BackColor  = GetBackColorEnable();
			oCell.Style.SelectionForeColor = SystemColors.HighlightText;
			oCell.Style.SelectionBackColor = SystemColors.Highlight;
			
			if (oCell is DataGridViewComboBoxCell)
			{
				DataGridViewComboBoxCell      cell = (DataGridViewComboBoxCell)oCell;
				cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
			}

			if (oCell is DataGridViewCheckBoxCellExt)
			{
				DataGridViewCheckBoxCellExt cell = (DataGridViewCheckBoxCellExt)oCell;
				cell.Enable = true;
				cell.ReadOnly = true; // The entire row is readonly
			}			
		}
		
		protected virtual void pCreateFBIndexCell()
		{
			DataGridViewTextBoxCell      cell = new DataGridViewTextBoxCell();
			Cells.Add(cell);
			cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			// The index text is limited to four characters.
			cell.MaxInputLength  = 4;
			
			if (_lonItem != null)
			{
				// The cast assumes that an item passing HasMemberIndex is a LONNetworkNV. An index
				// of -1 leaves the value unset, but the cell is still enabled for entry.
				if (JALBERIO.FX.Profiles.LON.Utility.HasMemberIndex(_lonItem))
				{
					int      iMemberIndex = ((JALBERIO.FX.Profiles.LON.LONNetworkNV)_lonItem).FBIndex;
					
					if (-1 != iMemberIndex)
					{
						cell.Value     = iMemberIndex.ToString();
					}	
					
					pEnableCell(cell);
				}
				else
				{
					cell.Value = "";
					pDisableCell(cell);
				}
			}
			else
			{
				cell.Value = "";
				pDisableCell(cell);
			}
		}

		protected virtual void pCreateSelfDocCell()
		{
			DataGridViewTextBoxCell      cell = new DataGridViewTextBoxCell();
			Cells.Add(cell);
			// Self documentation is always shown read-only and greyed, whatever the item.
			cell.ReadOnly = true;
			pDisableCell(cell);
			
			if (_lonItem != null)
			{
				cell.Value     = _lonItem.SelfDocumentation;
			}
			else
			{
				cell.Value = "";
			}
		}
	}

	public class DataGridViewTextBoxWithImageCell : DataGridViewTextBoxCell
	{
		public override object Clone()
		{
			DataGridViewTextBoxWithImageCell      oCell = (DataGridViewTextBoxWithImageCell)base.Clone();
			// This copies the reference, so the clone and the original share one Image object.
			oCell.Image = Image;
			return oCell;
		}

		private Image _imageValue;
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
					_imageValue = value;
				}
			}
		}
	
		// Override the Paint method to draw the Image object.
		protected override void Paint(Graphics graphics, 
			Rectangle clipBounds, Rectangle cellBounds, int rowIndex, 
			DataGridViewElementStates cellState, object value, 
			object formattedValue, string errorText, 
			DataGridViewCellStyle cellStyle, 
			DataGridViewAdvancedBorderStyle advancedBorderStyle, 
			DataGridViewPaintParts paintParts)
		{
			// Without an image the cell paints like a normal text box cell.
			if (Image == null)
			{
				// Paint the base content.
				base.Paint(graphics, clipBounds, cellBounds, 
					rowIndex, cellState, value, formattedValue, 
					errorText, cellStyle, 
					advancedBorderStyle, paintParts);
			}
			else
			{
				// Paint background and borders without the text
				base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, "", "", errorText, cellStyle, advancedBorderStyle, paintParts);
				
				// Calculate the area in which to draw the text.
				Font      font       = cellStyle.Font;
				SolidBrush brush     = new SolidBrush(cellStyle.ForeColor);

				// Draw text
				if (font != null && brush != null)
				{
					// The text is centred against the image height, not the cell height. For
					// example, a 16 px image and 13 px text give an offset of (16-13)/2 = 1 px,
					// and the text starts one image width to the right.
					Size         textSize    = TextRenderer.MeasureText(Convert.ToString(value), font);
					int          iHeight     = cellBounds.Height;
					
					cellBounds.Y      = cellBounds.Y + (Image.Size.Height - textSize.Height) / 2;
					cellBounds.Height = textSize.Height;
					cellBounds.X      = cellBounds.X + (Image.Size.Width);
					cellBounds.Width  = cellBounds.Width - (Image.Size.Width);
					
					graphics.DrawString(Convert.ToString(value), font, brush, cellBounds);
					
					// The bounds are restored so the image below is drawn at the cell's original
					// top-left corner.
					cellBounds.X       = cellBounds.X - (Image.Size.Width);
					cellBounds.Width   = cellBounds.Width + (Image.Size.Width);
					cellBounds.Y       = cellBounds.Y - (Image.Size.Height - textSize.Height) / 2;
					cellBounds.Height  = iHeight;
				}
				
				// Draw the Image object within the cell bounds.
				// Set clip in case the image is too large.
				GraphicsContainer c = graphics.BeginContainer();
				// The container restores the previous clip after EndContainer, so the clip to the
				// cell does not leak into later painting.
				graphics.SetClip(cellBounds);
				graphics.DrawImageUnscaled(Image, cellBounds.Location);
				graphics.EndContainer(c);
				
				brush.Dispose();
			}
		}
	}
}
