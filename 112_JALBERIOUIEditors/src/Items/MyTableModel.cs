/*
 * Supplies the layout, styling and cell contents of a three-column, read-only grid that lists
 * items as name, value and unit. The grid calls back into this model for column count, widths,
 * headers, styles, cell objects and values, and passes the row whose `BoundItem` holds the item.
 * The first column uses a tree cell and the other two use plain text cells. `RefreshRow` re-reads
 * the value and unit of a row and leaves the name cell as it is.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.UI.Editors.Items
{
	internal class MyTableModel: ITableModel 
	{
		public MyTableModel()
		{
		}

		#region ITableModel Members

		/// <summary>
		/// Widths are looked up by column index, so the index must be 0, 1 or 2; any other index
		/// throws `IndexOutOfRangeException`.
		/// </summary>
		public int GetColumnWidth(int column)
		{
			int[] width = new int[]{180,250,60};
			return width[column];
		}

		public JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			// Each call builds a new style. All columns share Verdana 8 regular and are read-only;
			// column 0 switches to bold and fixes black on white.
			JALBERIOGridCellStyle ccs = new JALBERIOGridCellStyle();
			Font newDefaultFont = new Font("Verdana", 8f, FontStyle.Regular);

			switch (column)
			{
				case 0:
					ccs.BackColor=Color.White;
					ccs.ForeColor=Color.Black;
					newDefaultFont = new Font("Verdana", 8f, FontStyle.Bold);

					break;
					
				case 1:
					ccs.Alignment=DataGridViewContentAlignment.MiddleCenter;
					break;
					
				case 2:
					ccs.BackColor=Color.LightGray;
					ccs.Alignment=DataGridViewContentAlignment.MiddleCenter;
					break;
			}
			ccs.Font = newDefaultFont;
			ccs.ReadOnly=true;

			return ccs;
		}

		public int GetColumnCount()
		{
			return 3;
		}

		public ContextMenuStrip GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			return null;
		}

		public DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			DataGridViewTextBoxCell cell = null;

			if (column == 0)
			{
				cell = new JALBERIOTreeGridCell(null);
			}
			else
			{
				cell = new DataGridViewTextBoxCell();
			}
			return cell;	
		}

		public string GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			return null;
		}

		public object GetColumnHeader(int column)
		{
			object[] colHeaders = new object[]{ "Field", "Value", "Unit" }; 
			
			return 	colHeaders[column]; 
		}

		public object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
		{
			// The row's `BoundItem` must be an `IItem`; any other object leaves `item` null and
			// the property reads below throw.
			IItem  item = oJALBERIOGridRow.BoundItem as IItem;
			object tmp = null;
			switch(column)
			{
				case 0:
					tmp = item.Name;
					break;
			
				case 1:
                    // Struct values show an empty cell rather than the object itself.
                    if (!(item.Value is IStructValue))
                    {
                        tmp = item.Value;
                    }
                    else
                    {
                        tmp = "";                        
                    }
					break;

				case 2:
                    // Only numeric values have a unit. For example, a numeric item shows its value
                    // in column 1 and its unit label in column 2, while any other value shows an
                    // empty unit cell.
                    if (item.Value is INumericValue)
                    {
                        tmp = (item.Value as INumericValue).Unit.Label;
                    }
                    else
                    {
                        tmp = "";
                    }
					break;
			}
			return tmp;
		}

		public void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
		{
			oJALBERIOGridRow.Cells[1].Value=GetValue(oJALBERIOGridRow, 1); 
			oJALBERIOGridRow.Cells[2].Value=GetValue(oJALBERIOGridRow, 2);
		}

		#endregion
	}
}
