/*
 * A Windows Forms control that shows an application's buttons as a tree: one root node, one child
 * per button built by the node factory, and task nodes below each button. Selection changes, the
 * Delete key and the context menu all go through InvokeCommand. InvokeCommand has RaiseEvent build
 * arguments from the selected node, raise PreviewUserCommand and then UserCommand, and then
 * changes the tree itself. Call SetContent first, because most other members read mApplication or
 * the root node. FillTree hooks each button's task lists so that any task removal rebuilds the
 * tree. Two flags keep rebuilds and programmatic selection from re-entering that flow.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.FX.Displays.UI.Controls.Resources.Buttons;
using JALBERIO.FX.Displays.UI.Controls.TreeNodes;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class ApplicationButtonsExplorer : UserControl, IButtonExplorer, ITreeExplorer<IDisplayApplication, ApplicationButtonEventArgs>, IEditor, ISupportInitialize
    {
        private TreeView tvMain;

        /// <summary>
        /// Set only by SetContent; FillTree, AddNewNode and the handler wiring methods read it.
        /// </summary>
        private IDisplayApplication mApplication;
        /// <summary>
        /// Wraps tvMain with the shared node factory; here it only removes the selected node on a
        /// Remove command.
        /// </summary>
        private TreeHelper<ApplicationButtonEventArgs> mHelper;
        /// <summary>
        /// True while FillTree rebuilds, so HandleTaskRemoving does not start a nested rebuild.
        /// </summary>
        private bool mIsFilling;
        /// <summary>
        /// True while UpdateApplicationButtonNode edits the tree, so the AfterSelect it causes
        /// raises no command.
        /// </summary>
        private bool mSuppressCommands;
        private IContainer components = null;

        /// <summary>
        /// One factory builds the nodes and event arguments and maps nodes back to their buttons;
        /// mHelper gets the same instance.
        /// </summary>
        private ApplicationButtonNodeFactory mNodeFactory = new ApplicationButtonNodeFactory();
        private ImageList ilMain;
        private ContextMenuStrip ctxMenu;
        private ToolStripMenuItem mnuAdd;
        private ToolStripMenuItem mnuRemove;

        /// <summary>
        /// Default constructor
        /// </summary>
        public ApplicationButtonsExplorer()
        {
            InitializeComponent();
            // The helper needs tvMain, so it can only be built after InitializeComponent creates
            // the tree.
            mHelper = new TreeHelper<ApplicationButtonEventArgs>(tvMain, mNodeFactory);
        }

        #region User Controls

        /// <summary>
        /// Overriden dispose method to release resources by this class
        /// </summary>
        /// <param name="disposing">Specifias if the disposal is already in progress.</param>
        protected override void Dispose(bool disposing)
        {
            // components owns the image list and context menu created by InitializeComponent.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ApplicationButtonsExplorer));
            this.tvMain = new System.Windows.Forms.TreeView();
            this.ilMain = new System.Windows.Forms.ImageList(this.components);
            this.ctxMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuAdd = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuRemove = new System.Windows.Forms.ToolStripMenuItem();
            this.ctxMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // tvMain
            // 
            this.tvMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvMain.HideSelection = false;
            this.tvMain.ImageIndex = 0;
            this.tvMain.ImageList = this.ilMain;
            this.tvMain.Location = new System.Drawing.Point(0, 0);
            this.tvMain.Name = "tvMain";
            this.tvMain.SelectedImageIndex = 0;
            this.tvMain.Size = new System.Drawing.Size(150, 150);
            this.tvMain.TabIndex = 0;
            this.tvMain.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvMain_AfterSelect);
            this.tvMain.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tvMain_MouseUp);
            this.tvMain.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tvMain_KeyDown);
            // 
            // ilMain
            // 
            this.ilMain.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilMain.ImageStream")));
            this.ilMain.TransparentColor = System.Drawing.Color.Transparent;
            this.ilMain.Images.SetKeyName(0, "applications.ico");
            this.ilMain.Images.SetKeyName(1, "play.ico");
            this.ilMain.Images.SetKeyName(2, "move.ico");
            this.ilMain.Images.SetKeyName(3, "bookmark.ico");
            // 
            // ctxMenu
            // 
            this.ctxMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAdd,
            this.mnuRemove});
            this.ctxMenu.Name = "ctxMenu";
            this.ctxMenu.Size = new System.Drawing.Size(180, 48);
            // 
            // mnuAdd
            // 
            this.mnuAdd.Enabled = false;
            this.mnuAdd.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.add;
            this.mnuAdd.Name = "mnuAdd";
            this.mnuAdd.Size = new System.Drawing.Size(179, 22);
            this.mnuAdd.Text = "&Add Multiple Button...";
            this.mnuAdd.Click += new System.EventHandler(this.MenuCommandClick);
            // 
            // mnuRemove
            // 
            this.mnuRemove.Enabled = false;
            this.mnuRemove.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.del;
            this.mnuRemove.Name = "mnuRemove";
            this.mnuRemove.ShortcutKeys = System.Windows.Forms.Keys.Delete;
            this.mnuRemove.Size = new System.Drawing.Size(179, 22);
            this.mnuRemove.Text = "&Delete";
            this.mnuRemove.Click += new System.EventHandler(this.MenuCommandClick);
            // 
            // ApplicationButtonsExplorer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tvMain);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "ApplicationButtonsExplorer";
            this.ctxMenu.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region IButtonExplorer Members

        /// <summary>
        /// Images for the display are loaded before FillTree creates nodes; content must not be
        /// null, since its Display is read here.
        /// </summary>
        public void SetContent(IDisplayApplication content)
        {
            mApplication = content;

            InitializeListViewImages(content.Display);

            FillTree();
        }

        public void UpdateContents()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Tasks are located and selected. Any other item is cast to IApplicationButton, so other
        /// types throw. Nothing happens when the tree has no selection. A button that is not a
        /// direct child of the root throws.
        /// </summary>
        public void UpdateSelectedItem(object item)
        {
            if (item is IApplicationTask)
            {
                SelectTask(item as IApplicationTask);
                return;
            }

            if (tvMain.SelectedNode == null)
            {
                return;
            }

            var button = (IApplicationButton)item;
            var buttonNode = FindNode(button);
            if (buttonNode == null)
            {
                throw new InvalidOperationException("Button is not associated with any treenode.");
            }

            UpdateApplicationButtonNode(buttonNode);
        }

        /// <summary>
        /// While the handlers are detached, task removals do not rebuild the tree;
        /// ResumeEventHandlers reattaches the same handler to the same lists.
        /// </summary>
        public void SuspendEventHandlers()
        {
            foreach (var button in mApplication.ApplicationButtons)
            {
                button.TaskOnPress.Removed -= HandleTaskRemoving;
                button.TaskOnRelease.Removed -= HandleTaskRemoving;
            }
        }

        public void ResumeEventHandlers()
        {
            foreach (var button in mApplication.ApplicationButtons)
            {
                button.TaskOnPress.Removed += HandleTaskRemoving;
                button.TaskOnRelease.Removed += HandleTaskRemoving;
            }
        }

        /// <summary>
        /// Renames the node, refreshes each task container from the button's matching task list,
        /// then selects the node, all inside one BeginUpdate/EndUpdate.
        /// </summary>
        private void UpdateApplicationButtonNode(ApplicationButtonNode buttonNode)
        {
            mSuppressCommands = true;
            tvMain.BeginUpdate();

            // Update buttontext
            buttonNode.Text = buttonNode.AssociatedItem.Name;

            // Update tasks
            foreach (TreeNode node in buttonNode.Nodes)
            {
                // Child nodes that are not task containers are skipped; TaskType picks which of
                // the button's two task lists fills the container.
                var taskContainer = node as TaskContainerNode;
                if (taskContainer != null)
                {
                    switch (taskContainer.TaskType)
                    {
                        case TaskType.OnPress:
                            mNodeFactory.AddTaskNodes(buttonNode.AssociatedItem.TaskOnPress, taskContainer);
                            break;
                        case TaskType.OnRelease:
                            mNodeFactory.AddTaskNodes(buttonNode.AssociatedItem.TaskOnRelease, taskContainer);
                            break;
                    }
                }
            }

            // This fires AfterSelect, but mSuppressCommands is still true, so InvokeCommand
            // returns at once.
            tvMain.SelectedNode = buttonNode;
            
            tvMain.EndUpdate();
            mSuppressCommands = false;
        }
        
        /// <summary>
        /// Checks only the root's direct children, by reference; the foreach cast throws if a root
        /// child is not an ApplicationButtonNode.
        /// </summary>
        private ApplicationButtonNode FindNode(IApplicationButton button)
        {
            foreach (ApplicationButtonNode node in RootNode.Nodes)
            {
                if (mNodeFactory.GetAssociatedItem(node) == button)
                {
                    return node;
                }
            }
            
            return null;
        }

        #endregion

        #region IExplorer<IDisplayApplication,ApplicationButtonEventArgs>
        /// <summary>
        /// Event to indicate an application button command will be executed.
        /// </summary>
        public event EventHandler<ApplicationButtonEventArgs> PreviewUserCommand;

        /// <summary>
        /// Event to indicate whether an application button command should be executed.
        /// </summary>
        public event EventHandler<ApplicationButtonEventArgs> UserCommand;

        #endregion // IExplorer<IDisplayApplication,ApplicationButtonEventArgs>

        #region Move events
        /// <summary>
        /// Event to indicate a move command will be executed.
        /// </summary>
        public event EventHandler<MoveCommandEventArgs> PreviewMoveCommand;

        /// <summary>
        /// Event to indicate a move command should be executed.
        /// </summary>
        public event EventHandler<MoveCommandEventArgs> MoveCommand;
        #endregion

        #region ISupportInitialize
        /// <summary>
        /// Initialization brackets are accepted but do nothing.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
        #endregion
        
        /// <summary>
        /// Discards all nodes, rebuilds them from mApplication and re-hooks the task removal
        /// handlers.
        /// </summary>
        private void FillTree()
        {
            mIsFilling = true;
            tvMain.BeginUpdate();
            tvMain.Nodes.Clear();

            if (mApplication == null)
            {
                return;
            }

            // The factory's root text is replaced with a fixed label.
            TreeNode rootNode = mNodeFactory.CreateTreeNode(mApplication);
            rootNode.Text = "Buttons";
            tvMain.Nodes.Add(rootNode);

            foreach (IApplicationButton button in mApplication.ApplicationButtons)
            {
                TreeNode buttonNode = mNodeFactory.CreateTreeNode(mApplication.Display, button);
                rootNode.Nodes.Add(buttonNode);

                // Detaching before attaching leaves one subscription per list however often
                // FillTree runs.
                button.TaskOnPress.Removed -= HandleTaskRemoving;
                button.TaskOnRelease.Removed -= HandleTaskRemoving;

                button.TaskOnPress.Removed += HandleTaskRemoving;
                button.TaskOnRelease.Removed += HandleTaskRemoving;
            }

            tvMain.ExpandAll();
            tvMain.EndUpdate();
            mIsFilling = false;
        }

        /// <summary>
        /// Any removal of a press or release task rebuilds the whole tree. Selecting the root
        /// afterwards raises a Select command through the normal event flow.
        /// </summary>
        private void HandleTaskRemoving(object sender, EventArgs e)
        {
            if (mIsFilling)
            {
                return;
            }

            FillTree();
            tvMain.SelectedNode = RootNode;
        }

        /// <summary>
        /// Selects the node in the treeview.
        /// </summary>
        /// <param name="sender">Originator of the event</param>
        /// <param name="e">Selection arguments (not used)</param>
        private void tvMain_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Every selection change that is not under mSuppressCommands reaches listeners as a
            // Select command.
            InvokeCommand(CommandType.Select, InvokeMode.Default);
        }

        /// <summary>
        /// Invokes a user command.
        /// </summary>
        /// <param name="commandType">Type of user command.</param>
        /// <param name="mode">Mode of operation for the event.</param>
        private void InvokeCommand(CommandType commandType, InvokeMode mode)
        {
            // Listeners can veto the command through CanExecute. Only after that does the tree
            // change. Example: Delete on a button node leads to preview, then UserCommand, then
            // removal of the node.
            if (mSuppressCommands)
            {
                return;
            }

            // Raise the event and gets the event arguments with the values
            ApplicationButtonEventArgs args = RaiseEvent(commandType, tvMain.SelectedNode, mode);
            if (!args.CanExecute)
            {
                return;
            }
            
            // Execute the actual action to perform
            switch (commandType)
            {
                case CommandType.Add:
                    AddNewNode(args);
                    break;
                case CommandType.Remove:
                    // Remove changes the tree here only when the arguments carry a button;
                    // otherwise the nodes stay in place.
                    if (args.Button != null)
                    {
                        mHelper.RemoveSelectedNode();
                    }

                    break;
                case CommandType.Edit:
                    UpdateNode(args);
                    break;
                // Select only notifies listeners; the tree is already updated.
                case CommandType.Select:
                    break;
                default:
                    throw new ArgumentException("CommandType not supported: " + commandType);
            }
        }

        /// <summary>
        /// The selected node takes the button name from the arguments; the arguments carry no node.
        /// </summary>
        private void UpdateNode(ApplicationButtonEventArgs args)
        {
            tvMain.SelectedNode.Text = args.Button.Name;
        }

        /// <summary>
        /// In Default mode the preview handlers decide CanExecute; with no preview subscriber it
        /// keeps the factory's value. UserCommand is raised only when CanExecute is true.
        /// </summary>
        private ApplicationButtonEventArgs RaiseEvent(CommandType commandType, TreeNode node, InvokeMode mode)
        {
            // Create an eventargument
            ApplicationButtonEventArgs args = mNodeFactory.CreateEventArgument(commandType, node);

            // Perform preview event handling
            if (PreviewUserCommand != null && mode == InvokeMode.Default)
            {
                PreviewUserCommand(this, args);
            }

            // Menu clicks arrive with NoPreview, since InitializeContextMenu already ran the
            // preview; CanExecute is forced true.
            if (mode == InvokeMode.NoPreview)
            {
                args.CanExecute = true;
            }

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
        /// Initializes the contextmenu and show sit on request.
        /// </summary>
        /// <param name="sender">Object which raises the event.</param>
        /// <param name="e">Mouse arguments</param>
        private void tvMain_MouseUp(object sender, MouseEventArgs e)
        {
            // A right-click selects the node under the cursor, which may clear the selection, and
            // shows the menu only when an item is enabled.
            if (e.Button == MouseButtons.Right)
            {
                TreeViewHitTestInfo info = tvMain.HitTest(e.X, e.Y);

                // This raises AfterSelect, so a Select command goes out before the menu is
                // prepared.
                tvMain.SelectedNode = info.Node;

                bool showContextMenu = InitializeContextMenu(info.Node);
                if (!showContextMenu)
                {
                    return;
                }

                // HitTest and the mouse event use client coordinates, but Show needs screen
                // coordinates.
                Point location = tvMain.PointToScreen(e.Location);
                ctxMenu.Show(location);
            }
        }

        /// <summary>
        /// Initialize the items within a context menu.
        /// </summary>
        /// <param name="treeNode">Active node in the treeview.</param>
        /// <returns>True if the contextmenu is to be shown.</returns>
        private bool InitializeContextMenu(TreeNode treeNode)
        {
            if (treeNode == null)
            {
                return false;
            }
            
            // Without preview subscribers, both items keep their last state, and the designer
            // starts them disabled.
            if (PreviewUserCommand != null)
            {
                ApplicationButtonEventArgs args = mNodeFactory.CreateEventArgument(CommandType.Add, treeNode);
                PreviewUserCommand(this, args);

                // Show add only on the root node and if allowed
                mnuAdd.Visible = args.CanExecute && treeNode.Parent == null;

                mnuAdd.Enabled = args.CanExecute;

                // Check remove button
                args.CommandType = CommandType.Remove;
                // The same arguments object is reused, so Remove listeners first see the
                // CanExecute value left by the Add preview.
                PreviewUserCommand(this, args);

                mnuRemove.Visible = args.CanExecute;

                mnuRemove.Enabled = args.CanExecute;
            }

            // Check whether at least one menuitem is available
            foreach (ToolStripDropDownItem item in ctxMenu.Items)
            {
                if (item.Enabled)

                return true;
            }

            return false;
        }

        /// <summary>
        /// Handles the Click event of the context menu items.
        /// </summary>
        /// <param name="sender">item which raise the event.</param>
        /// <param name="e">click arguments</param>
        private void MenuCommandClick(object sender, EventArgs e)
        {
            // Dispatch goes by the designer Name; senders with other names are ignored.
            ToolStripDropDownItem item = sender as ToolStripDropDownItem;
            switch (item.Name)
            {
                case "mnuAdd":
                    InvokeCommand(CommandType.Add, InvokeMode.NoPreview);
                    break;
                case "mnuRemove":
                    InvokeCommand(CommandType.Remove, InvokeMode.NoPreview);
                    break;
            }
        }

        private void AddNewNode(ApplicationButtonEventArgs args)
        {
            // Without a target button nothing is added. With a button node selected, the new node
            // becomes its sibling; otherwise it goes under the selected node, such as the root.
            if (args.TargetButton != null)
            {
                TreeNode newNode = mNodeFactory.CreateTreeNode(mApplication.Display, args.TargetButton);

                if (tvMain.SelectedNode is ApplicationButtonNode)
                {
                    tvMain.SelectedNode.Parent.Nodes.Add(newNode);
                }
                else
                {
                    tvMain.SelectedNode.Nodes.Add(newNode);
                }

                // Selecting the new node raises AfterSelect and a Select command.
                tvMain.SelectedNode = newNode;
            }
        }

        private TreeNode RootNode
        {
            // Assumes the tree has a root; an empty tree throws on this index.
            get { return tvMain.Nodes[0]; }
        }

        /// <summary>
        /// Initializes the imagelist for the treeview.
        /// </summary>
        /// <param name="display">Display for which the explorer is running.</param>
        private void InitializeListViewImages(IDisplay display)
        {
            // Run throught the resourceset to obtain all resources
            System.Collections.IDictionaryEnumerator resourceEnum = ButtonImages.ResourceManager.GetResourceSet(Thread.CurrentThread.CurrentCulture, true, true).GetEnumerator();
            // Adds every resource whose key starts with the display's name, plus three shared
            // keys, using the resource key as the image key; each value is cast to Icon.
            while (resourceEnum.MoveNext())
            {
                string key = resourceEnum.Key.ToString();
                if (key.StartsWith(display.Name))
                {
                    ilMain.Images.Add(key, (System.Drawing.Icon)resourceEnum.Value);
                }
                else
                {
                    switch (key)
                    {
                        case "application":
                        case "task":
                        case "folder":
                            ilMain.Images.Add(key, (System.Drawing.Icon)resourceEnum.Value);
                            break;
                    }
                }
            }
        }

        private void tvMain_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                // Delete goes through the full preview flow, unlike the menu's Delete, which uses
                // NoPreview.
                InvokeCommand(CommandType.Remove, InvokeMode.Default);
            }
        }

        private void SelectTask(IApplicationTask task)
        {
            // Walks three levels below the root and casts every third-level node to TaskNode. It
            // stops at the first reference match; when nothing matches, the selection stays
            // unchanged.
            foreach (TreeNode taskContainerNode in tvMain.Nodes[0].Nodes)
            {                
                foreach (TreeNode buttonNode in taskContainerNode.Nodes)
                {
                    foreach (TaskNode node in buttonNode.Nodes)
                    {
                        if (node.AssociatedItem == task)
                        {
                            tvMain.SelectedNode = node;
                            return;
                        }
                    }
                }
            }
        }
        #region IControl

        /// <summary>
        /// Explicit IEditor members forward to the control's own Visible and Enabled.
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
    }
}
