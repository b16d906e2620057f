/*
 * Shows the watched BACnet objects as a grid, one WatchedObjectDataRow per object, with columns
 * for icon, name, device address, status, present value, unit and poll rate. The public methods
 * add, find, list and remove rows. When called from another thread, they re-run themselves on the
 * UI thread through Control.Invoke. Mouse, key and row-enter handlers turn user actions into calls
 * on the IObjectManager (select, write) and the UIWatchManager (highlight, remove, poll rate,
 * context menu). Editing starts only from code, and a flag set when an edit ends cancels the next
 * row validation so the current row stays put. Clicking the icon column header sorts rows by
 * object type, then by device ID.
 */
using System;
using System.Resources;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using DevComponents.DotNetBar;
using System.ComponentModel;
using JALBERIO.BACnet.Core;

using JALBERIO.UI.Controls;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu; 

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    /// <summary>
    /// Grid control for the watch list; every row is expected to be a WatchedObjectDataRow, since
    /// most handlers cast rows to that type without checking.
    /// </summary>
    internal class WatchedObjectDataGridView : DoubleBufferDataGridView
    {
        #region MEMBER INTERNAL CLASSES 

        /// <summary>
        /// Positions of the seven columns, in the order _createObjectColumns adds them; handlers
        /// compare grid column indices against these values, and each name is also the resource key
        /// for that column's name and header text. ColumnNumber, at 7, counts the entries before
        /// it.
        /// </summary>
        internal enum eColumnHeader {            
            KEY_COLUMN_OBJICON = 0,
            KEY_COLUMN_OBJNAME,
            KEY_COLUMN_DEVADDRESS,
            KEY_COLUMN_STATUSICON,
            KEY_COLUMN_VALUE,
            KEY_COLUMN_UOM,
            KEY_COLUMN_POLL_RATE,
            ColumnNumber            
        }
        #endregion

        #region MEMBERS VARIABLES

        /// <summary>
        /// Receives removals, poll-rate changes and highlight notices, and is also handed to each
        /// new context menu.
        /// </summary>
        private UIWatchManager _UIWatchManager;
        /// <summary>
        /// Used to select (read) an object and to write its present value.
        /// </summary>
        private IObjectManager _objectManager;        
        private ResourceManager _resourcesManager;
        private LoggerCallback _loggerCallBack;        
        /// <summary>
        /// Builds the row for an object in AddRow, using the same resource manager as the column
        /// headers.
        /// </summary>
        private WatchRowMaker _rowMaker;

        /// <summary>
        /// Objects the context menu and multi-selection keys act on; cleared and rebuilt on each
        /// mouse up, by Ctrl+A, and by key presses while several rows are selected.
        /// </summary>
        List<ICommProObject> _selPoints = new List<ICommProObject>();

        //Contextmenu
        private PropertyContextMenu _ctxMenu;
        /// <summary>
        /// Sort direction of the icon column; its default, Ascending, means the first header click
        /// sorts descending.
        /// </summary>
        private System.ComponentModel.ListSortDirection direction;
        /// <summary>
        /// Set when a cell edit ends and consumed by the next RowValidating, which it cancels once.
        /// </summary>
        private bool _cheatToDisableAutoChageRowOnCellEditing = false;


        #endregion

        #region CONSTRUCTION

        /// <summary>
        /// Fields are stored before the row maker is built and _Init runs, because both read the
        /// resource manager for text.
        /// </summary>
        public WatchedObjectDataGridView(UIWatchManager uiWatchManager, 
                                            IObjectManager objectManager, 
                                                ResourceManager rsm, 
                                                    LoggerCallback loggerCallBack)
        {
            _UIWatchManager  = uiWatchManager;
            _objectManager = objectManager;            
            _resourcesManager = rsm;
            _loggerCallBack = loggerCallBack;
            
            //Create WathRowBuilder helper
            _rowMaker = new WatchRowMaker(_resourcesManager);

            //Create _selectedPoints collection
            _selPoints = new List<ICommProObject>();

            // Initial pallet control
            _Init();
        }


        #endregion

        #region PUBLIC METHODS

        /// <summary>
        /// Adds a row for obj and returns its index, or -1 when the row maker returns null. Called
        /// off the UI thread, it re-enters itself through Invoke and unboxes the result. The
        /// current selection is cleared first, so no earlier row stays selected beside the new one.
        /// </summary>
        public int AddRow(ICommProObject obj)
        {
            if (this.InvokeRequired)
            {
                AddRowDelegate m = new AddRowDelegate(AddRow);
                return (int)(this.Invoke(m, new object[] {obj}));
            }

            int index = -1;

            foreach (DataGridViewRow dgvrow in this.SelectedRows)
            {
                dgvrow.Selected = false;
            }

            //STEP 1: ADD A NEW ROW
            WatchedObjectDataRow row = _rowMaker.BuildRow(obj);
            if (row != null)
            {
                //STEP 2: ADD ROW INTO ListViewWatch
                index = this.Rows.Add(row);                
                // Called only once the row is in the grid; Refresh then repaints straight away.
                row.Validate();
                this.Refresh();
            }

            return index;
        }

        /// <summary>
        /// Returns true when any row's object has the same UniqueIdentifier as obj; rows without an
        /// object are skipped, and a null obj gives false without scanning.
        /// </summary>
        public bool ContainsObject(ICommProObject obj)
        {
            if (this.InvokeRequired)
            {
                ContainsObjectDelegate m = new ContainsObjectDelegate(ContainsObject);
                return (bool)(this.Invoke(m, new object[] { obj }));
            }

            if (obj != null)
            {
                WatchedObjectDataRow watchedObjectDataRow = null;

                for (int i = 0; i < this.Rows.Count; i++)
                {
                    watchedObjectDataRow = (WatchedObjectDataRow)this.Rows[i];

                    if (watchedObjectDataRow.Object != null)
                    {
                        if (watchedObjectDataRow.Object.UniqueIdentifier() == obj.UniqueIdentifier())
                            return true;
                    }
                }
            }

            return false;            
        }

        /// <summary>
        /// Returns a new list of each row's object in current display order, so after a sort the
        /// list follows the sort; a row without an object contributes null.
        /// </summary>
        public List<ICommProObject> GetObjects()
        {
            if (this.InvokeRequired)
            {
                GetObjectsDelegate m = new GetObjectsDelegate(GetObjects);
                return (List<ICommProObject>)(this.Invoke(m, null));
            }

            List<ICommProObject> lis                    = new List<ICommProObject>();
            WatchedObjectDataRow watchedObjectDataRow   = null;

            for (int i = 0; i < this.Rows.Count; i ++)
            {
                watchedObjectDataRow = (WatchedObjectDataRow)this.Rows[i];
                lis.Add(watchedObjectDataRow.Object);
            }

            return lis;
        }

        /// <summary>
        /// Removes the first row whose object has the same UniqueIdentifier as obj, by way of the
        /// row overload, and stops scanning there, so at most one row goes per call.
        /// </summary>
        public void RemoveWatchRow(ICommProObject obj)
        {
            if (this.InvokeRequired)
            {
                RemoveWatchRowDelegate m = new RemoveWatchRowDelegate(RemoveWatchRow);
                this.Invoke(m, new object[] { obj });
                return;
            }
           
            foreach (WatchedObjectDataRow row in this.Rows)
            {
                if (row.Object.UniqueIdentifier() == obj.UniqueIdentifier())
                {
                    this.RemoveWatchRow(row);
                    break;
                }
            }            
        }

        /// <summary>
        /// Removes the row with RowEnter unhooked, so a current-row change caused by the removal
        /// does not read, validate and highlight another object; the handler is attached again
        /// afterwards.
        /// </summary>
        public void RemoveWatchRow(WatchedObjectDataRow row)
        {
            if (this.InvokeRequired)
            {
                RemoveWatchRowByRowDelegate m = new RemoveWatchRowByRowDelegate(RemoveWatchRow);
                this.Invoke(m, new object[] {row });
                return;
            }

            //STEP 0: Unregister event for all rows.
            this.UnRegisterRowEnterEvent();

            //STEP 1: REMOVE THE WATCH ROW FROM WATCH LIST
            this.Rows.Remove(row);

            //STEP 2: REGISTER ROW ENTER
            this.RegisterRowEnterEvent();
        }

        /// <summary>
        /// Each call adds another subscription, so calls must stay paired with
        /// UnRegisterRowEnterEvent, or the handler runs more than once per row entry.
        /// </summary>
        public void RegisterRowEnterEvent()
        {
            this.RowEnter += this._dgvWatchView_RowEnter;
        }

        public void UnRegisterRowEnterEvent()
        {
            this.RowEnter -= this._dgvWatchView_RowEnter;
        }

        #endregion

        #region PRIVATE INITIAZILED METHODS
        /// <summary>
        /// Sets grid behaviour, adds the columns, then hooks events. EditProgrammatically means a
        /// cell is edited only when code calls BeginEdit (double click or Space), and ReadOnly
        /// false lets that happen. AllowUserToAddRows false keeps the blank new-row line out, so
        /// every row can be cast to WatchedObjectDataRow. FullRowSelect with MultiSelect lets
        /// several rows feed the context menu.
        /// </summary>
        private void _Init()
        {
            //STEP 1: MAKE INITIAL NAME
            this.Name = "WatchDataGridView";

            DataGridViewCellStyle dataGridViewCellStyle1     = this.ColumnHeadersDefaultCellStyle;
            this.AllowDrop                                  = true;
            this.AllowUserToAddRows                         = false;
            this.AllowUserToOrderColumns                    = true;
            this.AllowUserToResizeRows                      = false;
            this.AutoSizeColumnsMode                        = DataGridViewAutoSizeColumnsMode.Fill;
            this.BackgroundColor                            = System.Drawing.Color.White;
            this.ColumnHeadersHeightSizeMode                = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.ColumnHeadersBorderStyle                   = DataGridViewHeaderBorderStyle.Raised;
            this.CellBorderStyle                            = DataGridViewCellBorderStyle.Single;
            this.Dock                                       = DockStyle.Fill;
            this.EnableHeadersVisualStyles                  = true;
            this.GridColor                                  = SystemColors.ActiveBorder;
            this.MultiSelect                                = true;
            this.ReadOnly                                   = false;
            this.RowHeadersVisible                          = false;
            this.SelectionMode                              = DataGridViewSelectionMode.FullRowSelect;
            this.EditMode                                   = DataGridViewEditMode.EditProgrammatically;
            
            this._createObjectColumns();

            this._registerEvents();                        
        }

        /// <summary>
        /// Adds seven columns in eColumnHeader order; the handlers, and the Cells[4] used by the
        /// Space key, depend on that order. Under Fill sizing, width follows FillWeight: the
        /// weights 1, 2, 1, 0.8, 2, 2 and 1 sum to 9.8, so the name column gets 2/9.8, about 20
        /// percent of the width.
        /// </summary>
        private void _createObjectColumns()
        {
            #region Icon column

            //Icon Column 
            DataGridViewImageColumn imageCol = new DataGridViewImageColumn();
            imageCol.Name               = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_OBJICON.ToString());
            imageCol.HeaderText         = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_OBJICON.ToString());
            imageCol.FillWeight         = Convert.ToSingle(1);
            imageCol.Resizable          = DataGridViewTriState.False;
            // Programmatic sort: the grid does not sort this column by itself; the header click
            // handler sorts it with RowComparer.
            imageCol.SortMode           = DataGridViewColumnSortMode.Programmatic;
            this.Columns.Add(imageCol);
            #endregion           
            
            #region Object Name Column 
            //Object Name Column 
            this.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            this.Columns[1].Name                    = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_OBJNAME.ToString());
            this.Columns[1].HeaderText              = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_OBJNAME.ToString());
            this.Columns[1].FillWeight              = 2;                        
            this.Columns[1].Frozen                  = false;
            this.Columns[1].HeaderCell.Style.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[1].DefaultCellStyle.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[1].SortMode                = DataGridViewColumnSortMode.Automatic;
            this.Columns[1].AutoSizeMode            = DataGridViewAutoSizeColumnMode.Fill;
            #endregion


            #region Object Address Column
            //Object Address Column 
            this.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            this.Columns[2].Name                    = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_DEVADDRESS.ToString());
            this.Columns[2].HeaderText              = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_DEVADDRESS.ToString());
            this.Columns[2].FillWeight              = 1;                        
            this.Columns[2].Frozen                  = false;
            this.Columns[2].HeaderCell.Style.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[2].DefaultCellStyle.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[2].SortMode                = DataGridViewColumnSortMode.Automatic;
            this.Columns[2].AutoSizeMode            = DataGridViewAutoSizeColumnMode.Fill;
            #endregion

            #region Object Status Icon column
            //Status Column
            DataGridViewImageColumn stsCol = new DataGridViewImageColumn();
            stsCol.Name                     = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_STATUSICON.ToString()); ;
            stsCol.HeaderText               = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_STATUSICON.ToString());
            stsCol.FillWeight               = Convert.ToSingle(0.8);
            stsCol.Resizable                = DataGridViewTriState.False;
            // Also programmatic, but the header click handler acts only on the icon column, so a
            // click here does not sort.
            stsCol.SortMode                 = DataGridViewColumnSortMode.Programmatic;
            this.Columns.Add(stsCol);
            #endregion           
            
            #region Value column
            //Value Column 
            this.Columns.Add(new DataGridViewColumn(new DataGridViewComboBoxCell()));
            // The value column holds combo box cells; CellEndEdit turns a chosen item into its
            // position before writing.
            this.Columns[4].Name            = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_VALUE.ToString());
            this.Columns[4].HeaderText      = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_VALUE.ToString()); 
            this.Columns[4].FillWeight      = 2;
            this.Columns[4].Frozen          = false;
            this.Columns[4].HeaderCell.Style.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[4].DefaultCellStyle.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[4].SortMode        = DataGridViewColumnSortMode.Automatic;
            #endregion

            #region UOM column
            //UOM Column
            this.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            this.Columns[5].Name            = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_UOM.ToString());
            this.Columns[5].HeaderText      = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_UOM.ToString());
            this.Columns[5].FillWeight      = 2;
            this.Columns[5].Frozen          = false;
            this.Columns[5].HeaderCell.Style.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[5].DefaultCellStyle.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[5].SortMode        = DataGridViewColumnSortMode.Automatic;
            #endregion

            #region POLL_RATE Column
            //POLL_RATE 
            this.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            this.Columns[6].Name            = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_POLL_RATE.ToString());
            this.Columns[6].HeaderText      = Utilities.GetTextFromKey(_resourcesManager, eColumnHeader.KEY_COLUMN_POLL_RATE.ToString());
            this.Columns[6].FillWeight      = 1;
            this.Columns[6].Frozen          = false;            
            this.Columns[6].HeaderCell.Style.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[6].DefaultCellStyle.Alignment    = DataGridViewContentAlignment.MiddleCenter;
            this.Columns[6].SortMode        = DataGridViewColumnSortMode.Automatic;
            #endregion
        }

        /// <summary>
        /// Every handler is attached once here; RowEnter is the one later detached and reattached
        /// around a row removal.
        /// </summary>
        private void _registerEvents()
        {
            this.CellMouseUp                += this._dgvWatchView_CellMouseUp;
            this.ColumnHeaderMouseClick     += this._dgvWatchView_ColumnHeaderMouseClick;
            this.ClientSizeChanged          += this._dgvWatchView_ClientSizeChanged;
            this.LostFocus                  += this._lvWatchView_LostFocus;
            this.KeyDown                    += this._lvWatchView_KeyDown;
            this.CellDoubleClick            += this._dgvWatchView_CellDoubleClick;
            this.CellEndEdit                += this._dgvWatchView_CellEndEdit;
            this.MouseUp                    += this._dgvWatchView_MouseUp;
            this.RowEnter                   += this._dgvWatchView_RowEnter;
            this.DataError                  += this._dgvWatchView_DataError;
            this.RowValidating              += this._dgvWatchView_RowValidating;                      
        }

        #endregion

        #region EVENTS HANDLER

        /// <summary>
        /// Clears the Highlighted mark on each row; this mark is separate from grid selection,
        /// which is left as it is.
        /// </summary>
        private void _DeselectAll()
        {            
            foreach (WatchedObjectDataRow row in this.Rows)
            {
                row.Highlighted = false;
            }                        
        }

        /// <summary>
        /// Reading a watch means asking the object manager to select the object.
        /// </summary>
        private void _readWatch(ICommProObject obj)
        {
            _objectManager.SelectObject(obj);
        }

        /// <summary>
        /// Runs on the Delete key. For each selected row, it stops the row's value-change events
        /// and asks the watch manager to drop the object. The grid row itself is not removed here.
        /// </summary>
        private void _RemoveFromWatchSelectedPoint()
        {
            foreach (DataGridViewRow row in this.SelectedRows)
            {
                WatchedObjectDataRow wdg = row as WatchedObjectDataRow;

                if(wdg != null)
                {
                    ICommProObject obj  = wdg.Object;

                    //Unregister object events
                    wdg.UnRegisterObjectValueChangedEvent();

                    //Remove watch row
                    _UIWatchManager.RemoveWatchManagerObject(obj);
                }
            }
        }

        /// <summary>
        /// Makes the grid throw data errors instead of handling them itself.
        /// </summary>
        private void _dgvWatchView_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            e.ThrowException = true;
        }

        /// <summary>
        /// Applies a finished edit. For a combo box cell, the chosen text becomes its position in
        /// Items, plus one for MSV objects. For example, the third item gives "2", or "3" for an
        /// MSV. The value column writes that text to the present value through the object manager.
        /// The poll-rate column passes a new rate to the watch manager only if it parses, lies from
        /// 1 to 60 and differs from the current rate. Otherwise the old rate goes back into the
        /// cell: with a rate of 10, "90" or "abc" shows "10" again.
        /// </summary>
        private void _dgvWatchView_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            WatchedObjectDataRow row    = null;
            DataGridViewCell cell       = null;

            try
            {
                row         = (WatchedObjectDataRow)this.Rows[e.RowIndex];
                cell        = row.Cells[e.ColumnIndex];
                var val                 = row.Object[eBACnetPropertyIdentifier.PresentValue].Value;
                // Current rate, kept both to compare against and to restore.
                double pollRate         = ((IPollableItem)row.Object).PollingRate;

                string strVal           = cell.Value.ToString();

                if (cell is DataGridViewComboBoxCell)
                {                    
                    // IndexOf looks up the cell's value as text, so a value not found among the
                    // Items gives -1, which becomes 0 for an MSV.
                    int index = (cell as DataGridViewComboBoxCell).Items.IndexOf((cell as DataGridViewComboBoxCell).Value.ToString());
                    if (row.Object.Type() == eBACnetObjectTypes.MSV)
                    {
                        index += 1;
                    }
                    strVal = index.ToString();
                        

                }

                switch (e.ColumnIndex)
                {
                    case (int)eColumnHeader.KEY_COLUMN_VALUE:
                        {
                            _objectManager.WriteObjectProperty(row.Object, row.Object[eBACnetPropertyIdentifier.PresentValue], strVal);
                        }
                        break;
                    case (int)eColumnHeader.KEY_COLUMN_POLL_RATE:
                        {
                            double newPollRate;
                            if (!double.TryParse(strVal, out newPollRate))
                            {
                                cell.Value = pollRate.ToString();
                                break;
                            }

                            if (newPollRate != pollRate)
                            {
                                if (newPollRate >= 1 && newPollRate <= 60)
                                {
                                    _UIWatchManager.SetWatchPollingRate(row.Object, newPollRate);
                                }
                                else
                                {
                                    cell.Value = pollRate.ToString();
                                }
                            }
                        }
                        break;
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                // Makes sure the cell leaves edit mode, then arms the flag so the next
                // RowValidating is cancelled and the current row does not move as the edit
                // finishes.
                if (cell.IsInEditMode)
                    this.EndEdit();

                _cheatToDisableAutoChageRowOnCellEditing = true;
            }
        }

        /// <summary>
        /// Cancels one row validation after each finished edit and clears the flag, so later row
        /// changes go through.
        /// </summary>
        private void _dgvWatchView_RowValidating(object sender, DataGridViewCellCancelEventArgs e)
        {
            e.Cancel = _cheatToDisableAutoChageRowOnCellEditing;
            _cheatToDisableAutoChageRowOnCellEditing = false;
        }

        /// <summary>
        /// A double click on a data cell (not the header row, index -1) that isn't already being
        /// edited clears highlights and the selection list. It then makes the clicked cell current
        /// and starts editing with its content selected.
        /// </summary>
        private void _dgvWatchView_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex != -1 && !this.Rows[e.RowIndex].Cells[e.ColumnIndex].IsInEditMode)
            {
                _DeselectAll();                
                
                if(_selPoints.Count > 0)
                {
                    _selPoints.Clear();
                }

                WatchedObjectDataRow row      = (WatchedObjectDataRow)this.Rows[e.RowIndex];                

                    this.CurrentCell = row.Cells[e.ColumnIndex];

                    this.BeginEdit(true);
            }
        }

        /// <summary>
        /// A right click on a row outside the current selection makes that row the only selected
        /// one. A right click inside the selection keeps it, so the menu acts on every selected
        /// row.
        /// </summary>
        private void _dgvWatchView_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex != -1 && e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                WatchedObjectDataRow row = (WatchedObjectDataRow)this.Rows[e.RowIndex];

                if (!this.SelectedRows.Contains(row))
                {
                    foreach (DataGridViewRow r in this.SelectedRows)
                    {
                        r.Selected = false;
                    }

                    row.Selected = true;
                }
            }           
        }

        /// <summary>
        /// Every mouse up clears highlights and the selection list. A right click builds the list
        /// from the selected rows, or from all rows when none is selected, and shows a new
        /// WatchContextMenu for it; an empty grid shows nothing. A left click reads and validates
        /// the first entry of SelectedRows. Only this left-click path sets obj, so only it ends in
        /// a highlight.
        /// </summary>
        private void _dgvWatchView_MouseUp(object sender, MouseEventArgs e)
        {
            IList rows                  = null;
            ICommProObject obj          = null;

            _DeselectAll();

            _selPoints.Clear();

            if (e.Button == MouseButtons.Right)
            {
                if (this.Rows.Count > 0)
                {
                    
                    if (this.SelectedRows.Count == 0)                    
                    {
                        rows = this.Rows;
                    }
                    else
                    {
                        rows = this.SelectedRows;
                    }
                    
                    //Create new collection for store selected point
                    _selPoints = new List<ICommProObject>();

                    //Make list of objects which was selected
                    //Use this list for ContextMenu
                    for (int i = 0; i < rows.Count; i++)
                    {
                        WatchedObjectDataRow row = (WatchedObjectDataRow)(rows[i]);

                        _selPoints.Add(row.Object);
                    }
                                       
                    //Contextmenu
                    _ctxMenu = new WatchContextMenu(_UIWatchManager, _objectManager, _selPoints, _loggerCallBack);

                    _ctxMenu.Show();

                }
            }
            else if(e.Button == MouseButtons.Left)
            {                
                if (this.SelectedRows.Count > 0)
                {
                    WatchedObjectDataRow row = (WatchedObjectDataRow)this.SelectedRows[0];

                    obj = row.Object;

                    this._readWatch(obj);

                    row.Validate();
                }
            }

            if (obj != null)
            {
                _UIWatchManager.OnHighlightObject(obj, OperationStatus.eSuccess);
            }
            
        }

        /// <summary>
        /// Only the icon column header reacts. Each click flips the stored direction and the header
        /// glyph, then sorts all rows with a RowComparer built for that direction.
        /// </summary>
        private void _dgvWatchView_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
             if (e.ColumnIndex == (int)eColumnHeader.KEY_COLUMN_OBJICON)
            {
                if (direction == ListSortDirection.Ascending)
                {
                    this.Columns[(int)eColumnHeader.KEY_COLUMN_OBJICON].HeaderCell.SortGlyphDirection = SortOrder.Descending;
                    direction = ListSortDirection.Descending;
                }
                else
                {
                    this.Columns[(int)eColumnHeader.KEY_COLUMN_OBJICON].HeaderCell.SortGlyphDirection = SortOrder.Ascending;
                    direction = ListSortDirection.Ascending;
                }

                this.Sort(new RowComparer(direction));
            }            
        }

        /// <summary>
        /// Orders rows by object type text, ignoring case, then by owner device ID compared as
        /// text. Because of the text comparison, device 100 comes before 20, since "1" sorts before
        /// "2". The result is multiplied by the modifier, which is -1 for descending.
        /// </summary>
        private class RowComparer : System.Collections.IComparer
        {
            /// <summary>
            /// Static, so one value is shared by all comparers; each constructor call sets it, and
            /// every comparer uses whatever the latest construction set.
            /// </summary>
            private static int sortOrderModifier = 1;

            public RowComparer(System.ComponentModel.ListSortDirection sortOrder)
            {
                if (sortOrder == ListSortDirection.Descending)
                {
                    sortOrderModifier = -1;
                }
                else
                {
                    sortOrderModifier = 1;
                }
            }

            public int Compare(object x, object y)
            {
                WatchedObjectDataRow rowX = (WatchedObjectDataRow)x;
                WatchedObjectDataRow rowY = (WatchedObjectDataRow)y;                
                
                int compareResult = String.Compare(rowX.Object.Type().ToString(), rowY.Object.Type().ToString(), true);               


                if (compareResult == 0)
                {
                    int val = rowX.Object.Owner.DeviceId;

                    compareResult = String.Compare(val.ToString(), rowY.Object.Owner.DeviceId.ToString(), true);
                }              

                return compareResult * sortOrderModifier;
            }
        }

        /// <summary>
        /// Recomputes row heights whenever the visible area changes size.
        /// </summary>
        private void _dgvWatchView_ClientSizeChanged(object sender, EventArgs e)
        {
            this.AutoResizeRows();
        }

        /// <summary>
        /// Runs when a row becomes current: it reads the row's object, validates the row and
        /// highlights the object. It is detached while RemoveWatchRow removes a row.
        /// </summary>
        private void _dgvWatchView_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            WatchedObjectDataRow row = (WatchedObjectDataRow)this.Rows[e.RowIndex];            

            _readWatch(row.Object);

            row.Validate();

            _UIWatchManager.OnHighlightObject(row.Object, OperationStatus.eSuccess);

        }

        /// <summary>
        /// Leaving the grid clears both grid selection and row highlights.
        /// </summary>
        private void _lvWatchView_LostFocus(object sender, EventArgs e)
        {
            foreach (DataGridViewRow row in this.Rows)
            {
                if(row.Selected)
                    row.Selected = false;
            }

            _DeselectAll();            
        }

        /// <summary>
        /// Delete (key value 46, Keys.Delete) asks the watch manager to remove the selected
        /// objects. Space (32, Keys.Space) with exactly one selected row starts editing its value
        /// cell; column 4 is KEY_COLUMN_VALUE. Ctrl+A selects all rows and rebuilds the selection
        /// list. Any other key pressed while more than one row is selected rebuilds the list from
        /// the selected rows. The Contains checks keep any object from being listed twice.
        /// </summary>
        private void _lvWatchView_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyValue == 46)
            {
                this._RemoveFromWatchSelectedPoint();
            }
            else if (e.KeyValue == 32)
            {
                if (this.SelectedRows.Count == 1 && !this.CurrentCell.IsInEditMode)
                {
                    this.CurrentCell = this.SelectedRows[0].Cells[4];

                    this.BeginEdit(true);                    
                }
            }
            else if (e.Control && e.KeyCode == Keys.A)
            {
                //When holding ctrl and press A on watch datagridview, Clear all points selected in arr variable to ready add all row in grid.
                _selPoints.Clear();

                for (int i = 0; i < this.Rows.Count; i++)
                {
                    this.Rows[i].Selected = true;
                    WatchedObjectDataRow row = (WatchedObjectDataRow)this.Rows[i];

                    if (!_selPoints.Contains(row.Object))
                        _selPoints.Add(row.Object);
                }

                return;
            }
            else if (this.SelectedRows.Count > 1)
            {
                _selPoints.Clear();

                for (int i = 0; i < this.Rows.Count; i++)
                {
                    if (this.Rows[i].Selected)
                    {
                        WatchedObjectDataRow row = (WatchedObjectDataRow)this.Rows[i];

                        if (!_selPoints.Contains(row.Object))
                            _selPoints.Add(row.Object);
                    }
                }
            }
        }

        #endregion

        #region DELEGATE METHODS - THREAD SAFE

        /// <summary>
        /// Delegate types matching the public methods, used with Control.Invoke to rerun a call on
        /// the UI thread; Invoke returns object, which the callers cast back.
        /// </summary>
        private delegate List<ICommProObject> GetObjectsDelegate();

        private delegate bool ContainsObjectDelegate(ICommProObject obj);

        private delegate int AddRowDelegate(ICommProObject obj);

        /// <summary>
        /// The two RemoveWatchRow overloads need separate delegate types so that each delegate
        /// binds to the intended overload.
        /// </summary>
        private delegate void RemoveWatchRowByRowDelegate(WatchedObjectDataRow row);

        private delegate void RemoveWatchRowDelegate(ICommProObject obj);
        
        #endregion
    }
}
