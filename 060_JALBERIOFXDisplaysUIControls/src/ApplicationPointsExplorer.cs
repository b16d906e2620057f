/*
 * Shows the points of a display application as a tree in a WinForms user control, either grouped
 * under one root into volatile-input, permanent-input and output sections (application view) or by
 * device with one branch per device (device view). SetContent must be called first: it stores the
 * application, builds a node factory set to the work mode and type filter, marks the control
 * initialized and fills the tree. While filling, the control records in ContainsItems and
 * ListedNodeFlag which kinds of nodes were listed. Selecting a node (single select) or checking
 * one (multi-select) raises PreviewUserCommand and UserCommand with arguments built by the
 * factory. In multi-select mode, checked leaf item nodes are read back through HasSelectedPoints
 * and GetApplicationItems.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Displays;
using JALBERIO.FX.Displays.UI.Controls.TreeNodes;
using JALBERIO.Common.Application.Display;


namespace JALBERIO.FX.Displays.UI.Controls
{
    public partial class ApplicationPointsExplorer : UserControl, IApplicationPointsExplorer
    {
        #region Public Events

        /// <summary>
        /// Raised only for InvokeMode.Default, before UserCommand; UserCommand then fires only if
        /// CanExecute is true once this returns, so a handler can veto a selection by clearing it.
        /// </summary>
        [Category("Custom")]
        public event EventHandler<ApplicationItemEventArgs> PreviewUserCommand;

        /// <summary>
        /// In NoPreview mode, used for checkbox changes, CanExecute is forced to true first, so a
        /// subscribed handler always receives the command.
        /// </summary>
        [Category("Custom")]
        public event EventHandler<ApplicationItemEventArgs> UserCommand;

        [Category("Custom")]
        public event EventHandler<MoveCommandEventArgs> PreviewMoveCommand;

        [Category("Custom")]
        public event EventHandler<MoveCommandEventArgs> MoveCommand;

        #endregion


        #region Properties

        /// <summary>
        /// Explicit IEditor members forward to the control's own Visible and Enabled, so callers
        /// using the interface see the same state as the designer.
        /// </summary>
        bool IEditor.Visible
        {
            get { return Visible; }
            set { Visible = value; }
        }

        bool IEditor.Enabled
        {
            get { return Enabled; }
            set { Enabled = value; }
        }

        #endregion


        #region Fields

        #endregion


        #region Methods


        #region Construction, Destruction

        public ApplicationPointsExplorer()
        {
            InitializeComponent();
        }

        #endregion



        private WorkMode mWorkMode = WorkMode.FoldersAndPages;
        private PointView mPointView = PointView.Application;
        private IDisplayApplication mApplication;
        /// <summary>
        /// Set by the multi-select SetContent overload; it turns tree checkboxes on and routes
        /// commands through AfterCheck instead of AfterSelect.
        /// </summary>
        bool mMultiSelect = false;
        /// <summary>
        /// Set by SetContent; HasSelectedPoints and GetApplicationItems read tvMain.Nodes[0] only
        /// when it is true.
        /// </summary>
        bool mIsInitialized = false;
        /// <summary>
        /// True when the last fill put at least one child into any section node.
        /// </summary>
        bool _containsItems;
        bool _isGeneratedFromMaster;
        private bool mLoadOnlyEditablePoints = false;


        #region Members dependent on property values

        /// <summary>
        /// Bit set of NodeCategories OR-ed in while the tree is filled; cleared by SetContent and
        /// Reset, so it describes only the latest content.
        /// </summary>
        NodeCategories _listedNodeFlag = NodeCategories.None;

        /// <summary>
        /// Replaced on each SetContent call; it decides which items are accepted (CanAdd) and
        /// builds every item node and event argument.
        /// </summary>
        TreeNodes.ApplicationItemNodeFactory m_NodeFactory = null;

        #endregion


        #region Property Accessors


        public bool ContainsItems
        {
            get { return _containsItems; }
        }


        /// <summary>
        /// Always throws NotSupportedException; callers must pass work mode, view and type filter
        /// through the other overloads.
        /// </summary>
        public void SetContent(IDisplayApplication content)
        {
            throw new NotSupportedException("Please use other overload...");
        }


        /// <summary>
        /// The flag is cleared and the factory configured before filling, because the fill methods
        /// OR categories into the flag and ask the factory for each node. mIsInitialized is set
        /// before the fill so that selection queries work as soon as the tree exists.
        /// </summary>
        public void SetContent(IDisplayApplication content, WorkMode workMode, PointView pointView,
            IType typeFilter)
        {
            _listedNodeFlag = NodeCategories.None;

            mApplication = content;
            _isGeneratedFromMaster = content.ControlApplication.IsGeneratedFromMaster;
            m_NodeFactory = new TreeNodes.ApplicationItemNodeFactory(_isGeneratedFromMaster, mApplication);

            mWorkMode = workMode;
            mLoadOnlyEditablePoints = (workMode == WorkMode.ButtonAssociation);
            mPointView = pointView;
            m_NodeFactory.WorkMode = workMode;
            m_NodeFactory.SetFilter(typeFilter);

            mIsInitialized = true;

            if (pointView == PointView.Application)
                FillTreeApplicationView();
            else
                FillTreeDeviceView();
        }

        /// <summary>
        /// The tree is filled before mMultiSelect and CheckBoxes change; calling the four-argument
        /// overload instead leaves both at their values from the previous call.
        /// </summary>
        public void SetContent(IDisplayApplication content, WorkMode workMode, PointView pointView,
            IType typeFilter, bool multiSelect)
        {
            SetContent(content, workMode, pointView, typeFilter);
            mMultiSelect = multiSelect;
            tvMain.CheckBoxes = multiSelect;
        }


        public void UpdateContents()
        {
            throw new Exception("UpdateContents not implemented.");
        }


        /// <summary>
        /// Does nothing; the tree is not changed for the given item.
        /// </summary>
        public void UpdateSelectedItem(object item)
        {            
        }

        public bool IsMultiselect
        {
            get { return mMultiSelect; }
        }

        /// <summary>
        /// Walks the descendants of the first root node and returns true at the first checked leaf
        /// item node; before SetContent it returns false without touching the tree.
        /// </summary>
        public bool HasSelectedPoints
        {
            get 
            {
                if (mIsInitialized)
                    return SearchCheckedPointNodes(tvMain.Nodes[0]);
                else
                    return false;
            }
        }


        /// <summary>
        /// Retrieves the checked nodes of the tree.
        /// </summary>
        /// <returns>List of applicationitems of the checked nodes.</returns>
        public List<IApplicationItem> GetApplicationItems()
        {
            // Items are added in depth-first tree order; before SetContent the list is returned
            // empty.
            List<IApplicationItem> applicationItems = new List<IApplicationItem>();

            if (mIsInitialized)
                GetApplicationItemsInternal(applicationItems, tvMain.Nodes[0]);

            return applicationItems;
        }

        public NodeCategories ListedNodeFlag
        {
            get { return _listedNodeFlag; }
        }


        #endregion




        /// <summary>
        /// Rebuilds the application view: a root node from the factory, then the three sections in
        /// the order volatile inputs, permanent inputs, outputs. Outputs from both volatile and
        /// permanent lists go into the one outputs section. A section is attached only if it
        /// received children; for example, with one permanent input and one volatile output, the
        /// root gets the permanent-inputs section and then the outputs section, and the
        /// volatile-inputs section is dropped.
        /// </summary>
        private void FillTreeApplicationView()
        {
            // reset flag
            _containsItems = false;

            tvMain.BeginUpdate();
            tvMain.Nodes.Clear();

            if (mApplication == null)
            {
                return;
            }

            TreeNode rootNode = m_NodeFactory.CreateTreeNode(mApplication);
            rootNode.Text = "Control application";
            tvMain.Nodes.Add(rootNode);

            TreeNode volatileInputsNode = new ApplicationItemSectionNode(ApplicationItemGroup.VolatileInputs);
            TreeNode permanentInputsNode = new ApplicationItemSectionNode(ApplicationItemGroup.PermanentInputs);
            TreeNode outputsNode = new ApplicationItemSectionNode(ApplicationItemGroup.Outputs);

            AddVolatileItems<IApplicationItem>(volatileInputsNode, outputsNode, ControlApplication.VolatileItems);
            AddPermanentItems<IApplicationItem>(permanentInputsNode, outputsNode, ControlApplication.PermanentItems);

            if (volatileInputsNode.Nodes.Count > 0)
            {
                _containsItems = true;
                _listedNodeFlag |= NodeCategories.VolatileApplicationItem;

                rootNode.Nodes.Add(volatileInputsNode);
            }

            if (permanentInputsNode.Nodes.Count > 0)
            {
                _containsItems = true;
                _listedNodeFlag |= NodeCategories.PermanentApplicationItem;

                rootNode.Nodes.Add(permanentInputsNode);
            }


            if (outputsNode.Nodes.Count > 0)
            {
                _containsItems = true;
                _listedNodeFlag |= NodeCategories.VolatileApplicationItem;

                rootNode.Nodes.Add(outputsNode);
            }

            rootNode.EnsureVisible();
			
			// EndUpdate follows all node changes so the rebuilt tree is repainted once; expanding
			// afterwards shows every section open.
			tvMain.EndUpdate();

			tvMain.ExpandAll();
        }

        /// <summary>
        /// The foreach casts every element to IApplicationItem, so T must be a type whose elements
        /// implement it. Items refused by the factory are skipped; an enum-typed item marks
        /// LogicItems even when its direction is neither input nor output. Inputs go to the
        /// permanent section, outputs to the shared outputs section, and other directions add no
        /// node. An explicit IDeviceCP input also marks FictiousPermanentDeviceItem.
        /// </summary>
        private void AddPermanentItems<T>(TreeNode permanentInputsNode, TreeNode outputsNode, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<T> permanentItems)
        {
            if (permanentItems.Count > 0)
            {
                foreach (IApplicationItem i in permanentItems)
                {
                    if (m_NodeFactory.CanAdd(i))
                    {
                        if (i.Type is IEnumType)
                            _listedNodeFlag |= NodeCategories.LogicItems;

                        // do not show output of an object here (even permanent input may have a permanent output)
                        if (i.Direction == eDirection.Input)
                        {
                            if (i is IDeviceCP && ((IDeviceCP)i).IsExplicit)
                            {
                                // if there are some non-device based permanent explicit points
                                _listedNodeFlag |= NodeCategories.FictiousPermanentDeviceItem;
                            }

                            TreeNode newNode = m_NodeFactory.CreateTreeNode(i);
                            permanentInputsNode.Nodes.Add(newNode);
                        }

                        if (i.Direction == eDirection.Output)
                        {
                            TreeNode newNode = m_NodeFactory.CreateTreeNode(i);
                            outputsNode.Nodes.Add(newNode);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same routing as AddPermanentItems for volatile items: inputs to the volatile section,
        /// outputs to the shared outputs section, other directions dropped, enum types marking
        /// LogicItems.
        /// </summary>
        private void AddVolatileItems<T>(TreeNode volatileInputsNode, TreeNode outputsNode, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<T> volatileItems)
        {
            if (volatileItems.Count > 0)
            {
                foreach (IApplicationItem i in volatileItems)
                {
                    if (m_NodeFactory.CanAdd(i))
                    {
                        if (i.Type is IEnumType)
                            _listedNodeFlag |= NodeCategories.LogicItems;

                        if (i.Direction == eDirection.Input)
                        {
                            TreeNode newNode = m_NodeFactory.CreateTreeNode(i);
                            volatileInputsNode.Nodes.Add(newNode);
                        }

                        if (i.Direction == eDirection.Output)
                        {
                            TreeNode newNode = m_NodeFactory.CreateTreeNode(i);
                            outputsNode.Nodes.Add(newNode);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Only object items with output direction get a node; each is built from the item together
        /// with the name the control application returns from GetAssemblyName for it.
        /// </summary>
        private void AddObjectOutputsItems(TreeNode objectOutputsNode, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IObjectItem> objectItems)
        {
            if (objectItems.Count > 0)
            {
                foreach (IObjectItem ob in objectItems)
                {
                    if (m_NodeFactory.CanAdd(ob))
                    {
                        if (ob.Type is IEnumType)
                            _listedNodeFlag |= NodeCategories.LogicItems;

                        if (ob.Direction == eDirection.Output)
                        {
                            string refname = mApplication.ControlApplication.GetAssemblyName(ob);
                            TreeNode newNode = m_NodeFactory.CreateTreeNode(refname, ob);
                            objectOutputsNode.Nodes.Add(newNode);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the device view: under the root, one branch per device application, in the
        /// order ControlApplication lists them. A device whose sections all end up empty returns
        /// null from AddDeviceItems and gets no branch.
        /// </summary>
        private void FillTreeDeviceView()
        {
            // reset flag
            _containsItems = false;

            tvMain.BeginUpdate();
			
            tvMain.Nodes.Clear();

            if (mApplication == null)
            {
                return;
            }

            TreeNode rootNode = m_NodeFactory.CreateTreeNode(mApplication);
            rootNode.Text = "Control application";
            tvMain.Nodes.Add(rootNode);

            foreach(IDisplayDeviceApplication deviceApplication in ControlApplication.DeviceApplications)
            {
                TreeNode deviceNode = AddDeviceItems(deviceApplication);
                if (deviceNode != null)
                    rootNode.Nodes.Add(deviceNode);
            }

            // ensure visible root 
            rootNode.EnsureVisible();

            tvMain.EndUpdate();
            tvMain.ExpandAll();
        }

        /// <summary>
        /// Builds four candidate sections for one device; each non-empty one is attached in the
        /// order volatile, permanent, outputs, object outputs. The first three set DeviceItem in
        /// the flag, object outputs set ObjectOutput.
        /// </summary>
        private TreeNode AddDeviceItems(IDisplayDeviceApplication deviceApplication)
        {
            TreeNode deviceNode = new ApplicationItemSectionNode(ApplicationItemGroup.Device, deviceApplication.Device.Name);

            TreeNode volatileInputsNode = new ApplicationItemSectionNode(ApplicationItemGroup.VolatileInputs);
            TreeNode permanentInputsNode = new ApplicationItemSectionNode(ApplicationItemGroup.PermanentInputs);
            TreeNode outputsNode = new ApplicationItemSectionNode(ApplicationItemGroup.Outputs);
            TreeNode objectOutputsNode = new ApplicationItemSectionNode(ApplicationItemGroup.ObjectOutputs);

            AddVolatileItems<IDeviceItem>(volatileInputsNode, outputsNode, deviceApplication.VolatileItems);
            AddPermanentItems<IDeviceItem>(permanentInputsNode, outputsNode, deviceApplication.PermanentItems);
            AddObjectOutputsItems(objectOutputsNode, deviceApplication.ObjectItems);

            if (volatileInputsNode.Nodes.Count > 0)
            {
                _containsItems = true;
                _listedNodeFlag |= NodeCategories.DeviceItem;

                deviceNode.Nodes.Add(volatileInputsNode);
            }

            if (permanentInputsNode.Nodes.Count > 0)
            {
                _containsItems = true;
                _listedNodeFlag |= NodeCategories.DeviceItem;

                deviceNode.Nodes.Add(permanentInputsNode);
            }

            if (outputsNode.Nodes.Count > 0)
            {
                _containsItems = true;
                _listedNodeFlag |= NodeCategories.DeviceItem;

                deviceNode.Nodes.Add(outputsNode);
            }

            if (objectOutputsNode.Nodes.Count > 0)
            {
                _containsItems = true;
                _listedNodeFlag |= NodeCategories.ObjectOutput;

                deviceNode.Nodes.Add(objectOutputsNode);
            }

            // Null tells FillTreeDeviceView to skip this device.
            return (deviceNode.Nodes.Count == 0) ? null : deviceNode;
        }


        /// <summary>
        /// Dereferences mApplication, so it throws a NullReferenceException until SetContent has
        /// stored an application.
        /// </summary>
        private IDisplayControlApplication ControlApplication
        {
            get { return mApplication.ControlApplication; }
        }



        /// <summary>
        /// In multi-select mode a change of the highlighted node raises no command; only checkbox
        /// changes do, through tvMain_AfterCheck.
        /// </summary>
        private void tvMain_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (!mMultiSelect)
                InvokeCommand(CommandType.Select, InvokeMode.Default);
        }


        /// <summary>
        /// Select is the only handled command type; any other type that passes the veto reaches the
        /// ArgumentException. A vetoed command of any type returns quietly.
        /// </summary>
        private void InvokeCommand(CommandType commandType, InvokeMode mode)
        {
            ApplicationItemEventArgs eventArg = RaiseEvent(commandType, tvMain.SelectedNode, mode);
            if (!eventArg.CanExecute)
                return;

            switch (commandType)
            {
                case CommandType.Select:
                {
                    return;
                }
            }

            throw new ArgumentException("CommandType not supported: " + commandType.ToString());
        }


        /// <summary>
        /// The factory builds the argument for the node; view and multi-select state are copied
        /// onto it so handlers can tell how the selection was made. PreviewUserCommand is skipped
        /// in NoPreview mode.
        /// </summary>
        private ApplicationItemEventArgs RaiseEvent(CommandType commandType, TreeNode node, InvokeMode mode)
        {
            ApplicationItemEventArgs eventArg = m_NodeFactory.CreateEventArgument(commandType, node);
            eventArg.View = mPointView;
            eventArg.IsMultiSelect = mMultiSelect;

            if (PreviewUserCommand != null && mode == InvokeMode.Default)
                PreviewUserCommand(this, eventArg);

            if (mode == InvokeMode.NoPreview)
                eventArg.CanExecute = true;

            if (eventArg.CanExecute && UserCommand != null)
            {
                try
                {
                    UserCommand(this, eventArg);
                }
                finally
                {

                }
            }

            return eventArg;
        }


        /// <summary>
        /// Item nodes are painted by hand: the text in black, then a space and the point type in
        /// gray right after it. For example, with bounds starting at x = 20 and text measuring 60
        /// pixels, the text is drawn at x = 18 and the type at x = 78. Other nodes use default
        /// drawing.
        /// </summary>
        private void tvMain_DrawNode(object sender, DrawTreeNodeEventArgs e)
        {
            if (e.Node is ApplicationItemNode)
            {
                ApplicationItemNode node = e.Node as ApplicationItemNode;
                SizeF frag = e.Graphics.MeasureString(node.Text, tvMain.Font);
                e.Graphics.DrawString(node.Text, tvMain.Font, Brushes.Black, e.Bounds.Left - 2, e.Bounds.Top);
                e.Graphics.DrawString(" " + node.PointType, tvMain.Font, SystemBrushes.GrayText, e.Bounds.Left + frag.Width - 2, e.Bounds.Top);
            }
            else
                e.DrawDefault = true;
        }


        /// <summary>
        /// Descendants are checked or unchecked first, so the Select command raised afterwards sees
        /// the whole branch in its new state.
        /// </summary>
        private void tvMain_AfterCheck(object sender, TreeViewEventArgs e)
        {
            CheckAllNodes(e.Node, e.Node.Checked);
            InvokeCommand(CommandType.Select, InvokeMode.NoPreview);
        }
        
        /// <summary>
		/// Check all subnodes of the selected node.
		/// </summary>
		private void CheckAllNodes(TreeNode treeNode, bool check)
		{
            // Depth-first walk giving every descendant the same checked state as the clicked node.
            foreach (TreeNode node in treeNode.Nodes)
            {
                node.Checked = check;
                if (node.Nodes.Count > 0)
                {
                    CheckAllNodes(node, check);
                }
            }
        }

        /// <summary>
        /// Performs a recursive seach in the tree for the checked final nodes.
        /// </summary>
        /// <param name="treeNode">Starting node of the search.</param>
        private bool SearchCheckedPointNodes(TreeNode treeNode)
        {
			// Stops at the first checked leaf item node; a checked node that still has children
			// does not count, but its children are searched.
			foreach (TreeNode node in treeNode.Nodes)
			{
                if (node is ApplicationItemNode && node.Nodes.Count == 0 && node.Checked)
                    return true;

                bool r = SearchCheckedPointNodes(node);
                if (r == true)
                {
                    return true;
                }
            }
			return false;
		}

        /// <summary>
        /// Creates the list of checked applicationItems.
        /// </summary>
        /// <param name="treeNode">Starting point of the search.</param>
        public void GetApplicationItemsInternal(List<IApplicationItem> items, TreeNode treeNode)
        {
			// A checked leaf item node adds its associated item; every other node, checked or not,
			// is searched recursively, so checked items at any depth are collected.
			foreach (TreeNode node in treeNode.Nodes)
			{
				if (node is ApplicationItemNode && node.Nodes.Count == 0 && node.Checked)
				{
                    ApplicationItemNode pointNode = node as ApplicationItemNode;
                    IApplicationItem applicationItem = pointNode.AssociatedItem;
                    items.Add(applicationItem);
				}
				else
				{
					GetApplicationItemsInternal(items, node);
				}
			}
		}


        /// <summary>
        /// Unchecks every node at all levels; the highlighted node stays as it is.
        /// </summary>
        public void ClearSelection()
        {
            _uncheckNodes(tvMain.Nodes);
        }

        private void _uncheckNodes(TreeNodeCollection nodes)
        {
            foreach (TreeNode node in nodes)
            {
                node.Checked = false;
                _uncheckNodes(node.Nodes);
            }
        }


        /// <summary>
        /// Clears only the category flag; the tree and the stored application are left unchanged.
        /// </summary>
        internal void Reset()
        {
            _listedNodeFlag = NodeCategories.None;
        }

        /// <summary>
        /// Colors red the first node, in depth-first order, whose key equals highLightKey; earlier
        /// highlights are not cleared.
        /// </summary>
        internal void HighLight(string highLightKey)
        {
            _ScanNodes(highLightKey, tvMain.Nodes);
        }
        private bool _ScanNodes(string highLightKey, TreeNodeCollection treeNodeCollection)
        {
            bool found = false;
            string key;
            ApplicationItemNode item;

            foreach (TreeNode node in treeNodeCollection)
            {
                item = node as ApplicationItemNode;

                // Nodes that are not item nodes compare with "-", so passing "-" as the key
                // highlights the first such node.
                key = "-";

                if (item != null)
                {
                    // Network items are matched by PointKey, all other items by Key.
                    if (item.AssociatedItem is INetworkItem)
                        key = (item.AssociatedItem as INetworkItem).PointKey;
                    else
                        key = item.AssociatedItem.Key;

                }

                if (key == highLightKey)
                {
                    // found
                    node.ForeColor = Color.Red;
                    return true;
                }

                if ((node.Nodes != null) && (node.Nodes.Count > 0))
                {
                    found = _ScanNodes(highLightKey, node.Nodes);
                    if (found)
                        return true;
                }
            }
              
            return false;
        }

        internal void ExpandAll()
        {
            tvMain.ExpandAll();
        }




        #region Initialization

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        #endregion


        #endregion
    }
}
