using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.FX.Displays.UI.Controls.TreeNodes;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public partial class EnablingConditionsExplorer : UserControl, IEnablingConditionsExplorer, ITreeExplorer<IDisplayApplication, EnableConditionEventArgs>, IEditor, ISupportInitialize
    {
        #region private instances

        private IDisplayApplication mApplication = null;

        private EnablingConditionNodeFactory mNodeFactory = new EnablingConditionNodeFactory();

        private TreeHelper<EnableConditionEventArgs> mHelper;

        #endregion

        #region  events

        /// <summary>
        /// Event fired before the command is actually performed. This event can be used to cancel the performation of the command.
        /// </summary>
        [Category("Custom")]
        public event EventHandler<EnableConditionEventArgs> PreviewUserCommand;

        /// <summary>
        /// Fired when a command was performed by user.
        /// </summary>
        [Category("Custom")]
        public event EventHandler<EnableConditionEventArgs> UserCommand;

        /// <summary>
        /// Event fired before the command is actually performed. This event can be used to cancel the move.
        /// </summary>
        [Category("Custom")]
        public event EventHandler<MoveCommandEventArgs> PreviewMoveCommand;

        /// <summary>
        /// Fired when a command was performed by user.
        /// </summary>
        [Category("Custom")]
        public event EventHandler<MoveCommandEventArgs> MoveCommand;

        /// <summary>
        /// Event fired when renaming of page is completely done.
        /// </summary>
        [Category("Custom")]
        public event EventHandler<EnableConditionEventArgs> ItemRenamed;

        /// <summary>
        /// Event fired before the renaming of a page actually takes place. This event can be used to cancel renaming.
        /// </summary>
        [Category("Custom")]
        public event EventHandler<EnableConditionEventArgs> ItemRenaming;

        #endregion

        #region ctor

        public EnablingConditionsExplorer()
        {
            InitializeComponent();

            ////  Wire up additional events
            tvMain.AfterLabelEdit += OnEndLabelEdit;
        }

        #endregion

        #region IEnableConditionsExplorer implementation

        /// <summary>
        /// Sets the content for this Tree Explorer.
        /// It keeps the reference to this object and wires up internal events.
        /// </summary>
        public void SetContent(IDisplayApplication content)
        {
            ////  Store the content
            mApplication = content as IDisplayApplication;

            ////  Initialize the display tools
            mHelper = new TreeHelper<EnableConditionEventArgs>(tvMain, mNodeFactory);

            ////  Now populate the tree
            FillTree();
        }

        /// <summary>
        /// Updates the content of this Tree Explorer.
        /// </summary>
        public void UpdateContents()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Updates the selected node in the tree only the Display associated with the selected node has changed
        /// (e.g. a renamed happened).
        /// </summary>
        public void UpdateSelectedItem(object item)
        {
            // Items that are not IEnableCondition are ignored. A selected node must exist when a
            // condition is passed.
            IEnableCondition d = item as IEnableCondition;
            if (d != null)
                tvMain.SelectedNode.Text = d.Name;
        }

        #endregion

        #region ISupportInitialize Members

        /// <summary>
        /// Since the designer runs inside the IDE process, .NET serialization calls this method when it is going to
        /// resurrect the control from the .Designer.cs file. Since the designer removes any calls to SetContent methods,
        /// nothing will be initialized at this point. No event handler should call this method.
        /// </summary>
        public void BeginInit()
        {
        }

        /// <summary>
        /// See comments for BeginInit
        /// </summary>
        public void EndInit()
        {
        }

        #endregion

        #region methods

        /// <summary>
        /// Fills up the tree with the tree nodes
        /// </summary>
        private void FillTree()
        {
            tvMain.BeginUpdate();

            ////  Clear the root node
            tvMain.Nodes.Clear();

            ////  We need a progra to start off with
            if (mApplication == null)
            {
                // EndUpdate is needed on this early exit too, to balance the BeginUpdate above.
                tvMain.EndUpdate();
                return;
            }

            TreeNode r;

            ////  Use factory to create the root node
            r = mNodeFactory.CreateTreeNode(mApplication);
            tvMain.Nodes.Add(r);
            // The factory's text for the root is replaced by a fixed caption.
            r.Text = "Enabling Conditions";

            ////  Define all the condition nodes
            foreach (IEnableCondition ec in mApplication.EnableConditions)
            {
                TreeNode n = mNodeFactory.CreateTreeNode(ec);
                r.Nodes.Add(n);                
            }


            tvMain.EndUpdate();
        }

        #region Event handlers

        /// <summary>
        /// Occurs when the user selects a node
        /// </summary>
        private void tvMain_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Every selection change goes through the full preview/command cycle as a Select
            // command, which performs no tree action of its own.
            InvokeCommand(CommandType.Select, InvokeMode.Default);
        }

        /// <summary>
        /// Handle mouse click on TreeNodes
        /// </summary>
        private void tvMain_MouseUp(object sender, MouseEventArgs e)
        {
            ////  Check for right click
            if (e.Button == MouseButtons.Right)
            {
                ////  Get the close to the mouse click node
                TreeViewHitTestInfo hitInfo = tvMain.HitTest(e.X, e.Y);
                // Right-clicking selects the hit node first, so the menu commands act on it
                // through SelectedNode. This also raises AfterSelect; the node may be null when
                // nothing was hit.
                tvMain.SelectedNode = hitInfo.Node;

                ////  Prepare the context menu
                bool canShow = InitializeContextMenu(hitInfo.Node);

                ////  Show context menu if at least one item is enabled
                if (!canShow)
                    return;

                ////  Get the right screen coordinates
                Point locationForMenu = tvMain.PointToScreen(e.Location);

                ////  Show context menu
                ctxMenu.Show(locationForMenu);
            }
        }

        #endregion

        #region context menu stuff

        /// <summary>
        /// Initializes the context menu.
        /// </summary>
        /// <param name="treeNode">Tree node that was hit with mouse right click</param>
        private bool InitializeContextMenu(TreeNode treeNode)
        {
            ////  Exit if not item was selected
            if (treeNode == null)
                return false;

            ////  Event preparations are possible only if user implementation exists - i.e. event hander is not null
            if (PreviewUserCommand != null)
            {
                ////  Deal with Add menu
                ////  -------------------------------------
                EnableConditionEventArgs args = mNodeFactory.CreateEventArgument(CommandType.Add, treeNode);

                ////  Call BeforeAdd event handler
                PreviewUserCommand(this, args);

                ////  Take action
                bool addVisible = args.CanExecute;
                // The same args object is reused for all three previews, so each
                // PreviewUserCommand handler must set CanExecute itself, or the previous command's
                // answer carries over.
                mnuAdd.Visible = addVisible;

                ////  Deal with Remove menu
                ////  -------------------------------------
                ////  Call BeforeRemove event handler
                args.CommandType = CommandType.Remove;
                // Only CommandType changes between the three previews; the target node and the
                // rest of the argument stay as the factory built them for Add.
                PreviewUserCommand(this, args);

                ////  Take action
                bool removeVisible = args.CanExecute;
                mnuRemove.Visible = removeVisible;

                ////  Deal with Rename menu
                ////  -------------------------------------
                ////  Call BeforeRename event handler
                args.CommandType = CommandType.Rename;
                PreviewUserCommand(this, args);

                ////  Take action
                bool renameVisible = args.CanExecute;
                mnuRename.Visible = renameVisible;
                ////  -------------------------------------

                ////  Display the separator
                mnuSeparator.Visible = addVisible && (removeVisible || renameVisible);
            }

            ////  Now check to see if atleast one item in CTXM is enabled
            foreach (ToolStripItem item in ctxMenu.Items)
            {
                // The test reads Enabled, not Visible, so an item hidden by the preview still
                // counts here.
                if (item.Enabled)
                {
                    return true;
                }
            }            
            return false;

        }

        /// <summary>
        /// Invoke tree via command type
        /// </summary>
        /// <param name="commandType">Command Type</param>
        /// <param name="mode">Mode</param>
        private void InvokeCommand(CommandType commandType, InvokeMode mode)
        {
            ////  Needed to prepare the event argument
            EnableConditionEventArgs args = RaiseEvent(commandType, tvMain.SelectedNode, mode);

            // UserCommand has already run inside RaiseEvent at this point; the action below only
            // follows when the command was allowed.
            if (!args.CanExecute)
                return;

            ////  Take action
            switch (commandType)
            {
                case CommandType.Add:
                    {
                        AddNewNode(args);                      
                        break;
                    }

                case CommandType.Remove:
                    {
                        ////  Dont raise the event with a ClientData that was already removed or never added
                        if (args.TargetCondition != null)
                        {
                            mHelper.RemoveSelectedNode();
                        }
                        break;
                    }

                case CommandType.Select:
                    {
                        break;
                    }

                case CommandType.Rename:
                    {
                        mHelper.BeginRenamingSelectedNode();
                        break;
                    }

                default:
                    {
                        throw new ArgumentException("CommandType not supported: " + commandType.ToString());
                    }
            }
        }

        /// <summary>
        /// Builds the argument for the node and raises PreviewUserCommand (Default mode only), then
        /// raises UserCommand when the command may run. Returns the argument so the caller can
        /// check CanExecute and TargetCondition.
        /// </summary>
        private EnableConditionEventArgs RaiseEvent(CommandType commandType, TreeNode node, InvokeMode mode)
        {

            ////  Needed to prepare the event argument
            EnableConditionEventArgs args = mNodeFactory.CreateEventArgument(commandType, node);

            ////  Raise PreviewUserCommand event
            if (PreviewUserCommand != null && (mode == InvokeMode.Default))
                PreviewUserCommand(this, args);

            ////  No preview was requested
            if (mode == InvokeMode.NoPreview)
                args.CanExecute = true;

            ////  Raise UserCommand event
            if (args.CanExecute && UserCommand != null)
            {
                try
                {
                    UserCommand(this, args);
                }
                finally
                {
                }
            }
            return args;            
        }

        /// <summary>
        /// Adds a tree node for the new enabling condition
        /// </summary>
        private void AddNewNode(EnableConditionEventArgs args)
        {
            // The host is expected to supply the new condition in TargetCondition during
            // UserCommand; if it stays null, no node is added.
            if (args.TargetCondition != null)
            {
                tvMain.BeginUpdate();

                TreeNode treeNode = mNodeFactory.CreateTreeNode(args.TargetCondition);
                // New nodes always go under the root, whichever node was right-clicked.
                RootNode.Nodes.Add(treeNode);

                ////  Selected node must expand and the new node should be selected
                tvMain.SelectedNode.Expand();
                // Setting SelectedNode raises AfterSelect, which in turn raises a Select command
                // for the new node.
                tvMain.SelectedNode = treeNode;

                tvMain.EndUpdate();
            }
        }

        /// <summary>
        /// Gets the tree root which represents explorer's root node
        /// </summary>
        private TreeNode RootNode
        {
            // This assumes the tree has been filled; with no application set there is no root and
            // Nodes[0] throws.
            get { return tvMain.Nodes[0]; }
        }

        #endregion

        #region handle context menu commands

        private void MenuCommandClick(object sender, EventArgs e)
        {
            ToolStripDropDownItem tsDropDownItem = sender as ToolStripDropDownItem;

            string name = tsDropDownItem.Name;

            switch (name)
            {
                case "mnuAdd":
                    {
                        // Menu commands skip the preview, because PreviewUserCommand already
                        // decided which items to show when the menu was built.
                        InvokeCommand(CommandType.Add, InvokeMode.NoPreview);
                        break;
                    }

                case "mnuRemove":
                    {
                        InvokeCommand(CommandType.Remove, InvokeMode.NoPreview);
                        break;
                    }
                case "mnuRename":
                    {
                        InvokeCommand(CommandType.Rename, InvokeMode.NoPreview);
                        break;
                    }
            }
        }

        /// <summary>
        /// Key down to handle Delete and rename, if applicable
        /// </summary>
        private void tvMain_KeyDown(object sender, KeyEventArgs e)
        {
            // Keyboard commands get no menu-time preview, so they go through PreviewUserCommand
            // (Default mode) and the host can still refuse them.
            if (e.KeyCode == Keys.Delete)
                InvokeCommand(CommandType.Remove, InvokeMode.Default);

            if (e.KeyCode == Keys.F2)
                InvokeCommand(CommandType.Rename, InvokeMode.Default);
        }

        /// <summary>
        /// Label edit for rename
        /// </summary>
        private void OnEndLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            // The rename is applied to the selected node, not to e.Node. It relies on renaming
            // having started on the selection.
            EnableConditionNode conditionNode = tvMain.SelectedNode as EnableConditionNode;

            if (conditionNode != null)
            {
                // Without an ItemRenaming subscriber, this handler does nothing after the edit
                // ends.
                if (ItemRenaming != null)
                {
                    EnableConditionEventArgs args = new EnableConditionEventArgs(CommandType.Rename, conditionNode.AssociatedItem, e.Label);
                    ItemRenaming(this, args);
                    // A cancel from ItemRenaming is reported as a duplicate name, and the label
                    // reverts to its previous text.
                    if (!args.Cancel)
                    {
                        // Returns false when there is no node or the label is empty. In that case
                        // ItemRenamed is not raised.
                        if (mHelper.EndRenamingSelectedNode(e))
                        {
                            ////  Notify page compiler about page being renamed so that links can be modified
                            if (ItemRenamed != null)
                            {
                                ItemRenamed(this, new EnableConditionEventArgs(CommandType.Rename, conditionNode.AssociatedItem, e.Label));
                            }
                        }
                        else
                        {
                            ////  No such node or user entered an empty string. Cancel renaming
                        }
                    }
                    else
                    {
                        MessageBox.Show(
                         string.Format("An Enable Condition with the name '{0}' is present.", e.Label), "FX Builder", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

                        e.CancelEdit = true;
                    }
                }
                else
                {
                    ////  Header editing was not enabled.
                }
            }
        }


        #endregion

        private void ctxMenu_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
          
        }

        /// <summary>
        /// Explicit IEditor members map straight onto the control's own Visible and Enabled.
        /// </summary>
        bool IEditor.Visible
        {
            get { return base.Visible; }
            set { base.Visible = value; }
        }

        bool IEditor.Enabled
        {
            get { return base.Enabled; }
            set { base.Enabled = value; }
        }

        #endregion
    }
}
