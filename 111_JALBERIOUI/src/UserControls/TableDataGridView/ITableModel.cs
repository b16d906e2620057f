using System.Windows.Forms;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
    /// <summary>
    /// Model that a JALBERIOGrid asks for its columns and, row by row, for the cells, values and styles.
    /// </summary>
    public interface ITableModel
    {
        int GetColumnCount();

        object GetColumnHeader(int column);

        int GetColumnWidth(int column);

        /// <summary>
        /// Called with a null row and column -1 for the context menu of the whole grid.
        /// </summary>
        ContextMenuStrip GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column);

        DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column);

        object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column);

        JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column);

        string GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column);

        void RefreshRow(JALBERIOGridRow oJALBERIOGridRow);
    }
}
