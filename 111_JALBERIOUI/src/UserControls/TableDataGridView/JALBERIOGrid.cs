using JALBERIO.UI.DataGridViewCells;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
    /// <summary>
    /// Grid control used by the application that wraps the components of a DataGridView.
    /// </summary>
    public class JALBERIOGrid : UserControl
    {
        #region Events

        /// <summary>
        /// This event is raised when the user double clicks the mouse on the cell. 
        /// </summary>
        public event JALBERIOGridCellEventHandler OnCellDblClick;

        /// <summary>
        /// This event is raised before the value is comitted.
        /// </summary>
        public event JALBERIOGridCellEventHandler OnCellPreValidating;

        /// <summary>
        /// This event is raised when the content of a cell is changed and it is going to lose the focus.
        /// </summary>
        public event JALBERIOGridCellEventHandler OnCellValidating;

        /// <summary>
        /// This event is raised when a key is pressed and a cell is in edit mode.
        /// </summary>
        public event JALBERIOGridCellEventHandler OnCellKeyPress;

        /// <summary>
        /// This event is raised when the user selects a cell.
        /// </summary>
        public event JALBERIOGridCellEventHandler OnSelectedCellChanged;

        /// <summary>
        /// This event is raised when the value of a cell is changed.
        /// </summary>
        public event JALBERIOGridCellEventHandler OnCellValueChanged;

        /// <summary>
        /// This event is raised when the current row is changed.
        /// </summary>
        public event JALBERIOGridCellEventHandler OnCurrentRowChange;

        /// <summary>
        ///This event is raised when the user clicks the button of a selection cell. 
        /// </summary>
        public event JALBERIOGridCellEventHandler OnSelectionCellButtonClick;

        /// <summary>
        /// This event is raised when the user toggles the value of the checkbox of an advanced check box cell.
        /// </summary>
        public event JALBERIOGridCellEventHandler OnAdvancedCheckBoxClick;

        /// <summary>
        /// This event is raised when the user clicks the button of a button cell.
        /// </summary>
        public event JALBERIOGridCellEventHandler OnButtonCellClick;

        /// <summary>
        /// This event is raised when the grid reports a data error.
        /// </summary>
        public event DataGridViewDataErrorEventHandler OnGridError;

        /// <summary>
        /// This event is raised when the user resize the grid.
        /// </summary>
        public event EventHandler OnGridResize;

        /// <summary>
        /// This event is raised when the content of a cell is changed.
        /// </summary>
        public event EventHandler OnCurrentCellDirtyStateChanged;

        /// <summary>
        /// This event is raised when the user clicks on the header of a column.
        /// </summary>
        public event EventHandler<DataGridViewCellMouseEventArgs> OnColumnHeaderClick;
        #endregion
        #region Declarations

        private ITableModel _tableModel;
        private JALBERIOGridRow m_oSelectedRow;
        /// <summary>
        /// The row the model is refreshing: Mono raises CellValueChanged for each cell it writes, also
        /// with an equal value, and that must not refresh the row again.
        /// </summary>
        private JALBERIOGridRow m_oRefreshingRow;
        private DataGridViewCell m_oSelectedCell;
        private bool m_bValidateOnLostFocus;
        private object m_oPrevValue;
        private bool m_bAllowMouseRigthClickToChangeCellSelection = false;
        private List<JALBERIOGridRow> m_oRootJALBERIOGridRows = new List<JALBERIOGridRow>();

        private System.ComponentModel.IContainer components;
        private DataGridView DataGrid;
        private Timer timer1;

        #endregion

        #region Constructor
        public JALBERIOGrid()
        {
            InitializeComponent();

            // This handler is wired here because InitializeComponent does not hook it.
            this.DataGrid.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(DataGrid_ColumnHeaderMouseClick);
        }
        #endregion

        #region Properties
        /// <summary>
        /// Get or set if a right mouse click changes the cell selection.
        /// </summary>
        public bool AllowMouseRigthClickToChangeCellSelection
        {
            get { return m_bAllowMouseRigthClickToChangeCellSelection; }
            set { m_bAllowMouseRigthClickToChangeCellSelection = value; }
        }

        /// <summary>
        /// Get or set the height of the column header of the grid.
        /// </summary>
        public int ColumnHeadersHeight
        {
            get { return this.DataGrid.ColumnHeadersHeight; }
            set { this.DataGrid.ColumnHeadersHeight = value; }
        }

        /// <summary>
        /// Set the table model attached to this component.
        /// </summary>
        public ITableModel TableModel
        {
            set
            {
                // Rows are cleared before the columns are replaced by the ones the new model
                // describes. The value must not be null, because GetColumnCount is called on it.
                this.DataGrid.Rows.Clear();
                this.DataGrid.Columns.Clear();

                this._tableModel = value;

                for (int v_iColIndx = 0; v_iColIndx < _tableModel.GetColumnCount(); v_iColIndx++)
                {
                    DataGridViewColumn v_oColumn = new DataGridViewColumn();

                    object v_oHeader = _tableModel.GetColumnHeader(v_iColIndx);
                    if (v_oHeader != null)
                    {
                        v_oColumn.HeaderText = v_oHeader.ToString();
                    }

                    this.DataGrid.Columns.Add(v_oColumn);
                    // The width is applied after the column is added to the grid.
                    v_oColumn.Width = _tableModel.GetColumnWidth(v_iColIndx);
                }

                // The grid-wide context menu is requested with no row and column -1.
                this.DataGrid.ContextMenuStrip = _tableModel.GetContextMenu(null, -1);
            }
        }

        public JALBERIOGridRow SelectedRow
        {
            get { return this.m_oSelectedRow; }
        }

        public DataGridViewCell SelectedCell
        {
            get { return this.m_oSelectedCell; }
        }


        public bool ValidateOnLostFocus
        {
            get { return m_bValidateOnLostFocus; }
            set { m_bValidateOnLostFocus = value; }
        }

        public DataGridViewSelectionMode SelectionMode
        {
            get { return this.DataGrid.SelectionMode; }
            set { this.DataGrid.SelectionMode = value; }
        }

        public bool MultiSelect
        {
            get { return this.DataGrid.MultiSelect; }
            set { this.DataGrid.MultiSelect = value; }
        }

        public DataGridViewEditMode EditMode
        {
            get { return this.DataGrid.EditMode; }
            set { this.DataGrid.EditMode = value; }
        }

        public DataGridViewRowCollection Rows
        {
            get { return this.DataGrid.Rows; }
        }

        public DataGridViewCell CurrentCell
        {
            get { return DataGrid.CurrentCell; }
            set { DataGrid.CurrentCell = value; }
        }

        public DataGridView InnerGrid
        {
            get { return this.DataGrid; }
        }

        public bool IsCurrentCellDirty
        {
            get { return DataGrid.IsCurrentCellDirty; }
        }
        #endregion
        #region Methods
        public void Sort(IComparer oComparer)
        {
            DataGrid.Sort(oComparer);
        }
        public DataGridViewColumn GetColumn(int nColumnIndex)
        {
            // Returns null for an index out of range instead of throwing.
            if (nColumnIndex < 0) return null;
            if (nColumnIndex > DataGrid.Columns.Count - 1) return null;
            return DataGrid.Columns[nColumnIndex];
        }
        /// <summary>
        /// Commits the value of the cell that is in edit mode.
        /// </summary>
        /// <param name="context">A bitwise combination of DataGridViewDataErrorContexts values that specifies the context in which the exception occurred.</param>
        public void CommitEdit(DataGridViewDataErrorContexts context)
        {
            DataGrid.CommitEdit(context);
        }

        /// <summary>
        /// Drops out the edition value.
        /// </summary>
        public void Rollback()
        {
            // Acts only while an editor is open and a value was captured at CellBeginEdit. If the
            // cell held null before editing, nothing is rolled back.
            if (m_oPrevValue == null) return;
            if (DataGrid.EditingControl == null) return;

            DataGrid.EditingControl.Focus();
            // The restored text is then committed by EndEdit, which raises the normal end-edit
            // path.
            DataGrid.EditingControl.Text = m_oPrevValue.ToString();
            DataGrid.EndEdit();
        }

        public void CollapseAllNodes()
        {
            foreach (JALBERIOGridRow oRow in m_oRootJALBERIOGridRows)
            {
                if (oRow.Expanded == ExpandedStatus.Expanded)
                {
                    oRow.ToggleExpanded();
                }
            }
        }

        public void ExpandAllNodes(int nLevel)
        {
            foreach (JALBERIOGridRow oRow in m_oRootJALBERIOGridRows)
            {
                // The same level is passed to every root row.
                oRow.ExpandAllNodes(nLevel);
            }
        }

        /// <summary>
        /// It removes all the rows of the grid.
        /// </summary>
        public void RemoveAllRows()
        {
            this.m_oRootJALBERIOGridRows.Clear();
            // Mono's Rows.Clear keeps the current cell, and its edit, on the rows it removes: the edit is dropped
            // and the cell left first. Mono leaves no control with the keyboard focus that the editor had, as .NET
            // gives it to the grid, and a click does not give it back: the grid takes it.
            bool v_bFocused = this.DataGrid.ContainsFocus;
            this.DataGrid.CancelEdit();
            this.DataGrid.CurrentCell = null;
            if (v_bFocused) this.DataGrid.Focus();
            this.DataGrid.Rows.Clear();
        }

        /// <summary>
        /// Set the backcolor of the control
        /// </summary>
        /// <param name="oColor"></param>
        public void SetBackColor(Color oColor)
        {
            this.DataGrid.BackgroundColor = oColor;
        }
        
        /// <summary>
        /// It adds a row (without any parent node) to the grid.
        /// </summary>
        /// <param name="row"></param>
        public void AddRow(JALBERIOGridRow row)
        {
            // A row that already has cells is added as it is. Only an empty row is built from the
            // model, which avoids a second set of cells.
            if (row.Cells.Count == 0)
            {
                pBuildRow(row);
            }
            this.DataGrid.Rows.Add((DataGridViewRow)row);
        }

        public void AddRow(List<JALBERIOGridRow> row)
        {
            foreach (JALBERIOGridRow oGridRow in row)
            {
                this.AddRow(oGridRow);
            }
        }

        public void InsertRow(int rowIndx, JALBERIOGridRow row)
        {
            if (row.Cells.Count == 0)
            {
                pBuildRow(row);
            }
            this.DataGrid.Rows.Insert(rowIndx, (DataGridViewRow)row);
        }

        /// <summary>
        /// Add a new row to the grid.
        /// </summary>
        /// <param name="oParentRow">Parent row of the new row, or null for a root row.</param>
        /// <param name="oItem"></param>
        /// <returns>Row just created and added to the grid.</returns>
        public JALBERIOGridRow AddRow(JALBERIOGridRow oParentRow, object oItem)
        {
            int v_iParentRowIndx = -1;

            //Create the row and set the item.
            JALBERIOGridRow oGridRow = new JALBERIOGridRow(oParentRow, oItem);

            //Build the row using the table model.
            pBuildRow(oGridRow);

            if (oParentRow == null)
            {
                // Only root rows created here enter this list. CollapseAllNodes, ExpandAllNodes
                // and RemoveRow work from it, so rows added through AddRow(JALBERIOGridRow) or
                // InsertRow are not reached by them.
                this.m_oRootJALBERIOGridRows.Add(oGridRow);
                this.DataGrid.Rows.Add((DataGridViewRow)oGridRow);
            }
            else
            {
                // Finds the deepest last descendant of the parent that is already in the grid, so
                // the new row goes below the whole subtree. Example: parent at 3 with its last
                // descendant at 7 gives 8. A parent at 3 with no descendant in the grid gives 4.
                v_iParentRowIndx = this.pGetRowIndex(oGridRow.ParentNode);
                if (v_iParentRowIndx == -1)
                {
                    v_iParentRowIndx = oGridRow.ParentNode.Index;
                }
                v_iParentRowIndx++;
                this.DataGrid.Rows.Insert(v_iParentRowIndx, (DataGridViewRow)oGridRow);
            }
            if (oParentRow != null)
            {
                // The parent is refreshed after the insert, so its display, such as its expanded
                // state, reflects the new child.
                oParentRow.Refresh();
                if (this._tableModel != null) this._tableModel.RefreshRow(oParentRow);
            }
            return oGridRow;
        }

        /// <summary>
        /// It removes a row of the grid and the rows which are related with it.
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        public void RemoveRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            if (oJALBERIOGridRow == null) return;

            // Child rows are removed first, so that no descendants stay in the grid without their
            // parent.
            oJALBERIOGridRow.RemoveChildrenNodes();

            oJALBERIOGridRow.Remove();

            if (oJALBERIOGridRow.ParentNode != null)
            {
                oJALBERIOGridRow.ParentNode.Refresh();
                if (this._tableModel != null) this._tableModel.RefreshRow(oJALBERIOGridRow.ParentNode);
            }
            else
            {
                // Only a root row is removed from the list, since only root rows are stored there.
                this.m_oRootJALBERIOGridRows.Remove(oJALBERIOGridRow);
            }
        }

        /// <summary>
        /// It refresh the values of the grid checking those ones that could be dynamic.
        /// </summary>
        public void RefreshAllValues()
        {
            if (_tableModel != null)
            {
                for (int v_iRowIndx = 0; v_iRowIndx < DataGrid.RowCount; v_iRowIndx++)
                {
                    // The "as" cast gives null for a row that is not a JALBERIOGridRow, and that
                    // null is what is passed to RefreshRow.
                    JALBERIOGridRow v_oCurrentRow = DataGrid.Rows[v_iRowIndx] as JALBERIOGridRow;
                    _tableModel.RefreshRow(v_oCurrentRow);
                }
            }
        }

        /// <summary>
        /// Ensures the control is painted
        /// </summary>
        public override void Refresh()
        {
            base.Refresh();
        }

        #endregion
        #region Private methods

        private int pGetRowIndex(JALBERIOGridRow oParentNode)
        {
            int n_iIndex = -1;
            JALBERIOGridRow oLastRow = null;

            // Children are scanned from the end. The first one with an index above -1, meaning it
            // is placed in the grid, is taken, and its own subtree is searched in turn.
            for (int n_iChild = oParentNode.ChildrenNodes.Count - 1; n_iChild > -1; n_iChild--)
            {
                JALBERIOGridRow oChildRow = oParentNode.ChildrenNodes[n_iChild];
                if (oChildRow.Index > n_iIndex)
                {
                    n_iIndex = oChildRow.Index;
                    oLastRow = oChildRow;
                    break;
                }
            }

            if (oLastRow != null)
            {
                if (oLastRow.HasChildren) n_iIndex = Math.Max(n_iIndex, this.pGetRowIndex(oLastRow));
            }

            return n_iIndex;
        }

        /// <summary>
        /// Creates the row using the model.
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        private void pBuildRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            // Requires TableModel to be set first, because _tableModel is dereferenced without a
            // check. One cell is built for each model column, which matches the columns created by
            // the TableModel setter.
            for (int v_iColIndx = 0; v_iColIndx < _tableModel.GetColumnCount(); v_iColIndx++)
            {
                DataGridViewCell oGridCell = _tableModel.GetGridCell(oJALBERIOGridRow, v_iColIndx);

                oGridCell.Value = _tableModel.GetValue(oJALBERIOGridRow, v_iColIndx);

                if (oGridCell != null) oJALBERIOGridRow.Cells.Add(oGridCell);

                JALBERIOGridCellStyle oTextstyle = _tableModel.GetCellStyle(oJALBERIOGridRow, v_iColIndx);
                oGridCell.Style = oTextstyle;
                oGridCell.ReadOnly = oTextstyle.ReadOnly;
                oGridCell.ContextMenuStrip = _tableModel.GetContextMenu(oJALBERIOGridRow, v_iColIndx);
                oGridCell.ToolTipText = _tableModel.GetToolTip(oJALBERIOGridRow, v_iColIndx);
            }
        }
        #endregion

        #region Grid events

        /// <summary>
        /// Forwards the change of the dirty state of the current cell.
        /// </summary>
        private void DataGrid_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            if (OnCurrentCellDirtyStateChanged != null)
                OnCurrentCellDirtyStateChanged(this, e);
        }

        /// <summary>
        /// A cell is going to lost the focus and it is in edit mode.
        /// </summary>
        private void DataGrid_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Header clicks carry -1 as an index and are ignored, because there is no data cell to
            // report.
            if ((e.RowIndex == -1) || (e.ColumnIndex == -1)) return;

            // Pauses the lost-focus timer while the host validates, so a tick cannot raise
            // OnCellValidating a second time during the handler. The earlier timer state is
            // restored afterwards.
            bool v_bTempTimerEnabled = this.timer1.Enabled;
            this.pEnableTimer(false);

            bool v_bIsCancel = false;
            JALBERIOGridRow v_oCurrentRow = DataGrid.Rows[e.RowIndex] as JALBERIOGridRow;

            JALBERIOGridCellEventArgs v_oEventArgs = new JALBERIOGridCellEventArgs(e.ColumnIndex, e.RowIndex, v_oCurrentRow, e.FormattedValue);
            if (OnCellValidating != null)
            {
                OnCellValidating(this, v_oEventArgs);
                v_bIsCancel = v_oEventArgs.Cancel;
            }
            // Setting Cancel keeps the cell in edit mode with the typed value. Without a
            // subscriber, validation always passes.
            e.Cancel = v_bIsCancel;

            this.pEnableTimer(v_bTempTimerEnabled);
        }

        /// <summary>
        /// A cell has been double clicked.
        /// </summary>
        private void DataGrid_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if ((e.RowIndex == -1) || (e.ColumnIndex == -1)) return;

            JALBERIOGridRow v_oCurrentRow = DataGrid.Rows[e.RowIndex] as JALBERIOGridRow;

            // Send event
            JALBERIOGridCellEventArgs v_oEventArgs = new JALBERIOGridCellEventArgs(e.ColumnIndex, e.RowIndex, v_oCurrentRow);
            if (OnCellDblClick != null)
            {
                OnCellDblClick(this, v_oEventArgs);
            }
        }

        /// <summary>
        /// It manages the row related with the mouse click.
        /// </summary>
        private void DataGrid_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex != -1)
            {
                // A direct cast, so every row in the grid must be a JALBERIOGridRow. This runs for
                // any row click, even one outside the cells.
                m_oSelectedRow = (JALBERIOGridRow)this.DataGrid.Rows[e.RowIndex];
            }

            //Check the selected cell.
            if ((e.RowIndex != -1) && (e.ColumnIndex != -1))
            {
                if ((e.Button == MouseButtons.Right) && this.m_bAllowMouseRigthClickToChangeCellSelection)
                {
                    // The selection is copied first, because clearing Selected changes
                    // SelectedCells while it would be enumerated.
                    List<DataGridViewCell> v_oSelectedCells = new List<DataGridViewCell>();

                    foreach (DataGridViewCell v_oCell in this.DataGrid.SelectedCells)
                    {
                        v_oSelectedCells.Add(v_oCell);
                    }

                    foreach (DataGridViewCell v_oCell in v_oSelectedCells)
                    {
                        v_oCell.Selected = false;
                    }

                    this.DataGrid[e.ColumnIndex, e.RowIndex].Selected = true;
                }

                m_oSelectedCell = this.DataGrid[e.ColumnIndex, e.RowIndex];

                if (OnSelectedCellChanged != null)
                {
                    JALBERIOGridCellEventArgs v_oEventArgs = new JALBERIOGridCellEventArgs(e.ColumnIndex, e.RowIndex, m_oSelectedRow,
                            m_oSelectedCell.FormattedValue);
                    
                    // Passes the inner grid as sender, where most other events pass this control.
                    OnSelectedCellChanged(sender, v_oEventArgs);
                }

                // .NET makes a left-clicked cell current after CellMouseDown and its handlers, Mono before: the cell clicked ends current.
                if (e.Button == MouseButtons.Left && this.DataGrid.CurrentCell != m_oSelectedCell)
                    this.DataGrid.CurrentCell = m_oSelectedCell;
            }
        }

        /// <summary>
        /// The user click on a cell.
        /// </summary>
        private void DataGrid_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if ((e.RowIndex == -1) || (e.ColumnIndex == -1)) return;

            bool v_bIsCancel = false;
            JALBERIOGridRow v_oRow = null;
            DataGridViewCell v_oCellClicked = this.DataGrid[e.ColumnIndex, e.RowIndex];

            if (v_oCellClicked is JALBERIOCheckBoxCell)
            {
                JALBERIOCheckBoxCell v_oCheckBox = (JALBERIOCheckBoxCell)v_oCellClicked;

                v_oRow = DataGrid.Rows[e.RowIndex] as JALBERIOGridRow;

                if (OnCellPreValidating != null)
                {
                    // The host receives the value the checkbox would take after the toggle. If it
                    // cancels, the cell keeps its current value and no refresh happens.
                    JALBERIOGridCellEventArgs v_oEventArgs = new JALBERIOGridCellEventArgs(e.ColumnIndex, e.RowIndex, v_oRow, v_oCheckBox.ToggledValue);
                    OnCellPreValidating(this, v_oEventArgs);
                    v_bIsCancel = v_oEventArgs.Cancel;
                }

                if (!v_bIsCancel)
                {
                    v_oCheckBox.ToggleValue();
                    v_oRow.Refresh();
                    if (this._tableModel != null) this._tableModel.RefreshRow(v_oRow);
                }
            }

        }

        /// <summary>
        /// The user resize the grid.
        /// </summary>
        private void DataGrid_Resize(object sender, EventArgs e)
        {
            if (OnGridResize != null)
            {
                OnGridResize(sender, e);
            }
        }


        #endregion

        /// <summary>
        /// An editing control is being shown for a cell.
        /// </summary>
        private void DataGrid_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            DataGridView dataGridView = (DataGridView)sender;

            // The lost-focus timer is started only for text box editors, which are the only ones
            // timer1_Tick checks.
            if (e.Control is DataGridViewTextBoxEditingControl)
            {
                this.pEnableTimer(true);

                DataGridViewTextBoxEditingControl tb = (DataGridViewTextBoxEditingControl)e.Control;

                //Hook text box control for trap keypress events.
                tb.KeyPress -= new KeyPressEventHandler(TextBoxEditingControl_KeyPress);
                tb.KeyPress += new KeyPressEventHandler(TextBoxEditingControl_KeyPress);
                // A validated editor that takes the focus again is watched again.
                tb.GotFocus -= new EventHandler(TextBoxEditingControl_GotFocus);
                tb.GotFocus += new EventHandler(TextBoxEditingControl_GotFocus);

            }
            else if (e.Control is DataGridViewComboBoxEditingControl)
            {
                DataGridViewComboBoxEditingControl cb = (DataGridViewComboBoxEditingControl)e.Control;

                // The index at the moment the editor opens is kept, so a cancelled pre-validation
                // can restore it. Tag is refreshed only here, so a cancel always goes back to the
                // index from when editing began.
                cb.Tag = cb.SelectedIndex;

                cb.SelectedIndexChanged -= new EventHandler(ComboBoxEditingControl_SelectedIndexChanged);
                cb.SelectedIndexChanged += new EventHandler(ComboBoxEditingControl_SelectedIndexChanged);
            }
        }

        private void ComboBoxEditingControl_SelectedIndexChanged(object sender, EventArgs e)
        {
            bool v_bIsCanceled = false;

            DataGridViewComboBoxEditingControl cb = (DataGridViewComboBoxEditingControl)sender;

            // The cell being edited is the current cell of the grid, however the edit started.
            JALBERIOGridCellComboEventArgs v_oEventArgs = new JALBERIOGridCellComboEventArgs(DataGrid.CurrentCell.ColumnIndex,
                DataGrid.CurrentCell.RowIndex, DataGrid.Rows[DataGrid.CurrentCell.RowIndex] as JALBERIOGridRow, cb.SelectedItem, cb);

            if (OnCellPreValidating != null)
            {
                OnCellPreValidating(this, v_oEventArgs);

                v_bIsCanceled = v_oEventArgs.Cancel;

            }
            //If the event is canceled we must restore the previous index.
            int v_nPrevIndex = (int)cb.Tag;
            if (v_bIsCanceled)
            {
                // The handler is detached while the old index is restored, so restoring it does
                // not raise OnCellPreValidating again.
                cb.SelectedIndexChanged -= new EventHandler(ComboBoxEditingControl_SelectedIndexChanged);
                cb.SelectedIndex = v_nPrevIndex;
                cb.SelectedIndexChanged += new EventHandler(ComboBoxEditingControl_SelectedIndexChanged);
            }
        }

        private void TextBoxEditingControl_GotFocus(object sender, EventArgs e)
        {
            this.pEnableTimer(true);
        }

        private void TextBoxEditingControl_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (OnCellKeyPress != null)
            {
                JALBERIOGridCellEventArgs v_oEventArgs = new JALBERIOGridCellEventArgs(DataGrid.CurrentCell.ColumnIndex, DataGrid.CurrentCell.RowIndex,
                        DataGrid.Rows[DataGrid.CurrentCell.RowIndex] as JALBERIOGridRow, e.KeyChar);
                OnCellKeyPress(this, v_oEventArgs);
                // A cancelled event suppresses the key, so it never reaches the text box.
                e.Handled = v_oEventArgs.Cancel;
            }
        }

        private void DataGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            if (OnGridError != null)
            {
                OnGridError(sender, e);
            }
        }

        private void DataGrid_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // Mono begins an edit on any click of the current cell: a right-click opens the cell's menu, as on .NET.
            e.Cancel = Control.MouseButtons == MouseButtons.Right;
            this.m_oPrevValue =  this.DataGrid[e.ColumnIndex, e.RowIndex].Value;
        }
        private void DataGrid_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // Ending the edit clears the value that Rollback would restore and stops the
            // lost-focus timer.
            this.m_oPrevValue = null;
            this.pEnableTimer(false);
        }

        private void pEnableTimer(bool bEnable)
        {
            // When ValidateOnLostFocus is false, calls never change the timer, so the lost-focus
            // check cannot start.
            if (this.ValidateOnLostFocus)
            {
                this.timer1.Enabled = bEnable;
            }
        }

        private void DataGrid_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if ((e.RowIndex == -1) || (e.ColumnIndex == -1)) return;

            bool v_bIsCancel = false;
            DataGridViewCell v_oCellClicked = this.DataGrid[e.ColumnIndex, e.RowIndex];
            JALBERIOGridRow v_oRow = DataGrid.Rows[e.RowIndex] as JALBERIOGridRow;

            v_oRow = DataGrid.Rows[e.RowIndex] as JALBERIOGridRow;

            if (OnCellValueChanged != null)
            {
                JALBERIOGridCellEventArgs v_oEventArgs =
                        new JALBERIOGridCellEventArgs(e.ColumnIndex, e.RowIndex, v_oRow, v_oCellClicked.FormattedValue);
                OnCellValueChanged(this, v_oEventArgs);
                v_bIsCancel = v_oEventArgs.Cancel;
            }

            // Cancel here only skips refreshing the row. The new value is already stored in the
            // cell.
            if (!v_bIsCancel && v_oRow != m_oRefreshingRow)
            {
                v_oRow.Refresh();
                if (this._tableModel != null)
                {
                    m_oRefreshingRow = v_oRow;
                    try
                    {
                        this._tableModel.RefreshRow(v_oRow);
                    }
                    finally
                    {
                        m_oRefreshingRow = null;
                    }
                }
            }
        }

        private void DataGrid_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if ((e.RowIndex == -1) || (e.ColumnIndex == -1)) return;

            DataGridViewCell v_oCellClicked = this.DataGrid[e.ColumnIndex, e.RowIndex];
            JALBERIOGridRow v_oJALBERIOGridRow = DataGrid.Rows[e.RowIndex] as JALBERIOGridRow;

            // Mono's DataGridView shows only its own menu on a right click, never the cell's: the cell's menu opens here.
            if (e.Button == MouseButtons.Right && v_oCellClicked.ContextMenuStrip != null)
            {
                Rectangle v_oCellRect = this.DataGrid.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false);
                v_oCellClicked.ContextMenuStrip.Show(this.DataGrid, v_oCellRect.X + e.X, v_oCellRect.Y + e.Y);
            }

            if (v_oCellClicked is JALBERIOSelectionCell)
            {
                if (OnSelectionCellButtonClick != null)
                {
                    JALBERIOSelectionCell v_oSel = (JALBERIOSelectionCell)v_oCellClicked;
                    // Only a click at or to the right of the button position raises the event. A
                    // click elsewhere in the cell is ignored.
                    if (e.X >= v_oSel.ButtonXPosition)
                    {
                        OnSelectionCellButtonClick(this, new JALBERIOGridCellEventArgs(e.ColumnIndex, e.RowIndex, v_oJALBERIOGridRow, v_oCellClicked.Value));
                        return;
                    }
                }

            }
            else if (v_oCellClicked is DataGridViewAdvancedCheckBoxCell)
            {
                DataGridViewAdvancedCheckBoxCell v_oCheckBoxCell = (DataGridViewAdvancedCheckBoxCell)v_oCellClicked;

                // Only a click at or to the left of the check position toggles. The formula maps 0
                // to 1 and 1 to 0, and the change is applied before the host is told, so the event
                // cannot undo it.
                if(e.X <= v_oCheckBoxCell.CheckXPosition)
                {
                    //Toggle the new value.
                    v_oCheckBoxCell.CheckBoxValue = -(v_oCheckBoxCell.CheckBoxValue) + 1;

                    if (OnAdvancedCheckBoxClick != null)
                    {
                        OnAdvancedCheckBoxClick(this, new JALBERIOGridCellEventArgs(e.ColumnIndex, e.RowIndex, v_oJALBERIOGridRow, v_oCheckBoxCell.CheckBoxValue));
                        return;
                    }
                }
                
            }
            else if ((v_oCellClicked is DataGridViewButtonCell) && OnButtonCellClick != null)
            {
                JALBERIOGridCellEventArgs v_oEventArgs = new JALBERIOGridCellEventArgs(e.ColumnIndex, e.RowIndex, v_oJALBERIOGridRow);
                OnButtonCellClick(this, v_oEventArgs);
            }
        }

        private void DataGrid_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            if ((e.RowIndex == -1) || (e.ColumnIndex == -1)) return;

            JALBERIOGridRow v_oCurrentRow = DataGrid.Rows[e.RowIndex] as JALBERIOGridRow;
            if (OnCurrentRowChange != null)
            {
                JALBERIOGridCellEventArgs v_oEventArgs = new JALBERIOGridCellEventArgs(e.ColumnIndex, e.RowIndex, v_oCurrentRow);
                this.OnCurrentRowChange(this, v_oEventArgs);
            }
        }

        private void DataGrid_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (OnColumnHeaderClick != null)
            {
                OnColumnHeaderClick(sender, e);
            }
        }


        private void timer1_Tick(object sender, EventArgs e)
        {
            // Stops the timer before calling the host, so the handler cannot be re-entered while
            // OnCellValidating runs. If no cell is being edited, the timer stays off until a text
            // box editor is shown again.
            this.pEnableTimer(false);
            if (this.DataGrid.EditingControl == null) return;

            // Validation runs only while a text box editor exists but no longer has focus. It
            // sends the raw editor text, not a parsed value.
            if ((this.DataGrid.EditingControl is DataGridViewTextBoxEditingControl) &&
                (!this.DataGrid.EditingControl.Focused))
            {
                JALBERIOGridCellEventArgs v_oEventArgs = new JALBERIOGridCellEventArgs(DataGrid.CurrentCell.ColumnIndex, DataGrid.CurrentCell.RowIndex,
                        DataGrid.Rows[DataGrid.CurrentCell.RowIndex] as JALBERIOGridRow, this.DataGrid.EditingControl.Text);
                
                if (this.OnCellValidating != null)
                {
                    this.OnCellValidating(this, v_oEventArgs);
                }
                if (v_oEventArgs.Cancel)
                {
                    // The handler may have ended the edit, so the editing control is checked again
                    // before focus is returned to it.
                    if(this.DataGrid.EditingControl != null)
                        this.DataGrid.EditingControl.Focus();
                }
                else
                {
                    return;
                }
            }

            // The timer is re-armed while the editor keeps the focus or a rejected value gets it
            // back; after an accepted value it waits for the editor's focus. Through pEnableTimer,
            // that has an effect only while ValidateOnLostFocus is true.
            this.pEnableTimer(true);
        }

        #region Component Designer generated code

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.DataGrid = new DataGridView();
            this.timer1 = new Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // DataGrid
            // 
            this.DataGrid.AllowUserToAddRows = false;
            this.DataGrid.AllowUserToDeleteRows = false;
            this.DataGrid.AllowUserToResizeRows = false;
            this.DataGrid.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.DataGrid.BackgroundColor = Color.White;
            this.DataGrid.BorderStyle = BorderStyle.Fixed3D;
            this.DataGrid.ColumnHeadersHeight = 34;
            this.DataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.DataGrid.Location = new Point(0, 0);
            this.DataGrid.Name = "DataGrid";
            this.DataGrid.RowHeadersVisible = false;
            this.DataGrid.Size = new Size(538, 299);
            this.DataGrid.TabIndex = 2;
            this.DataGrid.CellBeginEdit += new DataGridViewCellCancelEventHandler(this.DataGrid_CellBeginEdit);
            this.DataGrid.CellMouseDown += new DataGridViewCellMouseEventHandler(this.DataGrid_CellMouseDown);
            this.DataGrid.CellClick += new DataGridViewCellEventHandler(this.DataGrid_CellClick);
            this.DataGrid.RowEnter += new DataGridViewCellEventHandler(this.DataGrid_RowEnter);
            this.DataGrid.CellDoubleClick += new DataGridViewCellEventHandler(this.DataGrid_CellDoubleClick);
            this.DataGrid.CellValidating += new DataGridViewCellValidatingEventHandler(this.DataGrid_CellValidating);
            this.DataGrid.CurrentCellDirtyStateChanged += new EventHandler(this.DataGrid_CurrentCellDirtyStateChanged);
            this.DataGrid.CellEndEdit += new DataGridViewCellEventHandler(this.DataGrid_CellEndEdit);
            this.DataGrid.CellValueChanged += new DataGridViewCellEventHandler(this.DataGrid_CellValueChanged);
            this.DataGrid.DataError += new DataGridViewDataErrorEventHandler(this.DataGrid_DataError);
            this.DataGrid.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(this.DataGrid_EditingControlShowing);
            this.DataGrid.CellMouseClick += new DataGridViewCellMouseEventHandler(this.DataGrid_CellMouseClick);
            this.DataGrid.Resize += new EventHandler(this.DataGrid_Resize);
            // 
            // timer1
            // 
            this.timer1.Interval = 1;
            this.timer1.Tick += new EventHandler(this.timer1_Tick);
            // 
            // JALBERIOGrid
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.DataGrid);
            this.Name = "JALBERIOGrid";
            this.Size = new Size(538, 299);
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
