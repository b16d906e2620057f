/*
 * Shows the properties of one selected object as rows of a two-column grid. A table model decides
 * each cell's kind and style, while a view object builds the rows. A right click on a Present
 * Value or COV Increment row opens a property context menu. When the user finishes editing a cell,
 * the new text is converted to the object-model format, stored on the row, written through the
 * object manager and reported through the logger callback. Rows can be enabled or disabled from
 * any thread. Disabling greys their value cells.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.BACnet.Core;
using System.Drawing;
using System.Resources;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;
using JALBERIO.FXCommProBacNet.UI.Application;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.UI.DataGridViewCells;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView
{
    /// <summary>
    /// Wraps a JALBERIOGrid that shows one object's properties as rows, writes edited values back
    /// through the object manager and logs each write through the logger callback.
    /// </summary>
    public class BACnetGridView
    {
        #region Fields
        /// <summary>
        /// 
        /// </summary>
        private ICommProObject _selectedBacNetObejct;
        /// <summary>
        /// 
        /// </summary>
        private UIPropertyTableConverter _propertyLocTable = UIPropertyTableConverter.Instance();
        /// <summary>
        /// 
        /// </summary>
        private UICommProObjectView _UICommProObjectViewGrid;
        /// <summary>
        /// 
        /// </summary>
        private IObjectManager _ObjectManager;

        /// <summary>
        /// 
        /// </summary>
        private JALBERIOGrid _dataGridView;

        /// <summary>
        /// 
        /// </summary>
        private UIGridTableModel _uiGridTableModel;
        #endregion Fields

        /// <summary>
        /// 
        /// </summary>
        private ResourceManager _resourcesManager; //!< the resource we are getting the strings from

        /// <summary>
        /// 
        /// </summary>
        private LoggerCallback _loggerCallBack;

        #region Constructors
        /// <summary>
        /// 
        /// </summary>
        /// <param name="ObjectManager"></param>
        /// <param name="loggerCallBack"></param>
        public BACnetGridView(IObjectManager ObjectManager, LoggerCallback loggerCallBack)
        {
            // The view object must exist before the table model that wraps it. The grid must exist
            // before the edit handler is attached. The grid is not usable until _initGrid assigns
            // the table model.
            _resourcesManager = BACnetResourcesManager.Instance();
            _ObjectManager = ObjectManager;
            _loggerCallBack = loggerCallBack;
            _UICommProObjectViewGrid = new UICommProObjectView();
            _uiGridTableModel = new UIGridTableModel(_UICommProObjectViewGrid);
            _dataGridView = new JALBERIOGrid();
            // Each finished cell edit reaches _innerGrid_CellEndEdit, which writes the value to
            // the selected object.
            _dataGridView.InnerGrid.CellEndEdit += new DataGridViewCellEventHandler(_innerGrid_CellEndEdit);
            _initGrid();
        }
        #endregion Constructors

        #region Methods
        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        public Control GridControl()
        {
            return _dataGridView;
        }

        /// <summary>
        /// Can be called from a worker thread. When the grid needs marshalling, the method calls
        /// itself again through Invoke on the grid's thread. There InvokeRequired is false, so it
        /// falls through to _enableGridRows.
        /// </summary>
        public void EnableGridView(bool enable)
        {
            if (_dataGridView.InvokeRequired)
            {
                enableGridRowsCallBack call = new enableGridRowsCallBack(this.EnableGridView);
                _dataGridView.Invoke(call, enable);
                return;
            }
            _enableGridRows(enable);
        }

        /// <summary>
        /// Display the  property of the BACnet object in the grid
        /// </summary>
        /// <param name="newObj">The BACnet Object to display</param>
        /// <returns> true if the selected object has changed</returns>
        public Boolean ShowObject(ICommProObject newObj)
        {
            // Objects are compared by reference. Showing the object that is already selected
            // leaves the rows as they are and returns false. Only a different object clears and
            // rebuilds the grid.
            Check.Ensure(newObj != null);
            Check.Require(_dataGridView != null);

            bool changed = false;
            if (newObj != _selectedBacNetObejct)
            {
                _selectedBacNetObejct = newObj;
                _makeGrid(_selectedBacNetObejct);
                changed = true;
            }
            return changed;
        }

        /// <summary>
        /// Resets the selection to null as well as the rows. The next ShowObject call always
        /// rebuilds, even for the object that was shown before.
        /// </summary>
        public void Clear()
        {
            _dataGridView.RemoveAllRows();
            _selectedBacNetObejct = null;
            _UICommProObjectViewGrid.ClearRows();
        }

        #endregion  Methods

        #region Members
        /// <summary>
        /// Initialize the grid.
        /// </summary>
        protected void _initGrid()
        {
            // Sets fixed layout values and attaches the right-click handler. Assigning the table
            // model here is what lets the grid ask UIGridTableModel for cell types, styles and
            // values when rows are added.
            _dataGridView.SetBackColor(Color.LightGray);
            _dataGridView.Location = new Point(503, 40);
            _dataGridView.MultiSelect = false;
            _dataGridView.InnerGrid.BackgroundColor = Color.White;
            _dataGridView.Name = "_objectDetailsGrid";
            _dataGridView.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            _dataGridView.Size = new Size(294, 313);
            _dataGridView.TabIndex = 4;
            _dataGridView.ValidateOnLostFocus = false;
            _dataGridView.TableModel = _uiGridTableModel;
            _dataGridView.InnerGrid.Dock = DockStyle.Fill;
            _dataGridView.InnerGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            _dataGridView.InnerGrid.CellMouseUp += new DataGridViewCellMouseEventHandler(_dataGridViewMouseUp);
            _dataGridView.InnerGrid.ReadOnly = false;
            _dataGridView.InnerGrid.ColumnHeadersVisible = false;

        }

        /// <summary>
        ///  Display the  property of the new BACnet object in the grid
        /// </summary>
        /// <param name="newObj">The BACnet Object to display</param>
        private void _makeGrid(ICommProObject newObj)
        {
            // Old rows go first. The view then builds one BACnetGridRow per property of the new
            // object, and each row is added in that order.
            _dataGridView.RemoveAllRows();
            _UICommProObjectViewGrid.SetCommProObject(newObj);

            foreach (BACnetGridRow row in _UICommProObjectViewGrid.BacnetGridRows)
            {
                _dataGridView.AddRow(row);
            }
        }

        #endregion Members

        // ***** Beginning of context menu ********
        private void _dataGridViewMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Only a right button release outside edit mode is handled, so the menu never opens
            // over a cell being edited.
            if (e.Button == System.Windows.Forms.MouseButtons.Right && _dataGridView.InnerGrid.CurrentCell.IsInEditMode == false)
            {


                //create the context menu
                DataGridViewCell cell = e.ColumnIndex >= 0 ? _dataGridView.InnerGrid[e.ColumnIndex, e.RowIndex] : null;
                BACnetGridRow gridRow = _dataGridView.InnerGrid.Rows[e.RowIndex] as BACnetGridRow;

                int id = gridRow.UIBaseRowData.BACnetProperty.BACnetPropertyIdentifier;
                bool showMenu = false;
                // The menu is limited to AI, AO, AV, BO, BV and MSV objects. Every other object
                // type leaves showMenu false.
                switch (_selectedBacNetObejct.Type())
                {
                    case eBACnetObjectTypes.AI:
                    case eBACnetObjectTypes.AO:
                    case eBACnetObjectTypes.AV:
                    case eBACnetObjectTypes.BO:
                    case eBACnetObjectTypes.BV:
                    case eBACnetObjectTypes.MSV:
                        showMenu = true;
                        break;

                }


                if (showMenu == true)
                {
                    // Within those object types, only the Present Value and COV Increment rows get
                    // a PropertyContextMenu. It receives the object manager and logger so it can
                    // issue its own writes.
                    if ((id == (int)eBACnetPropertyIdentifier.PresentValue || id == (int)eBACnetPropertyIdentifier.COV_Increment))
                    {
                        CommProContextMenu menu = null;


                        menu = new PropertyContextMenu(_ObjectManager, _selectedBacNetObejct, id, _loggerCallBack);
                        menu.Show();
                    }
                }
            }

        }
        // ***** End of temporary context menu ********

        // ***** Beginning of intercepting cells event  ********

        private void _innerGrid_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // A null cell value becomes an empty string. The row converts the text to the
            // object-model format. That converted value then replaces the row data's value, is
            // written to the selected object and appears in the log line.
            BACnetGridRow gridRow = (BACnetGridRow)_dataGridView.InnerGrid.Rows[e.RowIndex];
            DataGridViewCell cell = gridRow.Cells[e.ColumnIndex];

            string newValue = string.Empty;
            if (cell.Value != null)
            {
                newValue = cell.Value.ToString();
            }
            string newObjectModelValue = gridRow.UpdateFromUI(newValue);
            BACnetProperty property = gridRow.UIBaseRowData.BACnetProperty;
            string oldObjectModelValue = property.Value;


            // The row data is updated before the write, so the grid shows the converted value even
            // while the write request is still outstanding.
            gridRow.UIBaseRowData.Value(newObjectModelValue);

            _ObjectManager.WriteObjectProperty(_selectedBacNetObejct, property, newObjectModelValue);

            string myStr = "request WriteProperty on Object: " +  _selectedBacNetObejct.Name() + " Property: " + ((eBACnetPropertyIdentifier)property.BACnetPropertyIdentifier).ToString() + "Value " + gridRow.UIBaseRowData.Value();
            _loggerCallBack(myStr);

            _uiGridTableModel.RefreshRow(gridRow);

        }

        // ***** End of intercepting cells event  ********

        private delegate void enableGridRowsCallBack(bool enable);

        /// <summary>
        /// Runs on the grid's thread only; EnableGridView makes sure of this. Each grid row gets
        /// its enabled state and a background for its value cell (column 1). The grid is then
        /// invalidated so the new colours are painted.
        /// </summary>
        private void _enableGridRows(bool enable)
        {

            DataGridViewRowCollection ocollection = _dataGridView.InnerGrid.Rows;

            foreach (DataGridViewRow oRow in ocollection)
            {
                if (oRow is JALBERIOGridRow)
                {
                    BACnetGridRow gridRow = oRow as BACnetGridRow;
                    gridRow.SetEnableRow(enable);

                    UIBaseRowData oUIBaseRowData = gridRow.BoundItem as UIBaseRowData;

                    // A value cell is white only when the grid is enabled and the property is
                    // editable. For example, an editable property with enable false becomes light
                    // gray, matching the read-only styling in GetCellStyle.
                    Color color = oUIBaseRowData.BACnetProperty.CommissioningQualifiers.IsEditable ? Color.White : Color.LightGray;
                    Color backColor = enable ? color : Color.LightGray;
                    DataGridViewCell cell = oRow.Cells[1];
                    DataGridViewCellStyle style = cell.Style ;
                    style.BackColor = backColor;
                    
                }
            }
            _dataGridView.InnerGrid.Invalidate();

        }
    }
}
