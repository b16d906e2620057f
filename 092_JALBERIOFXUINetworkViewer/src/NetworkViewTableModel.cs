/*
 * Implements the ITableModel interface that the network grid queries for each row and column:
 * headers, widths, cell kinds, values, styles and the context menu. Every value comes from the
 * NetworkViewItem bound to the row. The Device column gets a tree cell carrying the item's icon
 * from the IconManager, and every other column gets a plain text cell. All rows share the single
 * context menu owned by the form.
 */
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.NetworkViewer
{
    /// <summary>
    /// Grid model of the network viewer: one row per NetworkViewItem, columns NetworkViewColumns.
    /// The device under the network root and its sub devices (gateways, IOMs) can be renamed and
    /// readdressed; the root row is read-only.
    /// </summary>
    class NetworkViewTableModel : ITableModel
    {
        /// <summary>
        /// Used to build the 8-point regular font in every cell style.
        /// </summary>
        private const string K_FONT_NAME = "Microsoft Sans Serif";

        private IconManager m_oIconManager;
        private ContextMenuStrip m_oContextMenu;

        public NetworkViewTableModel(IconManager oIconManager, ContextMenuStrip oContextMenu)
        {
            m_oIconManager = oIconManager;
            m_oContextMenu = oContextMenu;
        }

        #region ITableModel Members

        public int GetColumnCount()
        {
            // Count is the last member of NetworkViewColumns, so the columns are the members that
            // come before it.
            return (int)NetworkViewColumns.Count;
        }

        public object GetColumnHeader(int column)
        {
            // The header text is the enum member's name, for example "Address" for the address
            // column.
            return ((NetworkViewColumns)column).ToString();
        }

        public int GetColumnWidth(int column)
        {
            // The Device column is 200 pixels wide and every other column is 70.
            return column == (int)NetworkViewColumns.Device ? 200 : 70;
        }

        public ContextMenuStrip GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            // A null row gets no menu, so the menu appears only over real rows.
            return oJALBERIOGridRow == null ? null : m_oContextMenu;
        }

        public DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            if (column == (int)NetworkViewColumns.Device)
                return new JALBERIOTreeGridCell(m_oIconManager.GetImage((NetworkViewItem)oJALBERIOGridRow.BoundItem));
            return new DataGridViewTextBoxCell();
        }

        public object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            NetworkViewItem oItem = (NetworkViewItem)oJALBERIOGridRow.BoundItem;
            switch ((NetworkViewColumns)column)
            {
                case NetworkViewColumns.Device:
                    return oItem.Name;
                case NetworkViewColumns.Address:
                    return oItem.N2Address.ToString();
            }
            // Columns other than Device and Address show an empty string.
            return "";
        }

        public JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            JALBERIOGridCellStyle oCellStyle = new JALBERIOGridCellStyle();
            // A new Font object is created on every call, once for each cell style requested.
            oCellStyle.Font = new Font(K_FONT_NAME, 8, FontStyle.Regular);
            oCellStyle.ForeColor = Color.Black;
            oCellStyle.BackColor = Color.White;
            oCellStyle.ReadOnly = ((NetworkViewItem)oJALBERIOGridRow.BoundItem).IsRoot;
            // The read-only root row is also drawn with a light gray background.
            if (oCellStyle.ReadOnly) oCellStyle.BackColor = Color.LightGray;
            return oCellStyle;
        }

        public string GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        /// <summary>
        /// The icon follows the item's Enable state, the texts its name and address.
        /// </summary>
        public void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            if (oJALBERIOGridRow == null) return;
            JALBERIOTreeGridCell oCell = oJALBERIOGridRow.Cells[(int)NetworkViewColumns.Device] as JALBERIOTreeGridCell;
            if (oCell != null)
                oCell.ItemImage = m_oIconManager.GetImage((NetworkViewItem)oJALBERIOGridRow.BoundItem);
            // A cell is written only when its value differs from the new one, so unchanged cells
            // are left alone.
            for (int nColumn = 0; nColumn < GetColumnCount(); nColumn++)
            {
                object oValue = GetValue(oJALBERIOGridRow, nColumn);
                if (!object.Equals(oJALBERIOGridRow.Cells[nColumn].Value, oValue))
                    oJALBERIOGridRow.Cells[nColumn].Value = oValue;
            }
        }

        #endregion
    }
}
