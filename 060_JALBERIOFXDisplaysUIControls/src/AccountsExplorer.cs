namespace JALBERIO.FX.Displays.UI.Controls
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;
    using JALBERIO.Common.Displays.Accounts;
    using JALBERIO.Common.Displays;
    using JALBERIO.FX.Displays.UI.Controls.TreeNodes;

    /// <summary>
    /// Custom treeview control for displaying account information.
    /// </summary>
    public class AccountsExplorer : UserControl, IAccountsExplorer, ITreeExplorer<IDisplayApplication, AccountEventArgs>, IEditor, ISupportInitialize
	{
		#region Designer Code

		private IContainer components = null;
		private TreeView tvMain;
		private ImageList ilMain;
		private ContextMenuStrip ctxMenu;
		private ToolStripMenuItem mnuAdd;
		private ToolStripMenuItem mnuRemove;
		private ToolStripSeparator mnuSeparator;
		private ToolStripMenuItem mnuRename;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AccountsExplorer));
			this.tvMain = new System.Windows.Forms.TreeView();
			this.ilMain = new System.Windows.Forms.ImageList(this.components);
			this.ctxMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.mnuAdd = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.mnuRemove = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuRename = new System.Windows.Forms.ToolStripMenuItem();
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
			this.tvMain.Size = new System.Drawing.Size(192, 205);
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
			this.ilMain.Images.SetKeyName(1, "adim.ico");
			//
			// ctxMenu
			//
			this.ctxMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[]
			{
				this.mnuAdd,
				this.mnuSeparator,
				this.mnuRemove,
				this.mnuRename
			});
			this.ctxMenu.Name = "ctxMenu";
			this.ctxMenu.Size = new System.Drawing.Size(153, 98);
			//
			// mnuAdd
			//
			this.mnuAdd.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.add;
			this.mnuAdd.Name = "mnuAdd";
			this.mnuAdd.Size = new System.Drawing.Size(152, 22);
			this.mnuAdd.Text = "&Add Account";
			this.mnuAdd.Click += new System.EventHandler(this.MenuCommandClick);
			//
			// mnuSeparator
			//
			this.mnuSeparator.Name = "mnuSeparator";
			this.mnuSeparator.Size = new System.Drawing.Size(149, 6);
			//
			// mnuRemove
			//
			this.mnuRemove.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.del;
			this.mnuRemove.Name = "mnuRemove";
			this.mnuRemove.ShortcutKeys = System.Windows.Forms.Keys.Delete;
			this.mnuRemove.Size = new System.Drawing.Size(152, 22);
			this.mnuRemove.Text = "&Delete";
			this.mnuRemove.Visible = false;
			this.mnuRemove.Click += new System.EventHandler(this.MenuCommandClick);
			//
			// mnuRename
			//
			this.mnuRename.Name = "mnuRename";
			this.mnuRename.Size = new System.Drawing.Size(152, 22);
			this.mnuRename.Text = "&Rename";
			this.mnuRename.Visible = false;
			this.mnuRename.Click += new System.EventHandler(this.MenuCommandClick);
			//
			// AccountsExplorer
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.tvMain);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Name = "AccountsExplorer";
			this.Size = new System.Drawing.Size(192, 205);
			this.ctxMenu.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#endregion

		#region Fields

		/// <summary>
		/// Stays null until SetContent is called; FillTree then leaves the tree empty.
		/// </summary>
		IDisplayApplication mApplication = null;
		AccountNodeFactory mNodeFactory = new AccountNodeFactory();
		private EventHandler<AccountEventArgs> PreviewUserCommandEvent;
		private EventHandler<AccountEventArgs> UserCommandEvent;
		private EventHandler<MoveCommandEventArgs> mPreviewMoveCommandEvent;
		private EventHandler<MoveCommandEventArgs> mMoveCommandEvent;
        private EventHandler<AccountEventArgs> mItemRenamedEvent;
	    private TreeHelper<AccountEventArgs> mHelper;

		#endregion

		#region Constructor

		/// <summary>
        /// Constructs a new instance of this class.
		/// </summary>
		public AccountsExplorer()
		{
			InitializeComponent();

			// AfterLabelEdit is wired here rather than in InitializeComponent, so editing the
			// designer code leaves the rename hook in place.
			this.tvMain.AfterLabelEdit += new NodeLabelEditEventHandler(OnEndLabelEdit);
		}

		#endregion

		#region Functions

		/// <summary>
		/// Initializes the tree with data.
		/// If this method is not called, the tree will not be populated.
		/// </summary>
        /// <param name="content">The display to show in the tree.</param>
        public void SetContent(IDisplayApplication content)
		{
			mApplication = content;

			// The helper is rebuilt on each SetContent because it binds to this tree and factory;
			// rename and remove go through it, so they need SetContent to have run first.
			mHelper = new TreeHelper<AccountEventArgs>(tvMain, this.mNodeFactory);

			FillTree();
		}

		public void UpdateContents()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		/// <summary>
		/// Only refreshes the text of the selected node, so the caller must pass the account that
		/// belongs to the current selection; items that are not IAccount are ignored.
		/// </summary>
		public void UpdateSelectedItem(object item)
		{
			IAccount account = item as IAccount;
			if (account != null)
			{
				this.tvMain.BeginUpdate();

				AccountNode node = this.tvMain.SelectedNode as AccountNode;
				if (node != null)
					node.Text = account.Name;

				this.tvMain.EndUpdate();
			}
		}

		#endregion

		#region Properties

		[Category("Custom")]
		public event EventHandler<AccountEventArgs> PreviewUserCommand
		{
			add { PreviewUserCommandEvent += value; }
			remove { PreviewUserCommandEvent -= value; }
		}

		[Category("Custom")]
		public event EventHandler<AccountEventArgs> UserCommand
		{
			add { UserCommandEvent += value; }
			remove { UserCommandEvent -= value; }
		}

		[Category("Custom")]
		public event EventHandler<MoveCommandEventArgs> PreviewMoveCommand
		{
			add { mPreviewMoveCommandEvent += value; }
			remove { mPreviewMoveCommandEvent -= value; }
		}

		[Category("Custom")]
		public event EventHandler<MoveCommandEventArgs> MoveCommand
		{
			add { mMoveCommandEvent += value; }
			remove { mMoveCommandEvent -= value; }
		}

        [Category("Custom")]
        public event EventHandler<AccountEventArgs> ItemRenamed
        {
            add { mItemRenamedEvent += value; }
            remove { mItemRenamedEvent -= value; }
        }

		/// <summary>
		/// Gets the root node of the tree.
		/// </summary>
		TreeNode RootNode
		{
			get
			{
				// Assumes FillTree has added the root; with no content the tree is empty and this
				// indexer throws.
				return tvMain.Nodes[0];
			}
		}

		#endregion

		#region Event handlers

		/// <summary>
        /// Processes the mouse up event for the tree control.
		/// </summary>
        /// <param name="sender">The object that generated the event.</param>
        /// <param name="e">A <see cref="MouseEventArgs"/> containing the event arguments.</param>
		private void tvMain_MouseUp(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Right)
			{
				TreeViewHitTestInfo hitInfo = tvMain.HitTest(e.X, e.Y);
				// Right-clicking selects the node under the cursor first, which raises AfterSelect
				// and so a Select command before the menu is built.
				tvMain.SelectedNode = hitInfo.Node;

				//// initialize the context menu according to the selection
                bool isVisible = InitializeContextMenu(hitInfo.Node);
                // No menu is shown on empty space or when every item is disabled.
                if (!isVisible)
                    return;

				//// convert the mouse position into the screen coordinates
                Point menuPosition = tvMain.PointToScreen(e.Location);

                ctxMenu.Show(menuPosition);
			}
		}

		/// <summary>
        /// Processes the <see cref="AfterSelect"/> event for the tree control.
		/// </summary>
        /// <param name="sender">The object that triggered the event.</param>
        /// <param name="e">Object containing the event parameters.</param>
		private void tvMain_AfterSelect(object sender, TreeViewEventArgs e)
		{
			InvokeCommand(CommandType.Select, InvokeMode.Default);
		}

		/// <summary>
		/// Delete and F2 go through the preview event, unlike the menu items, which skip it.
		/// </summary>
		private void tvMain_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete)
				InvokeCommand(CommandType.Remove, InvokeMode.Default);

			if (e.KeyCode == Keys.F2)
				InvokeCommand(CommandType.Rename, InvokeMode.Default);
		}

		private void OnEndLabelEdit(object sender, NodeLabelEditEventArgs e)
		{
            // The rename event fires only when the helper accepts the edit and the selected node
            // is an AccountNode; e.Label carries the new name.
            if (this.mHelper.EndRenamingSelectedNode(e))
                if (this.mItemRenamedEvent != null)
                {
                    AccountNode node = this.tvMain.SelectedNode as AccountNode;
                    if (node != null)
                    {
                        mItemRenamedEvent(this, new AccountEventArgs(CommandType.Rename, node.AssociatedItem, e.Label));
                    }
                    else
                    {
                        //// not handled
                    }
                }
		}
		#endregion

		#region Private methods

		/// <summary>
        /// Fills the tree view with the data.
		/// </summary>
		private void FillTree()
		{
			// Clearing happens before the null check so that a null content leaves an empty tree
			// rather than stale nodes.
			tvMain.BeginUpdate();
			tvMain.Nodes.Clear();

			if (mApplication == null)
			{
				tvMain.EndUpdate();
				return;
			}

			TreeNode root = mNodeFactory.CreateTreeNode(mApplication);
			tvMain.Nodes.Add(root);

            // The root text is fixed here and overrides whatever the factory set.
            root.Text = "Accounts";

            foreach (IAccount account in this.mApplication.Accounts)
            {
                TreeNode child = this.mNodeFactory.CreateTreeNode(account);
                root.Nodes.Add(child);
            }

			tvMain.EndUpdate();
		}

		/// <summary>
        /// Initializes the context menu for the tree control.
		/// </summary>
        /// <param name="treeNode">Tree view node to initialize the context menu for.</param>
        /// <returns>Returns <c>true</c> if menu items are available to show, false otherwise.</returns>
		private bool InitializeContextMenu(TreeNode treeNode)
		{
			if (treeNode == null)
                return false;

			//// initialize Add menu item
            if (this.PreviewUserCommandEvent != null)
			{
				// One argument object is reused for Add, Remove and Rename; each preview handler
				// must set CanExecute again, because a value left from the previous command
				// carries over.
				AccountEventArgs args = mNodeFactory.CreateEventArgument(CommandType.Add, treeNode);

                this.PreviewUserCommandEvent(this, args);
				bool isVisible = args.CanExecute;
				mnuAdd.Visible = isVisible;

				//// initialize Remove menu item
				args.CommandType = CommandType.Remove;
				this.PreviewUserCommandEvent(this, args);
				bool canRemove = args.CanExecute;
				mnuRemove.Visible = canRemove;

				//// initialize Rename menu item
				args.CommandType = CommandType.Rename;
				this.PreviewUserCommandEvent(this, args);
				bool canRename = args.CanExecute;
				mnuRename.Visible = canRename;

				//// initialize separator
                mnuSeparator.Visible = isVisible && (canRemove || canRename);
			}

            // Checks Enabled, not Visible, so hidden items still count; without preview handlers
            // the menu shows with its designer defaults.
            foreach (ToolStripItem item in ctxMenu.Items)
            {
                if (item.Enabled)
                    return true;
            }

			return false;
		}

		/// <summary>
        /// Processes the <see cref="Click"/> events for the context menu items.
		/// </summary>
        /// <param name="sender">The object that has triggered the event.</param>
        /// <param name="e">Object containing the event arguments.</param>
		private void MenuCommandClick(object sender, EventArgs e)
		{
            // Dispatch is by the item's Name, so renaming a menu item in the designer breaks its
            // command.
            ToolStripDropDownItem item = sender as ToolStripDropDownItem;

            switch (item.Name)
            {
                case "mnuAdd":
                    InvokeCommand(CommandType.Add, InvokeMode.NoPreview);
                    break;
                case "mnuRemove":
                    InvokeCommand(CommandType.Remove, InvokeMode.NoPreview);
                    break;
                case "mnuRename":
                    InvokeCommand(CommandType.Rename, InvokeMode.NoPreview);
                    break;
                default:
                    break;
            }
		}

		/// <summary>
		/// Select only notifies listeners; the other commands change the tree after the UserCommand
		/// handlers have run and CanExecute is still true.
		/// </summary>
		private void InvokeCommand(CommandType commandType, InvokeMode mode)
		{
			AccountEventArgs args = RaiseEvent(commandType, tvMain.SelectedNode, mode);

			if (!args.CanExecute)
				return;

			switch (commandType)
			{
				case CommandType.Add:
					AddNewNode(args);
					break;

				case CommandType.Remove:
					// Nothing is removed unless a handler supplied a TargetAccount.
					if (args.TargetAccount != null)
						mHelper.RemoveSelectedNode();
					break;

				case CommandType.Rename:
					mHelper.BeginRenamingSelectedNode();
					break;

				case CommandType.Select:
					break;

				default:
					throw new ArgumentException("CommandType not supported: " + commandType.ToString());
			}
		}

		/// <summary>
        /// Adds a new node in the tree.
		/// </summary>
        /// <param name="args">Event argument containing the node to add.</param>
		private void AddNewNode(AccountEventArgs args)
		{
			if (args.TargetAccount != null)
			{
				this.tvMain.BeginUpdate();

                TreeNode node = this.mNodeFactory.CreateTreeNode(args.TargetAccount);
                // New accounts always go under the root, whichever node is selected.
                this.RootNode.Nodes.Add(node);

                // Expands the node selected before the add, then moves the selection to the new
                // node, which raises AfterSelect.
                this.tvMain.SelectedNode.Expand();
                this.tvMain.SelectedNode = node;

				this.tvMain.EndUpdate();
			}
		}

		/// <summary>
        /// Raises a PreviewCommand or a Command event, according to the command type.
		/// </summary>
		/// <param name="commandType">The command to raise the events for.</param>
		/// <param name="node">The node the command applies to.</param>
        /// <param name="mode">Indicates whether a preview event should be raised along with the event.</param>
        /// <returns>Returns a <see cref="AccountEventArgs"/> object containing the event arguments.</returns>
        private AccountEventArgs RaiseEvent(CommandType commandType, TreeNode node, InvokeMode mode)
		{
			// In NoPreview mode the preview is skipped and CanExecute is forced true, so
			// UserCommand always runs; the menu was already filtered by the preview when it
			// opened.
			AccountEventArgs args = mNodeFactory.CreateEventArgument(commandType, node);
			if (this.PreviewUserCommandEvent != null && mode == InvokeMode.Default)
				PreviewUserCommandEvent(this, args);

			if (mode == InvokeMode.NoPreview)
				args.CanExecute = true;

			if (args.CanExecute && UserCommandEvent != null)
			{
				UserCommandEvent(this, args);
			}
			return args;
		}

		#endregion
		#region IEditor Members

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
		#region ISupportInitialize Members

		public void BeginInit()
		{
		}

		public void EndInit()
		{
		}

		#endregion
	}
}
