/*
 * Shows one row per controller and, after the two device columns, one column per watched object,
 * each cell holding that object of its row's controller or a placeholder. Columns come from
 * InitializeDeviceColumns and AddObjectColumn and rows from AddRow; both fill empty object
 * positions with the cell BuildNACell makes, and AddObjectWatch later swaps in a value cell,
 * returning false outside the existing rows and object columns. Rows keep value-changed
 * registrations for the objects they show, so each method here that clears or replaces cells first
 * calls the matching UnRegisterObjectValueChangedEvent. User row deletion is reported through
 * RemovingRowEvent, and a right click opens the device watch menu.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Resources;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;
using JALBERIO.UI.Controls;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    /// <summary>
    /// The device watch: one row per controller (name, address), one column per object of the
    /// device template, each cell showing the value of that object in that controller.
    /// </summary>
    internal class DeviceDataGridView : DoubleBufferDataGridView
    {
        /// <summary>
        /// Kept in each column's Tag; every column is a text box column whatever its type.
        /// </summary>
        public enum eColumnType
        {
            eText,
            eCombo,
            eNumeric
        }

        /// <summary>
        /// RowIndex is the index of the row about to be deleted, taken while it is still in the
        /// grid.
        /// </summary>
        public class RemovingRowEventArgs : EventArgs
        {
            private int _rowIndex;

            public RemovingRowEventArgs(int rowIndex)
            {
                _rowIndex = rowIndex;
            }

            public int RowIndex
            {
                get { return _rowIndex; }
            }
        }

        /// <summary>
        /// Columns 0 and 1 are name and address; object columns start at index 2.
        /// </summary>
        private const int DEVICE_COLUMNS = 2;

        private UIWatchManager _UIWatchManager;
        private IObjectManager _objectManager;
        private ResourceManager _resourcesManager;
        /// <summary>
        /// The menu opened by the last right click.
        /// </summary>
        private DeviceWatchContextMenu _ctxMenu;

        public event EventHandler<RemovingRowEventArgs> RemovingRowEvent;

        public DeviceDataGridView(UIWatchManager uiWatchManager, IObjectManager objectManager, ResourceManager rsm)
        {
            _UIWatchManager = uiWatchManager;
            _objectManager = objectManager;
            _resourcesManager = rsm;

            Dock = DockStyle.Fill;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = true;
            AllowUserToResizeRows = false;
            RowHeadersVisible = false;
            BackgroundColor = System.Drawing.Color.White;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;

            UserDeletingRow += new DataGridViewRowCancelEventHandler(_userDeletingRow);
            MouseUp += new MouseEventHandler(_mouseUp);
        }

        /// <summary>
        /// Number of leading columns that describe the device; the object columns follow.
        /// </summary>
        public int DeviceColumns
        {
            get { return DEVICE_COLUMNS; }
        }

        public void InitializeDeviceColumns()
        {
            // Registrations are released before Rows.Clear, while the rows are still reachable.
            UnRegisterObjectValueChangedEvent();
            Rows.Clear();
            Columns.Clear();
            _addColumn("KEY_DEVICE_NAME", Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_DEVICE_NAME.ToString()), eColumnType.eText);
            _addColumn("KEY_DEVICE_ADDRESS", Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_DEVICE_ADDRESS.ToString()), eColumnType.eText);
        }

        public void RemoveDeviceColumns()
        {
            UnRegisterObjectValueChangedEvent();
            Rows.Clear();
            // Removes from the end so the remaining indices don't shift; example: with 5 columns,
            // indices 4, 3 and 2 go and name and address stay.
            while (Columns.Count > DEVICE_COLUMNS)
                Columns.RemoveAt(Columns.Count - 1);
        }

        public int AddObjectColumn(string name, string headerText, eColumnType type)
        {
            // Existing rows get a placeholder cell in the new column; the new column index is
            // returned.
            int columnIndex = _addColumn(name, headerText, type);
            foreach (DeviceDataGridRow row in Rows)
                row.BuildNACell(columnIndex);
            return columnIndex;
        }

        public void RemoveObjectColumn(ICommProObject obj)
        {
            // Finds the first object column in which some row's cell holds obj (reference
            // compare), releases that column's registrations in every row, then removes it; no
            // match leaves the grid unchanged.
            for (int col = DEVICE_COLUMNS; col < Columns.Count; col++)
            {
                foreach (DataGridViewRow row in Rows)
                {
                    if (_cellObject(row.Cells[col]) == obj)
                    {
                        foreach (DeviceDataGridRow r in Rows)
                            r.UnRegisterObjectValueChangedEvent(col);
                        // Returns after one column, so a second column holding the same object
                        // stays.
                        Columns.RemoveAt(col);
                        return;
                    }
                }
            }
        }

        public void UpdateObjectColumnHeaders()
        {
            // Row index -1 addresses the header cell, so only the object column headers are
            // repainted.
            for (int col = DEVICE_COLUMNS; col < Columns.Count; col++)
                InvalidateCell(col, -1);
        }

        public int AddRow(IController controller)
        {
            DeviceDataGridRow row = new DeviceDataGridRow(_resourcesManager, controller);
            // Rows.Add returns the new row's index, which AddObjectWatch takes; example: with 5
            // columns, cells 2, 3 and 4 get placeholders.
            int rowIndex = Rows.Add(row);
            for (int col = DEVICE_COLUMNS; col < Columns.Count; col++)
                ((DeviceDataGridRow)Rows[rowIndex]).BuildNACell(col);
            return rowIndex;
        }

        public bool AddObjectWatch(ICommProObject obj, int rowIndex, int columnIndex)
        {
            // Rejects device columns and positions outside the grid; example: columnIndex 1
            // returns false without touching the row.
            if (rowIndex < 0 || rowIndex >= Rows.Count || columnIndex < DEVICE_COLUMNS || columnIndex >= Columns.Count)
                return false;

            DeviceDataGridRow row = (DeviceDataGridRow)Rows[rowIndex];
            // The old cell's registration is released before the cell is replaced.
            row.UnRegisterObjectValueChangedEvent(columnIndex);
            // A null object or a value cell that cannot be built leaves a placeholder and returns
            // false.
            if (obj == null || !row.BuildValueCell(obj, columnIndex))
            {
                row.BuildNACell(columnIndex);
                return false;
            }
            return true;
        }

        public int FindDeviceRow(IController controller)
        {
            for (int i = 0; i < Rows.Count; i++)
            {
                // Reference comparison; the first matching row is returned, -1 when none matches.
                if (((DeviceDataGridRow)Rows[i]).Controller == controller)
                    return i;
            }
            return -1;
        }

        public bool ContainsObject(ICommProObject obj)
        {
            foreach (DataGridViewRow row in Rows)
            {
                foreach (DataGridViewCell cell in row.Cells)
                {
                    if (_cellObject(cell) == obj)
                        return true;
                }
            }
            return false;
        }

        public List<ICommProObject> GetRowObjects(int rowIndex)
        {
            List<ICommProObject> objs = new List<ICommProObject>();
            // Cells are visited in column order, device cells giving no object; an index outside
            // the rows throws ArgumentOutOfRangeException.
            foreach (DataGridViewCell cell in Rows[rowIndex].Cells)
            {
                ICommProObject obj = _cellObject(cell);
                if (obj != null)
                    objs.Add(obj);
            }
            return objs;
        }

        public List<IController> GetControllers()
        {
            List<IController> controllers = new List<IController>();
            foreach (DeviceDataGridRow row in Rows)
                controllers.Add(row.Controller);
            return controllers;
        }

        public void UnRegisterRowObjectValueChangedEvent(int rowIndex)
        {
            ((DeviceDataGridRow)Rows[rowIndex]).UnRegisterObjectValueChangedEvent();
        }

        public void UnRegisterObjectValueChangedEvent()
        {
            foreach (DeviceDataGridRow row in Rows)
                row.UnRegisterObjectValueChangedEvent();
        }

        /// <summary>
        /// The grid as a table: one column per grid column, named by its header, and the shown
        /// values as text.
        /// </summary>
        public DataTable CreateDataTable()
        {
            DataTable dt = new DataTable();
            foreach (DataGridViewColumn column in Columns)
            {
                // DataTable column names must be unique, so a repeated header gets a suffix;
                // example: three headers "Temp" become "Temp", "Temp_1" and "Temp_2".
                string name = column.HeaderText;
                int n = 1;
                while (dt.Columns.Contains(name))
                    name = column.HeaderText + "_" + (n++).ToString();
                dt.Columns.Add(name, typeof(string));
            }
            foreach (DataGridViewRow row in Rows)
            {
                DataRow dataRow = dt.NewRow();
                for (int i = 0; i < Columns.Count; i++)
                {
                    // FormattedValue is the text as shown; null becomes an empty string.
                    object value = row.Cells[i].FormattedValue;
                    dataRow[i] = (value != null) ? value.ToString() : string.Empty;
                }
                dt.Rows.Add(dataRow);
            }
            return dt;
        }

        private int _addColumn(string name, string headerText, eColumnType type)
        {
            DataGridViewTextBoxColumn column = new DataGridViewTextBoxColumn();
            column.Name = name;
            column.HeaderText = headerText;
            column.Tag = type;
            // Not sortable, so clicking a header never reorders the rows.
            column.SortMode = DataGridViewColumnSortMode.NotSortable;
            return Columns.Add(column);
        }

        private static ICommProObject _cellObject(DataGridViewCell cell)
        {
            // Only the numeric and combo object cells carry an object; any other cell gives null.
            if (cell is DeviceObjectNumericCell)
                return ((DeviceObjectNumericCell)cell).Object;
            if (cell is DeviceObjectComboCell)
                return ((DeviceObjectComboCell)cell).Object;
            return null;
        }

        /// <summary>
        /// A right click opens the device watch menu on the selected rows' controllers and objects,
        /// or on every row when none is selected, as the object watch does.
        /// </summary>
        private void _mouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right)
                return;
            List<IController> controllers = new List<IController>();
            List<ICommProObject> objects = new List<ICommProObject>();
            // Either collection holds the grid's rows, each cast to DeviceDataGridRow.
            foreach (DeviceDataGridRow row in (SelectedRows.Count > 0 ? (System.Collections.IList)SelectedRows : Rows))
            {
                controllers.Add(row.Controller);
                objects.AddRange(GetRowObjects(row.Index));
            }
            _ctxMenu = new DeviceWatchContextMenu(_UIWatchManager, _objectManager, objects, controllers, null);
            _ctxMenu.Show();
        }

        private void _userDeletingRow(object sender, DataGridViewRowCancelEventArgs e)
        {
            // UserDeletingRow fires before removal, so listeners see the row still in place; the
            // deletion is not cancelled here.
            if (RemovingRowEvent != null)
                RemovingRowEvent(this, new RemovingRowEventArgs(e.Row.Index));
        }
    }
}
