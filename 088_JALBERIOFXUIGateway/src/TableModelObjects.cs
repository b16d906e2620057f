using System.Windows.Forms;

using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.Gateway
{
    /// <summary>
    /// Model of the objects preview grid: one read-only tree column (ObjectsColum) showing the
    /// gateway objects, their input/output/attribute groups and the attributes bound to them.
    /// </summary>
    public class TableModelObjects : ITableModel
    {
        public int GetColumnCount()
        {
            return (int)ObjectsColum.count;
        }

        public object GetColumnHeader(int column)
        {
            return "Gateway objects";
        }

        public int GetColumnWidth(int column)
        {
            return 160;
        }

        public ContextMenuStrip GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        public DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return new JALBERIOTreeGridCell(null);
        }

        public object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return oJALBERIOGridRow.BoundItem.ToString();
        }

        public JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            JALBERIOGridCellStyle oCellStyle = new JALBERIOGridCellStyle();
            oCellStyle.ReadOnly = true;
            // The tree cell draws its text in its own style's font and colour.
            oCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8, System.Drawing.FontStyle.Regular);
            oCellStyle.ForeColor = System.Drawing.Color.Black;
            if (oJALBERIOGridRow.BoundItem is GwObjectPV)
                oCellStyle.BackColor = System.Drawing.Color.LightGray;
            return oCellStyle;
        }

        public string GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        public void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
        }
    }
}
