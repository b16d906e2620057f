/*
 * Drives a peer-to-peer binding editor built from a tree and a grid. The tree lists the client
 * controller's objects, grouped under one node per object type. Double-clicking an object, or
 * pressing Return on it, adds an unbound row to the grid and raises ServerDeviceRequest so the
 * host can choose a server device, which it hands back through SetServerDevice. A click on a row's
 * server-object button opens a selection dialog, creates the binding through P2PManager and stores
 * it on the row. Edits to mode and priority are pushed to P2PManager for rows that already hold a
 * binding. _selectedRow is the state shared between CreateNewBindingRow, CellClick and
 * SetServerDevice.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.BACnet.Core;
using System.Drawing;
using JALBERIO.FXCommProBacNet.Engine.P2P;
using System.Security;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Signatures of the callbacks this manager raises toward its host: object details, clearing
    /// the details view, and the binding behind a clicked grid row.
    /// </summary>
    internal delegate void UpdateHandler(object sender, EventArgs e);
    internal delegate void SelectedObjectHandler(SelectedObjectEventArgs selectedObjectEventArgs);
    internal delegate void ClearDetailsHandler();
    internal delegate void SelectedBindingHandler(IP2PBinding Binding);

    /// <summary>
    /// Sits between the two controls handed to the constructor and the services P2PManager, turning
    /// tree and grid events into binding changes and notifications.
    /// </summary>
    internal class ObjectBindingManager : MarshalByRefObject
    {
        #region Fields

        IServicesManager _serviceManager;
        /// <summary>
        /// Tree of the client controller's objects, filled once by _InitClientTV.
        /// </summary>
        TreeView _clientProfile;
        /// <summary>
        /// Grid with one ObjectBindingRow per binding or pending binding; its columns are addressed
        /// by fixed indexes 0 to 4 throughout the handlers.
        /// </summary>
        DataGridView _bindingGrid;
        /// <summary>
        /// Pre-built category nodes for seven object types, recreated on each _CreateCategories
        /// call and searched by _GetCategory.
        /// </summary>
        List<TreeNode> _categories;
        /// <summary>
        /// Row that the next server device or server object choice applies to; it is set when a row
        /// is added or when one of columns 0 to 2 is clicked, and it may be null before either
        /// happens.
        /// </summary>
        ObjectBindingRow _selectedRow;
        /// <summary>
        /// Image list kept so the server-object dialog can show the same object icons as the tree.
        /// </summary>
        ImageList _imgList;

        #endregion

        #region Constructors

        /// <summary>
        /// Expects the tree at controls[0] and the grid at controls[1]; the as-casts give null for
        /// any other control type. _InitTVs has to run before _InitClientTV because the tree fill
        /// and _CreateCategories look up image indexes through the tree's ImageList. P2PManager
        /// must already expose its client controller.
        /// </summary>
        public ObjectBindingManager(Control[] controls, IServicesManager serviceManager, ImageList objectsImgList)
        {
            _serviceManager = serviceManager;
            _clientProfile = controls[0] as TreeView;
            _bindingGrid = controls[1] as DataGridView;
            _imgList = objectsImgList;
            _InitTVs(objectsImgList);
            _InitClientTV();
            _InitGrid();
        }

        /// <summary>
        /// Attaches the image list and the mouse, key and double-click handlers that create rows
        /// and report the selected object.
        /// </summary>
        private void _InitTVs(ImageList objectsImgList)
        {
            _clientProfile.ImageList = objectsImgList;
            _clientProfile.MouseUp += new MouseEventHandler(_clientProfile_MouseUp);
            _clientProfile.KeyDown += new KeyEventHandler(_clientProfile_KeyDown);
            _clientProfile.KeyUp += new KeyEventHandler(_clientProfile_KeyUp);
            _clientProfile.DoubleClick += new EventHandler(_clientProfile_DoubleClick);
        }

        /// <summary>
        /// Applies the grid's look and behaviour, adds the columns and then attaches the handlers.
        /// Because EditMode is EditProgrammatically, a cell enters edit only through the BeginEdit
        /// call in _bindingGrid_CellDoubleClick. The grid itself is left writable, so ReadOnly on
        /// each column decides which cells can be edited.
        /// </summary>
        private void _InitGrid()
        {
            DataGridViewCellStyle style = _bindingGrid.ColumnHeadersDefaultCellStyle;
            _bindingGrid.AllowUserToAddRows = false;
            _bindingGrid.AllowUserToOrderColumns = true;
            _bindingGrid.AllowUserToResizeRows = false;
            _bindingGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            _bindingGrid.BackgroundColor = System.Drawing.Color.White;
            _bindingGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            _bindingGrid.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised;
            _bindingGrid.CellBorderStyle = DataGridViewCellBorderStyle.Single;
            _bindingGrid.Dock = DockStyle.None;
            _bindingGrid.EnableHeadersVisualStyles = true;
            _bindingGrid.GridColor = System.Drawing.SystemColors.ActiveBorder;
            _bindingGrid.MultiSelect = true;
            _bindingGrid.ReadOnly = false;
            _bindingGrid.RowHeadersVisible = false;
            _bindingGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            _bindingGrid.EditMode = DataGridViewEditMode.EditProgrammatically;
            _bindingGrid.GridColor = Color.DarkGray;
            // The grid has its binding context before its first edit: Mono makes it there, when the
            // mode combo's editor is still empty, and that ends the edit with an empty mode.
            _bindingGrid.BindingContext = new BindingContext();


            // Columns must exist before handlers run, since every handler reads cells by column
            // index.
            _CreateColumns();

            _bindingGrid.DataError += new DataGridViewDataErrorEventHandler(_bindingGrid_DataError);
            _bindingGrid.CellDoubleClick += new DataGridViewCellEventHandler(_bindingGrid_CellDoubleClick);
            _bindingGrid.CellEndEdit += new DataGridViewCellEventHandler(_bindingGrid_CellEndEdit);
            _bindingGrid.KeyDown += new KeyEventHandler(_bindingGrid_KeyDown);
            _bindingGrid.MouseUp += new MouseEventHandler(_bindingGrid_MouseUp);
            _bindingGrid.KeyUp += new KeyEventHandler(_bindingGrid_KeyUp);
            _bindingGrid.LostFocus += new EventHandler(_bindingGrid_LostFocus);
            _bindingGrid.CellClick += new DataGridViewCellEventHandler(_bindingGrid_CellClick);
        }

        /// <summary>
        /// Adds five columns in a fixed order: client object, server device, server object, mode
        /// and priority. Other methods depend on those indexes: CellClick handles only indexes
        /// below 3, CellEndEdit handles 3 and 4, and the binding creation reads the priority from
        /// index 4. All five share a FillWeight of 2, so under Fill sizing each one gets a fifth of
        /// the width. Only mode and priority are editable. Header texts come from localization
        /// keys.
        /// </summary>
        private void _CreateColumns()
        {
            BACnetResourcesManager rm = BACnetResourcesManager.Instance();
            // column 0
            _bindingGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            _bindingGrid.Columns[0].Name = "ClientObject";
            _bindingGrid.Columns[0].HeaderText = rm.GetTextFromKey(eLocalization.KEY_GRID_CLIENT_OBJECT);
            _bindingGrid.Columns[0].FillWeight = 2.0f;
            _bindingGrid.Columns[0].Frozen = false;
            _bindingGrid.Columns[0].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            _bindingGrid.Columns[0].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            _bindingGrid.Columns[0].SortMode = DataGridViewColumnSortMode.Automatic;
            _bindingGrid.Columns[0].ReadOnly = true;

            // column 1
            _bindingGrid.Columns.Add(new DataGridViewColumn(new DGVButtonCell()));
            _bindingGrid.Columns[1].Name = "ServerDevice";
            _bindingGrid.Columns[1].HeaderText = rm.GetTextFromKey(eLocalization.KEY_GRID_SERVER_DEVICE);
            _bindingGrid.Columns[1].FillWeight = 2.0f;
            _bindingGrid.Columns[1].Frozen = false;
            _bindingGrid.Columns[1].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            _bindingGrid.Columns[1].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            _bindingGrid.Columns[1].SortMode = DataGridViewColumnSortMode.Automatic;
            _bindingGrid.Columns[1].ReadOnly = true;

            // column 2
            _bindingGrid.Columns.Add(new DataGridViewColumn(new DGVButtonCell()));
            _bindingGrid.Columns[2].Name = "ServerObject";
            _bindingGrid.Columns[2].HeaderText = rm.GetTextFromKey(eLocalization.KEY_GRID_SERVER_OBJECT);
            _bindingGrid.Columns[2].FillWeight = 2.0f;
            _bindingGrid.Columns[2].Frozen = false;
            _bindingGrid.Columns[2].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            _bindingGrid.Columns[2].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            _bindingGrid.Columns[2].SortMode = DataGridViewColumnSortMode.Automatic;
            _bindingGrid.Columns[2].ReadOnly = true;

            // column 3
            _bindingGrid.Columns.Add(new DataGridViewColumn(new DataGridViewComboBoxCell()));
            _bindingGrid.Columns[3].Name = "Mode";
            _bindingGrid.Columns[3].HeaderText = rm.GetTextFromKey(eLocalization.KEY_GRID_P2P_MODE);
            _bindingGrid.Columns[3].FillWeight = 2.0f;
            _bindingGrid.Columns[3].Frozen = false;
            _bindingGrid.Columns[3].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            _bindingGrid.Columns[3].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            _bindingGrid.Columns[3].SortMode = DataGridViewColumnSortMode.Automatic;
            _bindingGrid.Columns[3].ReadOnly = false;

            // column 4
            _bindingGrid.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            _bindingGrid.Columns[4].Name = "Priority";
            _bindingGrid.Columns[4].HeaderText = rm.GetTextFromKey(eLocalization.KEY_GRID_PRIORITY);
            _bindingGrid.Columns[4].FillWeight = 2.0f;
            _bindingGrid.Columns[4].Frozen = false;
            _bindingGrid.Columns[4].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            _bindingGrid.Columns[4].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            _bindingGrid.Columns[4].SortMode = DataGridViewColumnSortMode.Automatic;
            _bindingGrid.Columns[4].ReadOnly = false;
        }


        #endregion

        #region Methods

        /// <summary>
        /// Returning null gives this remoting object an unlimited lease, so a proxy to it does not
        /// expire while the host is still using it.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        // events
        internal event SelectedObjectHandler SelectedObject;
        /// <summary>
        /// Raised when the tree is clicked off any object node, on any key-up in the grid and when
        /// the grid loses focus.
        /// </summary>
        internal event ClearDetailsHandler ClearDetails;
        /// <summary>
        /// Raised on every click inside a grid row; the argument is null for a row that has no
        /// server object yet.
        /// </summary>
        internal event SelectedBindingHandler SelectedBinding;
        /// <summary>
        /// Raised with true just after a new row is added and with false when a row's server-device
        /// button is clicked.
        /// </summary>
        internal event EventHandler<AutoBindEventArgs> ServerDeviceRequest;

        /// <summary>
        /// Rebuilds the bound rows from P2PManager's current bindings and leaves pending rows as
        /// they are.
        /// </summary>
        internal void Reinitialize()
        {
            _Update();
        }        

        internal void Detach()
        {
            ;
        }

        /// <summary>
        /// Changing the server device makes the row's current binding obsolete, so that binding is
        /// taken out of P2PManager before the new controller is stored. With no selected row the
        /// call does nothing.
        /// </summary>
        internal void SetServerDevice(IP2PControllerInfo serverController)
        {
            if (_selectedRow != null)
            {
                if (_selectedRow.Binding != null)
                {
                    _serviceManager.P2PManager.RemoveBinding(_selectedRow.Binding);
                }
                _selectedRow.ServerController = serverController;
            }
        }

        #endregion

        #region Properties

        internal IServicesManager ServiceManager
        {
            get
            {
                return _serviceManager;
            }
        }

        internal DataGridView BindingGrid
        {
            get
            {
                return _bindingGrid;
            }
        }


        #endregion

        #region Protected Methods

        /// <summary>
        /// Checks the limit against the number of bindings P2PManager holds; rows still waiting for
        /// a server object are not in that count. On success, the new row becomes _selectedRow and
        /// is selected while ServerDeviceRequest runs, so the host's answer through SetServerDevice
        /// reaches this row. Afterwards the selection and highlights are cleared, while
        /// _selectedRow still points at the row.
        /// </summary>
        internal void CreateNewBindingRow(BindableTreeNode node)
        {
            if (!Validator.CheckBindingLimits(_serviceManager.P2PManager.Bindings.Count, node.ObjectInfo.ParentController))
            {
                BACnetResourcesManager rm = BACnetResourcesManager.Instance();
                string message = rm.GetTextFromKey(eLocalization.KEY_BINDING_NUMBER_EXCEEDED);
                string error = rm.GetTextFromKey(eLocalization.KEY_ERROR);
                MessageBox.Show(message, error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            else
            {
                ObjectBindingRow newRow = new ObjectBindingRow(node.ObjectInfo);
                _bindingGrid.Rows.Add(newRow);

                // Rows are appended, so the last index is the row just added.
                _selectedRow = _bindingGrid.Rows[_bindingGrid.Rows.Count - 1] as ObjectBindingRow;
                _bindingGrid.Rows[_bindingGrid.Rows.Count - 1].Selected = true;

                if (ServerDeviceRequest != null)
                {
                    ServerDeviceRequest(this, new AutoBindEventArgs(true));
                }

                _DeselectGrid();
            }
        }

        /// <summary>
        /// Clears every selection and highlight first, then greys each row whose binding equals the
        /// given one. A null binding therefore leaves every row white.
        /// </summary>
        internal void HighlightInfo(IP2PBinding binding)
        {
            _DeselectGrid();

            foreach (DataGridViewRow dgvr in _bindingGrid.Rows)
            {
                ObjectBindingRow r = dgvr as ObjectBindingRow;

                if (r != null && binding != null)
                {
                    // Rows still waiting for a server object carry no binding and are skipped.
                    if (r.Binding != null && r.Binding.Equals(binding))
                    {
                        r.DefaultCellStyle.BackColor = Color.LightGray;
                    }
                }
            }
        }

        /// <summary>
        /// Asks P2PManager to try to recover the binding of each bound row; rows without a binding
        /// are skipped.
        /// </summary>
        internal void CheckBindings()
        {
            foreach (DataGridViewRow dgvr in _bindingGrid.Rows)
            {
                ObjectBindingRow r = dgvr as ObjectBindingRow;

                if (r!=null && r.Binding!=null)
                {
                    _serviceManager.P2PManager.TryToRecoverBinding(r.Binding);
                }
            }
        }
        

        #endregion

        #region Private Methods

        /// <summary>
        /// Replaces only the bound rows. Rows without a binding survive, so a server-object choice
        /// still in progress is kept. Example: two bound rows and one pending row, with P2PManager
        /// holding three bindings, ends with the pending row followed by three new bound rows. Rows
        /// are gathered into a list first because removing them while enumerating Rows would break
        /// the enumeration.
        /// </summary>
        private void _Update()
        {
            // cleaning
            List<DataGridViewRow> toRemove = new List<DataGridViewRow>();
            foreach (DataGridViewRow dgvr in _bindingGrid.Rows)
            {
                ObjectBindingRow r = dgvr as ObjectBindingRow;
                if (r != null && r.Binding != null)
                {
                    toRemove.Add(dgvr);
                }
            }

            foreach (DataGridViewRow r in toRemove)
            {
                _bindingGrid.Rows.Remove(r);
            }

            foreach (IP2PBinding binding in _serviceManager.P2PManager.Bindings)
            {
                _bindingGrid.Rows.Add(new ObjectBindingRow(binding));
            }
        }
         
        /// <summary>
        /// Returns true only when P2PManager accepted the binding. A null binding, which is what
        /// reaches here when CreateBinding produced none, gets the not-allowed message. A refusal
        /// from AddBinding gets the number-exceeded message.
        /// </summary>
        private bool _AddBinding(IP2PBinding binding)
        {
           
            BACnetResourcesManager rm = BACnetResourcesManager.Instance();

            bool result = false;
            if (binding != null)
            {
                result = _serviceManager.P2PManager.AddBinding(binding);
                if (!result)
                {
                    string message = rm.GetTextFromKey(eLocalization.KEY_BINDING_NUMBER_EXCEEDED);
                    string error = rm.GetTextFromKey(eLocalization.KEY_ERROR);
                    MessageBox.Show(message, error, MessageBoxButtons.OK, MessageBoxIcon.Error);                 
                }
            }
            else
            {
                string message = rm.GetTextFromKey(eLocalization.KEY_BINDING_NOT_ALLOWED);
                string error = rm.GetTextFromKey(eLocalization.KEY_ERROR);
                MessageBox.Show(message, error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return result;
        }

        /// <summary>
        /// Passes a freshly created binding for the client and server pair, not one stored on a
        /// row, to RemoveBinding.
        /// </summary>
        private void _RemoveBinding(IP2PObjectInfo clientObj, IP2PObjectInfo serverObj)
        {
            IP2PBinding newBinding = _serviceManager.P2PManager.CreateBinding(clientObj, serverObj);
            _serviceManager.P2PManager.RemoveBinding(newBinding);
        }

        /// <summary>
        /// Builds one device node for the client controller. Under it goes one category node per
        /// object type that actually occurs, with each object as a BindableTreeNode inside its
        /// category. A type with no objects gets no node. IndexOfKey gives -1 when no image has the
        /// type's key. The tree is sorted and the device node expanded at the end.
        /// </summary>
        private void _InitClientTV()
        {
            

            IP2PControllerInfo controllerInfo = _serviceManager.P2PManager.ClientController;

            _clientProfile.Nodes.Clear();

            TreeNode deviceNode = new TreeNode();
            deviceNode.Text = controllerInfo.Name;
            deviceNode.ImageKey = eBACnetObjectTypes.Device.ToString();
            deviceNode.SelectedImageKey = eBACnetObjectTypes.Device.ToString();

            _clientProfile.Nodes.Add(deviceNode);

            _CreateCategories();

            foreach (IP2PObjectInfo objInfo in controllerInfo.Objects)
            {
                int index = _clientProfile.ImageList.Images.IndexOfKey(objInfo.Type.ToString());
                BindableTreeNode newObjNode = new BindableTreeNode(objInfo, index, index);
               
                // Finds an existing child by Name; it is null until the first object of this type
                // has been placed.
                TreeNode objCategory = deviceNode.Nodes[objInfo.Type.ToString()];

                if (objCategory == null)
                {
                    // Uses the pre-built node for the seven known types; any other type gets a new
                    // node named after the type and using the object's image index.
                    objCategory = _GetCategory(objInfo);
                    if (objCategory == null)
                    {
                        objCategory = new TreeNode(objInfo.Type.ToString(), index, index);
                        objCategory.Name = objInfo.Type.ToString();
                    }
                    deviceNode.Nodes.Add(objCategory);
                }

                objCategory.Nodes.Add(newObjNode);
            }

            _clientProfile.Sort();
            deviceNode.Expand();
        }

        /// <summary>
        /// Linear search of the pre-built categories by Name; gives null for any type outside the
        /// seven.
        /// </summary>
        private TreeNode _GetCategory(IP2PObjectInfo objectInfo)
        {
            foreach (TreeNode tn in _categories)
            {
                if (tn.Name == objectInfo.Type.ToString())
                {
                    return tn;
                }
            }

            return null;
        }


        /// <summary>
        /// Text and Name are both the type string, which lets the keyed lookup in _InitClientTV and
        /// the search in _GetCategory find the node. Each node takes its image from the image list
        /// key of the same type.
        /// </summary>
        private void _CreateCategories()
        {
            _categories = new List<TreeNode>();
            TreeNode typeNode = null;

            int index = 0;

            index = _clientProfile.ImageList.Images.IndexOfKey(eBACnetObjectTypes.AI.ToString());
            typeNode = new TreeNode(eBACnetObjectTypes.AI.ToString(), index, index);
            typeNode.Name = eBACnetObjectTypes.AI.ToString();
            _categories.Add(typeNode);

            index = _clientProfile.ImageList.Images.IndexOfKey(eBACnetObjectTypes.AO.ToString());
            typeNode = new TreeNode(eBACnetObjectTypes.AO.ToString(), index, index);
            typeNode.Name = eBACnetObjectTypes.AO.ToString();
            _categories.Add(typeNode);

            index = _clientProfile.ImageList.Images.IndexOfKey(eBACnetObjectTypes.AV.ToString());
            typeNode = new TreeNode(eBACnetObjectTypes.AV.ToString(), index, index);
            typeNode.Name = eBACnetObjectTypes.AV.ToString();
            _categories.Add(typeNode);

            index = _clientProfile.ImageList.Images.IndexOfKey(eBACnetObjectTypes.BI.ToString());
            typeNode = new TreeNode(eBACnetObjectTypes.BI.ToString(), index, index);
            typeNode.Name = eBACnetObjectTypes.BI.ToString();
            _categories.Add(typeNode);

            index = _clientProfile.ImageList.Images.IndexOfKey(eBACnetObjectTypes.BO.ToString());
            typeNode = new TreeNode(eBACnetObjectTypes.BO.ToString(), index, index);
            typeNode.Name = eBACnetObjectTypes.BO.ToString();
            _categories.Add(typeNode);

            index = _clientProfile.ImageList.Images.IndexOfKey(eBACnetObjectTypes.BV.ToString());
            typeNode = new TreeNode(eBACnetObjectTypes.BV.ToString(), index, index);
            typeNode.Name = eBACnetObjectTypes.BV.ToString();
            _categories.Add(typeNode);

            index = _clientProfile.ImageList.Images.IndexOfKey(eBACnetObjectTypes.MSV.ToString());
            typeNode = new TreeNode(eBACnetObjectTypes.MSV.ToString(), index, index);
            typeNode.Name = eBACnetObjectTypes.MSV.ToString();
            _categories.Add(typeNode);
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Rebuilds the bound rows in the same way as Reinitialize.
        /// </summary>
        private void P2PManager_Update(object sender, EventArgs e)
        {
            _Update();
        }

        /// <summary>
        /// Only object leaves are BindableTreeNode; double-clicking the device or a category node
        /// adds nothing.
        /// </summary>
        private void _clientProfile_DoubleClick(object sender, EventArgs e)
        {
            BindableTreeNode node = _clientProfile.SelectedNode as BindableTreeNode;

            if (node != null)
            {
                CreateNewBindingRow(node);
            }
        }

        /// <summary>
        /// Return on a selected object leaf takes the same path as a double-click.
        /// </summary>
        private void _clientProfile_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                BindableTreeNode node = _clientProfile.SelectedNode as BindableTreeNode;
                if (node != null)
                {
                    CreateNewBindingRow(node);
                }
            }
        }

        /// <summary>
        /// Fires on any key-up, so moving through the tree with the arrow keys keeps the details
        /// view on the selected object.
        /// </summary>
        private void _clientProfile_KeyUp(object sender, KeyEventArgs e)
        {
            BindableTreeNode node = _clientProfile.SelectedNode as BindableTreeNode;
            if (node != null)
            {
                if (SelectedObject != null )
                {
                    SelectedObject(new SelectedObjectEventArgs(node.ObjectInfo));
                }
            }
        }

        /// <summary>
        /// Hit-tests the pointer position instead of reading SelectedNode. A click on an object
        /// reports it, and a right-click also opens the binding context menu for that node. A click
        /// on blank space, the device or a category clears the details and the tree selection.
        /// </summary>
        private void _clientProfile_MouseUp(object sender, MouseEventArgs e)
        {
            BindableTreeNode node = _clientProfile.GetNodeAt(e.X, e.Y) as BindableTreeNode;

            if (node != null)
            {
                if (SelectedObject != null)
                {
                    SelectedObject(new SelectedObjectEventArgs(node.ObjectInfo));
                }

                if (e.Button == MouseButtons.Right)
                {
                    BindingContextMenu bindingContextMenu = new BindingContextMenu(this, node);
                    bindingContextMenu.Show();
                }
            }
            else
            {
                if (ClearDetails != null)
                {
                    ClearDetails();
                }

                _clientProfile.SelectedNode = null;

            }
        }


        /// <summary>
        /// Makes the grid rethrow data errors instead of swallowing them.
        /// </summary>
        private void _bindingGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            e.ThrowException = true;
        }

        /// <summary>
        /// Header clicks come with row index -1 and are ignored. Only cells in writable columns,
        /// mode and priority, start editing, and BeginEdit(true) selects the cell's current
        /// content.
        /// </summary>
        private void _bindingGrid_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        { 
            if (e.RowIndex != -1)
            {
                DataGridViewCell dgvc = _bindingGrid.Rows[e.RowIndex].Cells[e.ColumnIndex];

                if (!dgvc.IsInEditMode)
                {
                    ObjectBindingRow selectedRow = _bindingGrid.Rows[e.RowIndex] as ObjectBindingRow;
                    if (selectedRow != null && !dgvc.ReadOnly)
                    {
                        _bindingGrid.CurrentCell = selectedRow.Cells[e.ColumnIndex];
                        _bindingGrid.BeginEdit(true);
                    }
                }
            }
        }

        /// <summary>
        /// The first step reports the row's binding for a click in any column. The second step
        /// handles only columns 0 to 2 and makes the clicked row the _selectedRow.
        /// </summary>
        private void _bindingGrid_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // binding selection
            if (e.RowIndex >= 0)
            {
                ObjectBindingRow row = _bindingGrid.Rows[e.RowIndex] as ObjectBindingRow;
                if (row != null && SelectedBinding != null)
                {
                    SelectedBinding(row.Binding);
                }
            }

            BACnetResourcesManager rm = BACnetResourcesManager.Instance();
            

            if (e.RowIndex >= 0 && e.ColumnIndex < 3)
            {
		        _selectedRow = _bindingGrid.Rows[e.RowIndex] as ObjectBindingRow;

                if (_selectedRow != null)
                {
                    // Null for column 0, which holds a text cell.
                    DGVButtonCell buttoncell = _bindingGrid.Rows[e.RowIndex].Cells[e.ColumnIndex] as DGVButtonCell;
                    switch (e.ColumnIndex)
                    {
                        // client data
                        case 0:
                            
                            if (SelectedObject != null)
                            {
                                SelectedObject(new SelectedObjectEventArgs(_selectedRow.ClientObject));
                            }
                            break;

                        // server device
                        case 1:
                            // The host is asked for a device only when the cell reports IsClicked;
                            // a plain click elsewhere in the cell does nothing here.
                            if (buttoncell != null && buttoncell.IsClicked)
                            {
                                if (ServerDeviceRequest != null)
                                {
                                    ServerDeviceRequest(this, new AutoBindEventArgs(false));
                                }                                    
                            }
                            break;

                        // server data
                        case 2:

                            // Without a server controller there are no candidates to offer, so the
                            // button does nothing.
                            if (_selectedRow.ServerController != null && buttoncell != null && buttoncell.IsClicked)
                            {
                                // find possible binding objects
                                bool check = false;
                                foreach (IP2PObjectInfo objInfo in _selectedRow.ServerController.Objects)
                                {
                                    // The OR over every server object means a single bindable
                                    // object is enough. For example, three objects of which only
                                    // the second is bindable still give true.
                                    check |= Validator.IsBindable(_selectedRow.ClientObject, objInfo, _selectedRow.Direction);
                                }

                                // possible objects found
                                if (check)
                                {
                                    FrmSelectServerObject frmObj = new FrmSelectServerObject(_selectedRow, _imgList, true);
                                    // The subscription lets the dialog's current choice reach the
                                    // details view while the dialog is open.
                                    frmObj.SelectedObject += new SelectedObjectHandler(frmObj_SelectedObject);

                                    frmObj.StartPosition = FormStartPosition.CenterScreen;
                                    if (frmObj.ShowDialog() == DialogResult.OK)
                                    {
                                        // Picking the object the row already uses changes nothing;
                                        // break leaves the switch.
                                        if (_selectedRow.ServerObject != null && _selectedRow.ServerObject.Equals(frmObj.ServerObject))
                                        {
                                            break;
                                        }

                                        if (frmObj.ServerObject != null)
                                        {
                                            // same binding already in the grid
                                            foreach (DataGridViewRow dgvr in _bindingGrid.Rows)
                                            {
                                                ObjectBindingRow existingRow = dgvr as ObjectBindingRow;
                                                if (existingRow != null && existingRow.ServerObject != null && existingRow.ClientObject.Equals(_selectedRow.ClientObject) && existingRow.ServerObject.Equals(frmObj.ServerObject))
                                                {
                                                    string existingMessage = rm.GetTextFromKey(eLocalization.KEY_ALREADY_EXISTING_BINDING);
                                                    string existingError = rm.GetTextFromKey(eLocalization.KEY_ERROR);
                                                    MessageBox.Show(existingMessage, existingError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                                    return;
                                                }
                                            }

                                            // The old binding is taken out of P2PManager before
                                            // the new one is added; it is put back further down if
                                            // adding the new one fails, so the row and P2PManager
                                            // still agree.
                                            if (_selectedRow.Binding != null)
                                            {
                                                _serviceManager.P2PManager.RemoveBinding(_selectedRow.Binding);
                                            }

                                            // The priority comes from the text of column 4 and the
                                            // direction from the row.
                                            IP2PBinding newBinding = _serviceManager.P2PManager.CreateBinding(_selectedRow.ClientObject, frmObj.ServerObject, int.Parse(_selectedRow.Cells[4].Value.ToString()), _selectedRow.Direction);

                                            if (_AddBinding(newBinding))
                                            {
                                                _selectedRow.Binding = newBinding;
                                                _selectedRow.ServerObject = frmObj.ServerObject;
                                                _bindingGrid.ClearSelection();
                                            }
                                            else if (_selectedRow.Binding != null)
                                            {
                                                _serviceManager.P2PManager.AddBinding(_selectedRow.Binding);
                                            }
                                        }
                                    }
                                    frmObj.SelectedObject -= new SelectedObjectHandler(frmObj_SelectedObject);
                                }
                                else
                                {
                                    string message = rm.GetTextFromKey(eLocalization.KEY_BINDABLE_PROFILE);
                                    string error = rm.GetTextFromKey(eLocalization.KEY_WARNING);
                                    MessageBox.Show(message, error, MessageBoxButtons.OK, MessageBoxIcon.Warning);                               
                                }
                            }
                            break;

                        default:
                            break;
                    }
                }
            }            
        }

        /// <summary>
        /// Passes the dialog's selection on to this manager's own subscribers.
        /// </summary>
        private void frmObj_SelectedObject(SelectedObjectEventArgs selectedObjectEventArgs)
        {
            if (SelectedObject != null)
            {
                SelectedObject(selectedObjectEventArgs);
            }
        }

        /// <summary>
        /// For mode, the cell value is parsed by name into eP2PDirection and sent to P2PManager; a
        /// false result is reported as a wrong number of states. For priority, the value is clamped
        /// to the range 1 to 16 before use. Rows without a binding only keep the cell value. Any
        /// exception, such as an empty cell, a non-numeric priority or an unknown mode name, skips
        /// the rest and CheckValidity. The finally block then ends any edit still open and clears
        /// the selection.
        /// </summary>
        private void _bindingGrid_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            ObjectBindingRow currentRow = null;
            DataGridViewCell dgvc = null;
            
            try
            {
                currentRow = _bindingGrid.Rows[e.RowIndex] as ObjectBindingRow;
                dgvc = currentRow.Cells[e.ColumnIndex];

                string value = dgvc.Value.ToString();

                switch (e.ColumnIndex)
                {
                    // p2p direction has changed
                    case 3:
                        dgvc.Value = value;

                        if (currentRow.Binding != null)
                        {
                            eP2PDirection direction = (eP2PDirection)Enum.Parse(typeof(eP2PDirection), value);
                            bool result = _serviceManager.P2PManager.SetP2PDirection(currentRow.Binding, direction);
                            if (!result)
                            {
                                BACnetResourcesManager rm = BACnetResourcesManager.Instance();
                                string message = rm.GetTextFromKey(eLocalization.KEY_BINDING_WRONG_NUMBER_OF_STATES);
                                string error = rm.GetTextFromKey(eLocalization.KEY_ERROR);
                                MessageBox.Show(message, error, MessageBoxButtons.OK, MessageBoxIcon.Error);         
                            }
                        }
                        break;

                    case 4:
                        
                        // Example: "25" becomes "16", "0" and "-3" become "1", and "7" stays as it
                        // is.
                        if (int.Parse(value) > 16)
                        {
                            value = "16";
                        }
                        else if (int.Parse(value) < 1)
                        {
                            value = "1";
                        }

                        dgvc.Value = value;

                        if (currentRow.Binding != null)
                        {
                            int p = int.Parse(value);
                            _serviceManager.P2PManager.SetPriority(currentRow.Binding, p);
                        }

                        break;

                    default:
                        break;
                }

                currentRow.CheckValidity(currentRow.Binding);
            }
            catch
            {
                ;   // non mi interessa se gli utenti mi immettono cose a caso
            }
            finally
            {
                if (dgvc.IsInEditMode)
                {
                    _bindingGrid.EndEdit();
                }

                _DeselectGrid();
            }
        }

        /// <summary>
        /// The first branch removes each selected row's binding from P2PManager; the rows
        /// themselves are not removed from the grid here. Ctrl+A selects every ObjectBindingRow.
        /// </summary>
        private void _bindingGrid_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyValue == 46)
            {
                foreach (DataGridViewRow dgvr in _bindingGrid.SelectedRows)
                {
                    ObjectBindingRow row = dgvr as ObjectBindingRow;
                    if (row != null)
                    {
                        _serviceManager.P2PManager.RemoveBinding(row.Binding);
                    }
                }

            }
            else if (e.Control && e.KeyCode == Keys.A)
            {
                foreach (DataGridViewRow dgvr in _bindingGrid.Rows)
                {
                    ObjectBindingRow row = dgvr as ObjectBindingRow;
                    if (row != null)
                    {
                        row.Selected = true;
                    }
                }
            }
        }

        /// <summary>
        /// Any key-up in the grid clears the details view.
        /// </summary>
        private void _bindingGrid_KeyUp(object sender, KeyEventArgs e)
        {
            if (ClearDetails != null )
            {
                ClearDetails();
            }
        }

        /// <summary>
        /// A right-click opens the context menu for the selected rows only when at least one row is
        /// selected.
        /// </summary>
        private void _bindingGrid_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right && _bindingGrid.SelectedRows.Count != 0)
            {
                BindingContextMenu bindingContextMenu = new BindingContextMenu(this, _bindingGrid.SelectedRows);
                bindingContextMenu.Show();
            }
        }

        private void _bindingGrid_LostFocus(object sender, EventArgs e)
        {
            if (ClearDetails != null)
            {
                ClearDetails();
            }
        }

        #endregion

        /// <summary>
        /// Unselects every selected row and resets every back colour, which undoes HighlightInfo.
        /// </summary>
        private void _DeselectGrid()
        { 
            foreach (DataGridViewRow dgvrw in _bindingGrid.SelectedRows)
            {
                dgvrw.Selected = false;
            }
            _DehighlightGrid();
        }
        /// <summary>
        /// Sets every row to white, including rows that were never highlighted.
        /// </summary>
        private void _DehighlightGrid()
        {
            foreach (DataGridViewRow dgvrw in _bindingGrid.Rows)
            {
                dgvrw.DefaultCellStyle.BackColor = Color.White;
            }
        }
    }
}
