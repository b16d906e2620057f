using System;
using System.Windows.Forms;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.UI.LON.Control
{
    /// <summary>
    /// Extension of DataGridView showing the points of a LON profile: the columns of eColumnType
    /// up to the functional block, then those of the map kind (pAddOtherColumns). A click on a
    /// column header sorts the rows with the map's comparer, a second click reverses it.
    /// </summary>
    public abstract class DataGridViewPoint : DataGridView
    {
        private BaseLONPlugInFormController _controller = null;
        private BaseRowComparer _rowComparer = null;

        public DataGridViewPoint()
        {
            InitControl();
        }

        public BaseLONPlugInFormController LONPlugInFormController
        {
            get { return _controller; }
            set { _controller = value; }
        }

        /// <summary>
        /// Sorts the rows with the last comparer chosen, or the map's default one.
        /// </summary>
        public void CustomSort()
        {
            if (_rowComparer == null)
                _rowComparer = CreateDefaultRowComparer();
            Sort(_rowComparer);
        }

        /// <summary>
        /// Removes the row of the LON item, if the grid shows it.
        /// </summary>
        public void RemoveRow(ILONNetworkItem lonItem)
        {
            foreach (DataGridViewRow row in Rows)
            {
                if (row is DataGridViewRowPoint && ((DataGridViewRowPoint)row).LONNetworkItem == lonItem)
                {
                    Rows.Remove(row);
                    return;
                }
            }
        }

        protected abstract BaseRowComparer CreateDefaultRowComparer();

        protected abstract BaseRowComparer CreateRowComparer(int nColumnIndex);

        /// <summary>
        /// Creates the columns and the sort on header click.
        /// </summary>
        protected virtual void InitControl()
        {
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToResizeRows = false;
            RowHeadersVisible = false;
            SelectionMode = DataGridViewSelectionMode.CellSelect;
            Dock = DockStyle.Fill;

            pAddColumn("Name", 150);
            pAddColumn("Type", 90);
            pAddColumn("Unit", 60);
            pAddColumn("Permanent Storage", 70);
            pAddColumn("On The Network", 70);
            pAddColumn("LONMark Name", 110);
            pAddColumn("Send On Delta", 110);
            pAddColumn("Receive HeartBeat", 70);
            pAddColumn("LONMark Index", 60);
            pAddColumn("Functional Block", 110);
            pAddOtherColumns();

            ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(OnColumnHeaderMouseClick);
        }

        /// <summary>
        /// Adds the columns of the map kind after the common ones.
        /// </summary>
        protected virtual void pAddOtherColumns()
        {
        }

        private void pAddColumn(string strHeader, int nWidth)
        {
            DataGridViewColumn oColumn = new DataGridViewColumn();
            oColumn.CellTemplate = new DataGridViewTextBoxCell();
            oColumn.HeaderText = strHeader;
            oColumn.Name = "column" + strHeader.Replace(" ", "");
            oColumn.Resizable = DataGridViewTriState.True;
            oColumn.SortMode = DataGridViewColumnSortMode.Programmatic;
            oColumn.Width = nWidth;
            Columns.Add(oColumn);
        }

        private void OnColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (_rowComparer != null && _rowComparer.ColumnIndex == e.ColumnIndex)
                _rowComparer.ToggleSort();
            else
                _rowComparer = CreateRowComparer(e.ColumnIndex);
            Sort(_rowComparer);
        }
    }
}
