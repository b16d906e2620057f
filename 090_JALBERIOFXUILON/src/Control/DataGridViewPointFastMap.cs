/*
 * Shows every point of a fast map profile in the grid and passes each user change to the fast map
 * controller, then refreshes all rows so that whatever the controller changed becomes visible.
 * Check box clicks in the on the network and receive heartbeat columns go through
 * OnCellContentClick. Edits of the functional block, LON index and send on delta go through
 * OnCellEndEdit, and OnCellBeginEdit first saves the old send on delta text so the controller gets
 * both the old and the new value. The context menu adds a network variable, or edits or removes
 * the one on the current row.
 */
using System;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.LON.Control
{
    /// <summary>
    /// Extension of DataGridView to show the points of a fast map profile: every point of the
    /// application, with the LON variable it is published as when it is on the network. The
    /// check boxes, the functional block, the LON index and the send on delta go to the fast map
    /// controller; the context menu adds, edits and removes network variables.
    /// </summary>
    public class DataGridViewPointFastMap : DataGridViewPoint
    {
        private ContextMenuStrip _contextMenu;
        private ToolStripMenuItem _menuAdd;
        private ToolStripMenuItem _menuEdit;
        private ToolStripMenuItem _menuRemove;
        /// <summary>
        /// Send on delta text saved when an edit of that column began, and passed to the controller
        /// as the previous value when the edit ends.
        /// </summary>
        private string _strPrevSendOnDelta = "";

        private LONPlugInFormControllerFastMap Controller
        {
            // An explicit cast: a null controller stays null, which the cell handlers check for,
            // and a controller of any other type throws InvalidCastException.
            get { return (LONPlugInFormControllerFastMap)LONPlugInFormController; }
        }

        /// <summary>
        /// Refreshes every row from its LON item.
        /// </summary>
        public void RefreshGrid()
        {
            // Only DataGridViewRowFastMap rows reload from their LON item; rows of any other type
            // are skipped.
            foreach (DataGridViewRow row in Rows)
            {
                if (row is DataGridViewRowFastMap)
                    ((DataGridViewRowFastMap)row).Refresh();
            }
        }

        protected override BaseRowComparer CreateDefaultRowComparer()
        {
            // The default order is ascending by LON index; CustomSort uses it until a column
            // header is clicked.
            return new FastMapRowComparer(SortOrder.Ascending, (int)eColumnType.LONIndex);
        }

        protected override BaseRowComparer CreateRowComparer(int nColumnIndex)
        {
            // Each newly chosen column starts ascending; the base class reverses it when the same
            // header is clicked again.
            return new FastMapRowComparer(SortOrder.Ascending, nColumnIndex);
        }

        protected override void InitControl()
        {
            // In design mode this returns before the base setup, so no columns, menu or event
            // handlers are created.
            if (this.DesignMode) return;

            base.InitControl();

            _menuAdd = new ToolStripMenuItem("Add Network Variable", null, new EventHandler(OnAddNetworkVariable));
            _menuEdit = new ToolStripMenuItem("Edit Network Variable", null, new EventHandler(OnEditNetworkVariable));
            _menuRemove = new ToolStripMenuItem("Remove Network Variable", null, new EventHandler(OnRemoveNetworkVariable));
            _contextMenu = new ContextMenuStrip();
            _contextMenu.Items.AddRange(new ToolStripItem[] { _menuAdd, _menuEdit, _menuRemove });
            // A single menu serves the whole grid; edit and remove act on CurrentRow.
            ContextMenuStrip = _contextMenu;

            CellContentClick += new DataGridViewCellEventHandler(OnCellContentClick);
            CellBeginEdit += new DataGridViewCellCancelEventHandler(OnCellBeginEdit);
            CellEndEdit += new DataGridViewCellEventHandler(OnCellEndEdit);
            DataError += new DataGridViewDataErrorEventHandler(OnDataError);
        }

        /// <summary>
        /// Adds the member index and self documentation columns of fast map profiles.
        /// </summary>
        protected override void pAddOtherColumns()
        {
            // These two columns come after the ten common ones, so they take column indexes 10 and
            // 11.
            DataGridViewColumn oColumn = new DataGridViewColumn();
            oColumn.CellTemplate = new DataGridViewTextBoxCell();
            oColumn.HeaderText = "Member Index";
            oColumn.Name = "columnFBIndex";
            oColumn.Resizable = DataGridViewTriState.True;
            oColumn.Width = 60;
            Columns.Add(oColumn);

            oColumn = new DataGridViewColumn();
            oColumn.CellTemplate = new DataGridViewTextBoxCell();
            oColumn.HeaderText = "Self Documentation";
            oColumn.Name = "columnSelfDoc";
            oColumn.Resizable = DataGridViewTriState.True;
            oColumn.Width = 110;
            Columns.Add(oColumn);
        }

        /// <summary>
        /// The on the network and receive heartbeat check boxes; a change the controller refuses
        /// is undone.
        /// </summary>
        private void OnCellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // A row index of -1 means the header was clicked.
            if (e.RowIndex == -1 || Controller == null) return;
            DataGridViewRowFastMap row = Rows[e.RowIndex] as DataGridViewRowFastMap;
            // Only enabled DataGridViewCheckBoxCellExt cells react; any other cell, or a disabled
            // box, does nothing.
            DataGridViewCheckBoxCellExt cell = row == null ? null : row.Cells[e.ColumnIndex] as DataGridViewCheckBoxCellExt;
            if (cell == null || !cell.Enable) return;

            // At content click the cell still holds the old state, so the new state is its
            // negation; a null or false value gives true.
            bool bChecked = !Convert.ToBoolean(cell.Value);
            bool bDone = true;
            switch ((eColumnType)e.ColumnIndex)
            {
                case eColumnType.OnTheNetwork:
                    bDone = Controller.EnablePoint(row, bChecked);
                    break;
                case eColumnType.ReceiveHeartBeat:
                    bDone = Controller.EnableReceiveHeartBeat(row, bChecked);
                    break;
                // Check boxes in any other column keep their value and do not trigger a refresh.
                default:
                    return;
            }
            // The box changes only if the controller accepted the change and the row is still at
            // that index, because the controller call may have removed or moved rows. A refused
            // change leaves the box as it was, and the refresh runs in both cases.
            if (bDone && e.RowIndex < Rows.Count && Rows[e.RowIndex] == row)
                cell.Value = bChecked;
            RefreshGrid();
        }

        private void OnCellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (e.ColumnIndex == (int)eColumnType.SendOnDelta)
                _strPrevSendOnDelta = Convert.ToString(Rows[e.RowIndex].Cells[e.ColumnIndex].Value);
        }

        private void OnCellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex == -1 || Controller == null) return;
            DataGridViewRowFastMap row = Rows[e.RowIndex] as DataGridViewRowFastMap;
            // Rows that have no LON item are not passed to the controller.
            if (row == null || row.LONNetworkItem == null) return;
            object oValue = row.Cells[e.ColumnIndex].Value;

            switch ((eColumnType)e.ColumnIndex)
            {
                case eColumnType.FunctionalBlock:
                    Controller.UpdateFunctionalBlock(row, Convert.ToString(oValue));
                    break;
                case eColumnType.LONIndex:
                    // An emptied index cell is not sent; any other text goes through
                    // Convert.ToInt32, so "12" becomes 12.
                    if (Convert.ToString(oValue) != "")
                        Controller.UpdateIndex(row, Convert.ToInt32(oValue));
                    break;
                case eColumnType.SendOnDelta:
                    Controller.UpdateSendOnDelta(row, Convert.ToString(oValue), _strPrevSendOnDelta);
                    break;
                default:
                    // Any other column returns without refreshing.
                    return;
            }
            RefreshGrid();
        }

        private void OnAddNetworkVariable(object sender, EventArgs e)
        {
            Controller.AddNetworkVariable();
        }

        private void OnEditNetworkVariable(object sender, EventArgs e)
        {
            // Edit and remove do nothing unless the current row is a fast map row.
            if (CurrentRow is DataGridViewRowFastMap)
                Controller.EditNetworkVariable((DataGridViewRowFastMap)CurrentRow);
        }

        private void OnRemoveNetworkVariable(object sender, EventArgs e)
        {
            if (CurrentRow is DataGridViewRowFastMap)
                Controller.RemoveNetworkVariable((DataGridViewRowFastMap)CurrentRow);
        }

        /// <summary>
        /// Handling DataError stops the grid from showing its default error dialog.
        /// </summary>
        private void OnDataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }
    }
}
