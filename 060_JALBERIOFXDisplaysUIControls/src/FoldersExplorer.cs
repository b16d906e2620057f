using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.UI;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.FX.Displays.UI.Controls.Properties;
using JALBERIO.FX.Displays.UI.Controls.TreeNodes;

namespace JALBERIO.FX.Displays.UI.Controls
{
	/// <summary>
	/// The explorer view of all folders in a specified <see cref="IDisplayApplication"/>.
	/// </summary>
	public class FoldersExplorer : UserControl, IFolderExplorer
	{
		#region Events

		/// <summary>
		/// Triggered before a command is issued. 
		/// This event is used to determine wheter a command should be enabled in the UI.
		/// CanExecute in <see cref="FolderPageEventArgs"/> requires to be set in the event handler.
		/// </summary>
		[Category("Custom")]
		public event EventHandler<FolderPageEventArgs> PreviewUserCommand;

		/// <summary>
		/// Triggered when a command is issued.
		/// Requires CanExecute in <see cref="FolderPageEventArgs"/> to be set.
		/// </summary>
		[Category("Custom")]
		public event EventHandler<FolderPageEventArgs> UserCommand;

		/// <summary>
		/// Triggered before a node is moved inside the explorer.
		/// This event is used to determine whether the move should be performed.
		/// CanMove in <see cref="MoveCommandEventArgs"/> requires to be set 
		/// inside the event handler in order to allow the move</summary>
		[Category("Custom")]
		public event EventHandler<MoveCommandEventArgs> PreviewMoveCommand
		{
			// Only one preview handler is held by the helper: each add replaces the previous one
			// rather than chaining it.
			add
			{
				mHelper.SetPreviewCommand(value);
			}
			// Removing any handler clears the preview command entirely, even if a different
			// handler was added last.
			remove
			{
				mHelper.SetPreviewCommand(null);
			}
		}

		/// <summary>
		/// Triggered when a node is moved inside the explorer.
		/// This event is used to set sort order for created tree node. 
		/// Requires CanExecute in <see cref="MoveCommandEventArgs"/> to be true.
		/// </summary>
		[Category("Custom")]
		public event EventHandler<MoveCommandEventArgs> MoveCommand
		{
			// Only one move handler is held by the helper: each add replaces the previous one.
			add
			{
				mHelper.SetMoveCommand(value);
			}
			// Removing any handler clears the move command, whichever delegate is passed.
			remove
			{
				mHelper.SetMoveCommand(null);
			}
		}

		/// <summary>
		/// Triggered when a node is renamed.
		/// </summary>
		[Category("Custom")]
		public event EventHandler<FolderPageEventArgs> ItemRenamed;

		#endregion

		#region Data Members

		/// <summary>
		/// The application currently loaded in the explorer.
		/// </summary>
		private IDisplayApplication mApplication = null;

		/// <summary>
		/// The tree node factory configured to create nodes for folders and pages.
		/// </summary>
		private FolderPageNodeFactory mNodeFactory = new FolderPageNodeFactory();
		/// <summary>
		/// Gets the current work mode.
		/// </summary>
		/// <remarks>
		/// Note: the work mode indicates the kind of association you want to make with the current
		/// instance of the Displays editor: Buttons association or Led association.
		/// </remarks>
		/// <returns>
		/// Current work mode.
		/// </returns>
		public WorkMode WorkingMode
		{
			get { return mWorkMode; }
		}

		/// <summary>
		/// The current mode of the explorer view.
		/// </summary>
		private WorkMode mWorkMode = WorkMode.FoldersAndPages;

		/// <summary>
		/// Drag&Drop helper.
		/// </summary>
		private TreeHelper<FolderPageEventArgs> mHelper;

		#endregion


		/// <summary>
		/// Initializes a new instance of the FoldersExplorer class.
		/// </summary>
		public FoldersExplorer()
		{
			InitializeComponent();

			// The helper must be created after InitializeComponent, because tvMain does not exist
			// before it.
			mHelper = new TreeHelper<FolderPageEventArgs>(tvMain, mNodeFactory);

			tvMain.AfterLabelEdit += new NodeLabelEditEventHandler(OnEndLabelEdit);
			// Drag and drop is handled here as well as by the helper, so the folder order can be
			// rewritten after a drop.
			tvMain.DragDrop += new DragEventHandler(OnDragDropNode);
		}

		/// <summary>
		/// Gets whether the FoldersExplorer contains items.
		/// </summary>
		public bool ContainsItems
		{
			get { return _containsItems; }
		}

		/// <summary>
		/// Sets the resource to show.
		/// </summary>
		/// <param name="application">The application to show in the explorer.</param>
		/// <param name="mode">The working mode of the explorer.</param>
		public void SetContent(IDisplayApplication application, WorkMode mode)
		{
			mApplication = application;
			mWorkMode = mode;
			mNodeFactory.Mode = mode;
			FillTree();
		}

		public void SetContent(IDisplayApplication application)
		{
			SetContent(application, WorkMode.FoldersAndPages);
		}

		/// <summary>
		/// Rebuild the nodes tree with the application nodes.
		/// </summary>
		public void UpdateContents()
		{
			FillTree();
			// Selects the first folder only when the tree holds the application node with at
			// least one folder.
			if (tvMain.Nodes.Count > 0 && tvMain.Nodes[0].Nodes.Count > 0)
				tvMain.SelectedNode = tvMain.Nodes[0].Nodes[0];
		}

		/// <summary>
		/// Updates folder or page node in th the explorer tree according to passed item.
		/// </summary>
		/// <param name="item">Folder or Page.</param>
		public void UpdateSelectedItem(object item)
		{
			if (tvMain.SelectedNode == null) return;

			if (tvMain.SelectedNode is FolderNode && item is IFolder)
				UpdateFolderNode(item);
			else
				UpdatePageNode(item);
		}

		/// <summary>
		/// Updates only the icon of a FolderNode for a specific IFolder object.
		/// </summary>
		public void UpdateFolderNodeIcon(IFolder folder)
		{
			tvMain.BeginUpdate();
			FolderNode folderNode = ScanNodeCollection(folder, tvMain.Nodes);
			if (folderNode != null)
			{
				SetNodeIcon(folderNode, folder);
			}
			tvMain.EndUpdate();
		}

		private FolderNode ScanNodeCollection(IFolder folder, TreeNodeCollection treeNodeCollection)
		{
			FolderNode foundFolderNode = null;
			foreach (TreeNode node in treeNodeCollection)
			{
				if (node is FolderNode)
				{
					FolderNode folderNode = node as FolderNode;

					// Matching is by reference, so a folder object that is equal but not the same
					// instance is not found.
					if (ReferenceEquals(folderNode.AssociatedItem, folder))
					{
						foundFolderNode = folderNode;
						break;
					}
				}
				else if (node.Nodes.Count > 0)
				{
					// A match found in a deeper collection is overwritten if a later sibling is
					// scanned too, because the loop does not stop after recursion.
					foundFolderNode = ScanNodeCollection(folder, node.Nodes);
				}
			}
			return foundFolderNode;
		}

		/// <summary>
		/// Selects the home page inside the Exploer Tree.
		/// </summary>
		public void SelectHomePage()
		{
			// Every child of the application node is cast to FolderNode, and the menu folder is
			// assumed to hold at least one page.
			foreach (FolderNode folderNode in tvMain.Nodes[0].Nodes)
				if (folderNode.AssociatedItem.Type.Id == FolderTypeEnum.Menu) {
					tvMain.SelectedNode = folderNode.Nodes[0];
					break;
				}

		}

		/// <summary>
		/// Selects the given point or the given page if point is not valid.
		/// </summary>
		/// <param name="page">Page to select.</param>
		/// <param name="point">The point to select or null if only page should be selected.</param>
		public void Select(IPage page, IPoint point)
		{
			// The finally block pairs EndUpdate with BeginUpdate even when a lookup throws, so the
			// tree does not stay frozen.
			try
			{
				tvMain.BeginUpdate();
				PageNode pageNode = FindPageNode(page);
				// A page absent from the tree (for example filtered out by the work mode) is
				// reported as an exception, not ignored.
				if (pageNode == null)
					throw new NullReferenceException(
						string.Format("Page named {0} not found on explorer tree.", page.Name));

				if (point == null)
					tvMain.SelectedNode = pageNode;
				else
				{
					PointNode pointNode = FindPagePoint(pageNode, point);
					if (pointNode == null)
						throw new NullReferenceException(
							string.Format("Page named {0} doesn't contain point with value {1}.",
									page.Name, point.PointLabel.Value));

					tvMain.SelectedNode = pointNode;
				}
			}
			finally
			{
				tvMain.EndUpdate();
			}
		}

		private PointNode FindPagePoint(PageNode pageNode, IPoint point)
		{
			foreach (PointNode pointNode in pageNode.Nodes)
			{
				if (ReferenceEquals(pointNode.AssociatedItem, point)) return pointNode;
			}
			return null;
		}

		/// <summary>
		/// Updates the points of given page.
		/// </summary>
		/// <param name="page">Page to update.</param>
		public void UpdatePage(IPage page)
		{
			tvMain.BeginUpdate();
			PageNode pageNode = FindPageNode(page);
			if (pageNode != null) UpdatePagePoints(pageNode, null);
			tvMain.EndUpdate();
		}

		#region IEditor Members

		public void BeginInit()
		{
		}

		public void EndInit()
		{
		}

		#endregion

		/// <summary>
		/// Fill the explorer tree.
		/// </summary>
		private void FillTree()
		{
			// The flag is reset first so that a null application leaves the explorer reporting no
			// items.
			_containsItems = false;
			tvMain.BeginUpdate();
			tvMain.Nodes.Clear();
			if (mApplication == null)
			{
				// EndUpdate must run before the early return, or the tree would stay in update
				// mode and stop repainting.
				tvMain.EndUpdate();
				return;
			}

			TreeNode applicationNode = mNodeFactory.CreateTreeNode(mApplication);
			// The root label is fixed text, not the application name.
			applicationNode.Text = "Layout";
			tvMain.Nodes.Add(applicationNode);

			// Create the nodes for each folder
			foreach (IFolder folder in mApplication.Folders)
			{
				if (_canExploreFolder(folder))
				{
					// The flag is set as soon as one folder passes the mode filter, even if the
					// factory then returns no node for it.
					_containsItems = true;
					TreeNode folderNode = mNodeFactory.CreateTreeNode(folder);
					// The factory may return null for a folder; such folders are skipped silently.
					if (folderNode != null) applicationNode.Nodes.Add(folderNode);
				}
			}

			tvMain.ExpandAll();
			tvMain.EndUpdate();
		}


		/// <summary>
		/// Indicates if the explorer can show the given folder.
		/// </summary>
		/// <param name="folder">The folder to explore.</param>
		/// <returns>True if the folder can be shown, otherwise false.</returns>
		private bool _canExploreFolder(IFolder folder)
		{
			bool canShow = false;

			// The work mode decides which folders are listed: button mode shows button-linkable
			// folder types, LED mode shows LED-linkable types, any other mode shows every
			// non-virtual folder.
			switch (mWorkMode)
			{
				case WorkMode.ButtonAssociation:
					// Show only page menu folders
					canShow = folder.Type.IsButtonLinkable;
					break;
				case WorkMode.LedAssociation:
					// Show only page menu folders & shortcuts
					canShow = folder.Type.IsLedLinkable;
					break;
				default:
					// Show all but virtuals
					canShow = !folder.IsVirtual;
					break;
			}
			return canShow;
		}

		/// <summary>
		/// Trigger the Select command.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void tvMain_AfterSelect(object sender, TreeViewEventArgs e)
		{
			// Runs on every selection change, including selections made in code by Select,
			// SelectHomePage and UpdatePagePoints.
			InvokeCommand(CommandType.Select, InvokeMode.Default);
		}

		/// <summary>
		/// Raise a user command event.
		/// </summary>
		/// <param name="commandType">Command to invoke.</param>
		/// <param name="node">Node to process</param>
		/// <param name="mode">Indicate if PreviewCommand is raised.</param>
		/// <returns></returns>
		private FolderPageEventArgs RaiseEvent(CommandType commandType, TreeNode node, InvokeMode mode)
		{
			FolderPageEventArgs eventArgs = mNodeFactory.CreateEventArgument(commandType, node);

			// The preview is skipped when the mode is NoPreview; the menu path has already asked
			// it while building the context menu.
			if (PreviewUserCommand != null && mode == InvokeMode.Default)
				PreviewUserCommand(this, eventArgs);

			// NoPreview forces execution, so menu clicks run without asking the handlers again.
			if (mode == InvokeMode.NoPreview) eventArgs.CanExecute = true;
			if (eventArgs.CanExecute && UserCommand != null)
			{
				try
				{
					UserCommand(this, eventArgs);
				}
				finally { }
			}

			return eventArgs;
		}

		/// <summary>
		/// Intercept right mouse click on the tree. Raise user command 
		/// AddCommand with PreviewMode to determine which commands are enabled. 
		/// Set CanExecute according to the result.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void tvMain_MouseUp(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Right)
			{
				// HitTest may return no node when the click is on empty space;
				// InitializeContextMenu then returns false.
				TreeViewHitTestInfo nodeHit = tvMain.HitTest(e.X, e.Y);

				bool show = InitializeContextMenu(nodeHit.Node);

				// The clicked node is selected before the menu opens, so menu commands act on it
				// through SelectedNode.
				tvMain.SelectedNode = nodeHit.Node;

				if (!show) return;

				Point screenLocation = tvMain.PointToScreen(e.Location);
				ctxMenu.Show(screenLocation);
			}
		}

		/// <summary>
		/// Initialize context menu commands according to a given TreeNode.
		/// </summary>
		/// <param name="treeNode">TreeNode to check.</param>
		/// <returns>True if context menu is used, else false.</returns>
		private bool InitializeContextMenu(TreeNode treeNode)
		{
			if (treeNode == null) return false;

			if (PreviewUserCommand != null)
			{
				// One argument object is reused for every preview; each handler must set
				// CanExecute, or the value left by the previous command carries over.
				FolderPageEventArgs eventArgs = mNodeFactory.CreateEventArgument(CommandType.Add, treeNode);
				bool expandAllVisible = false;
				bool showSep1 = false;

				// Expand All and Collapse All are offered only on a root node that has children.
				expandAllVisible = treeNode.Parent == null && treeNode.Nodes.Count > 0;
				mnuExpand.Visible = expandAllVisible;

				bool collapseAllVisible = treeNode.Parent == null && treeNode.Nodes.Count > 0;
				mnuCollapse.Visible = collapseAllVisible;

				// The first separator shows when either the expand or collapse item shows.
				mnuSep1.Visible = collapseAllVisible ? true : expandAllVisible;

				// Verify if ADD command is enabled
				eventArgs.CommandType = CommandType.Add;
				PreviewUserCommand(this, eventArgs);
				bool addEnabled = eventArgs.CanExecute;
				mnuAdd.Visible = addEnabled;
				// This visibility is overwritten below by the edit and replace result.
				mnuSeparator.Visible = addEnabled;

				// Change "Add" command depending on whether the node considered is 
				// an IDisplayApplication, an IFolder or an IPage.
				mnuAdd.Text = 
					string.Format("Add {0}", mNodeFactory.GetAssociatedItem(treeNode) is IDisplayApplication
					? "Folder" : "Page");

				// Verify COPY command
				eventArgs.CommandType = CommandType.Copy;
				PreviewUserCommand(this, eventArgs);
				bool copyEnabled = eventArgs.CanExecute;
				mnuCopy.Visible = copyEnabled;

				// Verify CUT command
				eventArgs.CommandType = CommandType.Cut;
				PreviewUserCommand(this, eventArgs);
				bool cutEnabled = eventArgs.CanExecute;
				mnuCut.Visible = cutEnabled;

				// Verify PASTE command
				eventArgs.CommandType = CommandType.Paste;
				PreviewUserCommand(this, eventArgs);
				bool pasteEnabled = eventArgs.CanExecute;
				// Spaces to provide margins for text
				mnuPaste.Text = "&Paste " + eventArgs.EventMessage;
				mnuPaste.Visible = pasteEnabled;

				// The separator after Add shows only when Add is shown and at least one clipboard
				// command is shown.
				mnuSeparator2.Visible = (copyEnabled || cutEnabled || pasteEnabled) ? addEnabled : false;

				// Verify EDIT command
				eventArgs.CommandType = CommandType.Edit;
				PreviewUserCommand(this, eventArgs);
				bool editEnabled = eventArgs.CanExecute;
				mnuEdit.Visible = editEnabled;

				// Verify REPLACE command
				eventArgs.CommandType = CommandType.Replace;
				PreviewUserCommand(this, eventArgs);
				bool replaceEnabled = eventArgs.CanExecute;
				mnuReplace.Visible = replaceEnabled;

				// This separator shows only when both Edit and Replace are enabled.
				mnuSeparator.Visible = editEnabled ? replaceEnabled : false;

				// Verify DELETE command
				eventArgs.CommandType = CommandType.Remove;
				PreviewUserCommand(this, eventArgs);
				bool removeEnabled = eventArgs.CanExecute;
				mnuRemove.Visible = removeEnabled;

				// Verify RENAME command
				eventArgs.CommandType = CommandType.Rename;
				PreviewUserCommand(this, eventArgs);
				bool renameEnabled = eventArgs.CanExecute;
				mnuRename.Visible = renameEnabled;

				// The separator after the clipboard group needs a clipboard command plus Remove or
				// Rename.
				mnuSeparator3.Visible =
					(copyEnabled || cutEnabled || pasteEnabled) ? (removeEnabled ? true : renameEnabled) : false;
			}

			// Uses Enabled, not Visible: hidden items are still enabled, so the menu is shown
			// whenever at least one item was not disabled.
			foreach (ToolStripItem item in ctxMenu.Items)
			{
				if (item.Enabled) return true;
			}
			return false;
		}

		/// <summary>
		/// Invoke a given command.
		/// </summary>
		/// <param name="commandType">The command to invoke.</param>
		/// <param name="mode">Determine if PreviewCommand to be fired.</param>
		private void InvokeCommand(CommandType commandType, InvokeMode mode)
		{
			// Invoke user command, get the event arguments set
			// by the user.
			TreeNode node = tvMain.SelectedNode;
			// Reads the selection once; handlers may change it while running.
			FolderPageEventArgs eventArgs = RaiseEvent(commandType, tvMain.SelectedNode, mode);

			// If the user doesn't execute command, return
			if (!eventArgs.CanExecute) return;

			// Process command
			tvMain.BeginUpdate();
			switch (commandType)
			{
				case CommandType.Expand:
					// Expand opens the whole subtree, while Collapse below closes only direct
					// children, leaving the node open.
					if (node != null) node.ExpandAll();
					break;

				case CommandType.Collapse:
					if (node != null)
					{
						foreach (TreeNode childNode in node.Nodes)
						{
							childNode.Collapse();
						}
					}
					break;
				case CommandType.Add:
				case CommandType.Paste:
					AddNewNode(eventArgs);
					// After a paste the cut node is removed; in copy mode the helper is expected
					// to leave the source in place.
					if (commandType == CommandType.Paste) mHelper.RemoveCuttedNode();
					break;
				case CommandType.Remove:
					// if target page or target point are set, user want to remove selected node
					if (eventArgs.TargetPage != null || eventArgs.TargetPoint != null)
						mHelper.RemoveSelectedNode();

					// if target folder is set, user want to remove the folder from the application node
					if (eventArgs.TargetFolder != null)
						mHelper.RemoveSelectedNode(mHelper.ApplicationNode);
					break;
				case CommandType.Cut:
					mHelper.SetCutMode(true);
					break;
				case CommandType.Copy:
					mHelper.SetCutMode(false);
					break;
				case CommandType.Rename:
					mHelper.BeginRenamingSelectedNode();
					break;
				case CommandType.Select:
				case CommandType.Edit:
				case CommandType.Replace:
					// Already processed
					break;
				default:
					// Any command without a branch here throws, after BeginUpdate, leaving the
					// tree in update mode.
					throw new ArgumentException("CommandType not supported: " + commandType.ToString());
			}
			tvMain.EndUpdate();
		}

		/// <summary>
		/// Add a node to the tree.
		/// </summary>
		/// <param name="args">Container of data to use for add operations.</param>
		private void AddNewNode(FolderPageEventArgs args)
		{
			PageNode pageNode;
			if (args.TargetPage != null)
			{
				// create page node for selected page
				pageNode = (PageNode)mNodeFactory.CreateTreeNode(args.TargetPage);
				// add page point nodes to added page
				UpdatePagePoints(pageNode, null);

				// check wether selected node is a page
				if (tvMain.SelectedNode is PageNode)
					// add pagenode to selected pages parent node
					tvMain.SelectedNode.Parent.Nodes.Add(pageNode);
				else
				{
					// add page node to selected node's nodes
					tvMain.SelectedNode.Nodes.Add(pageNode);
				}
			}
			// A folder is always added at the root level, whatever node is selected.
			if (args.TargetFolder != null)
				mHelper.ApplicationNode.Nodes.Add(mNodeFactory.CreateTreeNode(args.TargetFolder));
			if (args.TargetPoint != null)
			{
				pageNode = tvMain.SelectedNode as PageNode;
				// A point can only be added when a page node is selected.
				if (pageNode == null)
					throw new InvalidProgramException("Selected node is not a page, can't paste a point.");

				PointNode pointNode = mNodeFactory.CreatePointNode(args.TargetPoint, pageNode.AssociatedItem);
				pageNode.Nodes.Add(pointNode);
			}
		}

		/// <summary>
		/// Key stroke handler. Check Ctrl+C/Ctrl+V/Ctrl+X 
		/// plus Delete to do context menu sub-operations.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void tvMain_KeyDown(object sender, KeyEventArgs e)
		{
			// The checks are independent, so one key event can fire only the command whose key
			// matches.
			if (e.KeyCode == Keys.Delete)
				InvokeCommand(CommandType.Remove, InvokeMode.Default);
			if (e.Control && e.KeyCode == Keys.C)
				InvokeCommand(CommandType.Copy, InvokeMode.Default);
			if (e.Control && e.KeyCode == Keys.X)
				InvokeCommand(CommandType.Cut, InvokeMode.Default);
			if (e.Control && e.KeyCode == Keys.V)
				InvokeCommand(CommandType.Paste, InvokeMode.Default);
			if (e.KeyCode == Keys.F2)
				InvokeCommand(CommandType.Rename, InvokeMode.Default);
		}

		/// <summary>
		/// Context menu command handler. Intercept single command 
		/// and execute proper operation on selected node.
		/// </summary>
		/// <param name="sender">Context menu item clicked.</param>
		/// <param name="e">Contains no data.</param>
		private void MenuCommandClick(object sender, EventArgs e)
		{
			// Every menu item routes here; the switch keys on the designer names, so renaming an
			// item silently disables its command.
			ToolStripDropDownItem item = sender as ToolStripDropDownItem;

			switch (item.Name)
			{
				case "mnuAdd":
					InvokeCommand(CommandType.Add, InvokeMode.NoPreview);
					break;
				case "mnuRemove":
					InvokeCommand(CommandType.Remove, InvokeMode.NoPreview);
					break;
				case "mnuCopy":
					InvokeCommand(CommandType.Copy, InvokeMode.NoPreview);
					break;
				case "mnuCut":
					InvokeCommand(CommandType.Cut, InvokeMode.NoPreview);
					break;
				case "mnuPaste":
					InvokeCommand(CommandType.Paste, InvokeMode.NoPreview);
					break;
				case "mnuEdit":
					InvokeCommand(CommandType.Edit, InvokeMode.NoPreview);
					break;
				case "mnuReplace":
					InvokeCommand(CommandType.Replace, InvokeMode.NoPreview);
					break;
				case "mnuRename":
					InvokeCommand(CommandType.Rename, InvokeMode.NoPreview);
					break;
				case "mnuExpand":
					InvokeCommand(CommandType.Expand, InvokeMode.NoPreview);
					break;
				case "mnuCollapse":
					InvokeCommand(CommandType.Collapse, InvokeMode.NoPreview);
					break;
			}
		}

		#region Update Nodes

		/// <summary>
		/// Updates text and image key of a given folder-node.
		/// </summary>
		/// <param name="item">Object containing the name and the node to update.</param>
		private void UpdateFolderNode(object item)
		{
			tvMain.BeginUpdate();

			IFolder folderSender = (IFolder)item;
			// The caller has checked that the selection is a FolderNode, so this cast holds.
			FolderNode selectedNode = (FolderNode)tvMain.SelectedNode;

			if (folderSender.Name != selectedNode.Text)
			{
				bool valid = folderSender.Name.Length > 0;
				// An empty name is shown as "(?)" in red, marking the item as invalid.
				tvMain.SelectedNode.Text = valid ? folderSender.Name : "(?)";
				tvMain.SelectedNode.ForeColor = valid ? SystemColors.ControlText : Color.Red;
			}

			SetNodeIcon(selectedNode, folderSender);

			tvMain.EndUpdate();
		}

		private void SetNodeIcon(FolderNode node, IFolder folder)
		{
			node.SelectedImageIndex = mNodeFactory.GetNodeIcon(folder);
			// Both image indices get the same value, so the icon does not change when the node is
			// selected.
			node.ImageIndex = node.SelectedImageIndex;
		}

		/// <summary>
		/// Updates selected node's name and point list.
		/// </summary>
		/// <param name="item">Object containing new name and selected point node if selected node is point.</param>
		private void UpdatePageNode(object item)
		{
			tvMain.BeginUpdate();

			// If updating a Pagenode then the passed item should be interpreted as a Page
			IPage page = (IPage)item;
			PageNode pageNode = null;
			// Get the index of the pagenode that needs to be updated
			if (tvMain.SelectedNode is PageNode) pageNode = tvMain.SelectedNode as PageNode;
			// When a point is selected, its parent page is updated instead.
			if (tvMain.SelectedNode is PointNode) pageNode = tvMain.SelectedNode.Parent as PageNode;
			Debug.Assert(pageNode != null);

			if (page.Name != pageNode.Text)
			{
				bool valid = page.Name.Length > 0;
				// The text is written to the selected node, which is the point node when a point
				// is selected, not the page node.
				tvMain.SelectedNode.Text = valid ? page.Name : "(?)";
				tvMain.SelectedNode.ForeColor = valid ? SystemColors.ControlText : Color.Red;
			}

			PointNode pointSelected = tvMain.SelectedNode as PointNode;
			UpdatePagePoints(pageNode, pointSelected);

			tvMain.EndUpdate();
		}

		/// <summary>
		/// Rebuilds page points underneath the given node, reselects
		/// selectedPointNode if page contains given point.
		/// </summary>
		/// <param name="pageNode">Page to update.</param>
		/// <param name="selectedPointNode">Point to select after update.</param>
		private void UpdatePagePoints(PageNode pageNode, PointNode selectedPointNode)
		{
			// Points are rebuilt from scratch, so old point nodes become detached and only an item
			// match can reselect one.
			pageNode.Nodes.Clear();

			mNodeFactory.AddPagePoints(pageNode);

			// If a specific point has to be selected
			if (selectedPointNode != null)
			{
				foreach (PointNode point in pageNode.Nodes)
				{
					// Reselection matches the underlying point instance, because the old node is
					// gone after the rebuild.
					if (ReferenceEquals(point.AssociatedItem, selectedPointNode.AssociatedItem))
					{
						tvMain.SelectedNode = point;
						return;
					}
				}
			}
		}
		#endregion

		/// <summary>
		/// Handle double click on nodes.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void tvMain_NodeMouseDoubleClick(object sender, TreeNodeMouseClickEventArgs e)
		{
			InvokeCommand(CommandType.Edit, InvokeMode.Default);
		}

		/// <summary>
		/// Finds a page node by searching for an associated given page.
		/// </summary>
		/// <param name="page">Page to search for.</param>
		/// <returns>Node containing the associated page or null if not found.</returns>
		private PageNode FindPageNode(IPage page)
		{
			// The search covers only pages placed directly under folders at the first level.
			foreach (FolderNode folderNode in mHelper.ApplicationNode.Nodes)
			{
				foreach (PageNode pageNode in folderNode.Nodes)
				{
					if (ReferenceEquals(pageNode.AssociatedItem, page)) return pageNode;
				}
			}
			return null;
		}

		/// <summary>
		/// Validate or cancel changes to the TreeNode.
		/// </summary>
		/// <param name="sender">NULL.</param>
		/// <param name="e">Event data.</param>
		private void OnEndLabelEdit(object sender, NodeLabelEditEventArgs e)
		{
			// If editing has ended with a valid selection
			if (mHelper.EndRenamingSelectedNode(e) &&  ItemRenamed != null)
			{
				// Selected node is an IFolder
				FolderNode folderNode = tvMain.SelectedNode as FolderNode;
				if (folderNode != null)
				{
					ItemRenamed(this, new FolderPageEventArgs(
						CommandType.Rename, folderNode.AssociatedItem, null, e.Label)
					   );
				}
				else
				{
					PageNode pageNode = tvMain.SelectedNode as PageNode;
					if (pageNode != null)
					{
						ItemRenamed(this,
							new FolderPageEventArgs(
								CommandType.Rename, null, pageNode.AssociatedItem, e.Label)
							);
					}
				}
			}
		}

		private bool _containsItems = false;

		private void OnDragDropNode(object sender, DragEventArgs e)
		{
			// Update the order inside the Home menu
			foreach (TreeNode n in tvMain.Nodes[0].Nodes)
			{
				FolderNode folderN = n as FolderNode;
				// Order is one-based: the first folder under the root gets OrderInMenu 1, the
				// third gets 3. Every child of the root is assumed to be a FolderNode.
				folderN.AssociatedItem.OrderInMenu = folderN.Index + 1;
			}
		}

		internal void HighLight(string highLightKey)
		{
			_ScanNodes(highLightKey, tvMain.Nodes);
		}

		bool _ScanNodes(string highLightKey, TreeNodeCollection treeNodeCollection)
		{
			bool found = false;
			string currentPageTreeKey;
			PageNode pn;
			foreach (TreeNode node in treeNodeCollection)
			{
				pn = node as PageNode;
				// Non-page nodes use "-" so they never match a real page key.
				currentPageTreeKey = "-";
				if (pn != null) { currentPageTreeKey = pn.AssociatedItem.CompleteID; }
				if (currentPageTreeKey == highLightKey)
				{
					// Only the first matching page is coloured; the search stops there, and
					// earlier highlights are not cleared.
					node.ForeColor = Color.Red;
					return true;
				}
				else
				{
					if (node.Nodes != null && node.Nodes.Count > 0)
					{
						found = _ScanNodes(highLightKey, node.Nodes);
						if (found) return true;
					}
				}
			}
			return false;
		}

		internal void ExpandAll()
		{
			tvMain.ExpandAll();
		}

		#region WINFORMS DESIGNER GENERATED CODE

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.TreeView tvMain;
		private System.Windows.Forms.ImageList ilMain;
		private System.Windows.Forms.ContextMenuStrip ctxMenu;
		private System.Windows.Forms.ToolStripMenuItem mnuAdd;
		private System.Windows.Forms.ToolStripMenuItem mnuRemove;
		private System.Windows.Forms.ToolStripMenuItem mnuCopy;
		private System.Windows.Forms.ToolStripMenuItem mnuCut;
		private System.Windows.Forms.ToolStripMenuItem mnuPaste;
		private System.Windows.Forms.ToolStripMenuItem mnuEdit;
		private System.Windows.Forms.ToolStripMenuItem mnuReplace;
		private System.Windows.Forms.ToolStripSeparator mnuSeparator;
		private System.Windows.Forms.ToolStripSeparator mnuSeparator2;
		private System.Windows.Forms.ToolStripSeparator mnuSeparator3;
		private System.Windows.Forms.ToolStripMenuItem mnuRename;
		private System.Windows.Forms.ToolStripMenuItem mnuExpand;
		private System.Windows.Forms.ToolStripMenuItem mnuCollapse;
		private System.Windows.Forms.ToolStripSeparator mnuSep1;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FoldersExplorer));
			this.tvMain = new System.Windows.Forms.TreeView();
			this.ilMain = new System.Windows.Forms.ImageList(this.components);
			this.ctxMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.mnuAdd = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.mnuCut = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuCopy = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuPaste = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.mnuEdit = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuRename = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuRemove = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.mnuReplace = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuSep1 = new System.Windows.Forms.ToolStripSeparator();
			this.mnuExpand = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuCollapse = new System.Windows.Forms.ToolStripMenuItem();
			this.ctxMenu.SuspendLayout();
			this.SuspendLayout();
			// 
			// tvMain
			// 
			this.tvMain.AllowDrop = true;
			this.tvMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tvMain.HideSelection = false;
			this.tvMain.ImageIndex = 0;
			this.tvMain.ImageList = this.ilMain;
			this.tvMain.Location = new System.Drawing.Point(0, 0);
			this.tvMain.Name = "tvMain";
			this.tvMain.SelectedImageIndex = 0;
			this.tvMain.Size = new System.Drawing.Size(150, 150);
			this.tvMain.TabIndex = 0;
			this.tvMain.NodeMouseDoubleClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.tvMain_NodeMouseDoubleClick);
			this.tvMain.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvMain_AfterSelect);
			this.tvMain.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tvMain_MouseUp);
			this.tvMain.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tvMain_KeyDown);
			// 
			// ilMain
			// 
			this.ilMain.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilMain.ImageStream")));
			this.ilMain.TransparentColor = System.Drawing.Color.Transparent;
			this.ilMain.Images.SetKeyName(0, "");
			this.ilMain.Images.SetKeyName(1, "");
			this.ilMain.Images.SetKeyName(2, "");
			this.ilMain.Images.SetKeyName(3, "");
			this.ilMain.Images.SetKeyName(4, "");
			this.ilMain.Images.SetKeyName(5, "");
			this.ilMain.Images.SetKeyName(6, "");
			this.ilMain.Images.SetKeyName(7, "");
			this.ilMain.Images.SetKeyName(8, "");
			this.ilMain.Images.SetKeyName(9, "");
			this.ilMain.Images.SetKeyName(10, "");
			this.ilMain.Images.SetKeyName(11, "");
			this.ilMain.Images.SetKeyName(12, "");
			this.ilMain.Images.SetKeyName(13, "");
			this.ilMain.Images.SetKeyName(14, "folder.ico");
			this.ilMain.Images.SetKeyName(15, "folder_menu.ico");
			this.ilMain.Images.SetKeyName(16, "folder_menu_lock.ico");
			this.ilMain.Images.SetKeyName(17, "folder_lock.ico");
			this.ilMain.Images.SetKeyName(18, "");
			this.ilMain.Images.SetKeyName(19, "");
			this.ilMain.Images.SetKeyName(20, "");
			this.ilMain.Images.SetKeyName(21, "folder_contacts.ico");
			this.ilMain.Images.SetKeyName(22, "folder_contacts_menu.ico");
			this.ilMain.Images.SetKeyName(23, "folder_contacts_menu_lock.ico");
			this.ilMain.Images.SetKeyName(24, "folder_contacts_lock.ico");
			this.ilMain.Images.SetKeyName(25, "folder_events.ico");
			this.ilMain.Images.SetKeyName(26, "folder_events_menu.ico");
			this.ilMain.Images.SetKeyName(27, "folder_events_menu_lock.ico");
			this.ilMain.Images.SetKeyName(28, "folder_events_lock.ico");
			this.ilMain.Images.SetKeyName(29, "folder_schedulers.ico");
			this.ilMain.Images.SetKeyName(30, "folder_schedulers_menu.ico");
			this.ilMain.Images.SetKeyName(31, "folder_schedulers_menu_lock.ico");
			this.ilMain.Images.SetKeyName(32, "folder_schedulers_lock.ico");
			this.ilMain.Images.SetKeyName(33, "folder_trends.ico");
			this.ilMain.Images.SetKeyName(34, "folder_trends_menu.ico");
			this.ilMain.Images.SetKeyName(35, "folder_trends_menu_lock.ico");
			this.ilMain.Images.SetKeyName(36, "folder_trends_lock.ico");
			// 
			// ctxMenu
			// 
			this.ctxMenu.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ctxMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAdd,
            this.mnuSeparator2,
            this.mnuCut,
            this.mnuCopy,
            this.mnuPaste,
            this.mnuSeparator3,
            this.mnuEdit,
            this.mnuRemove,
            this.mnuRename,
            this.mnuSeparator,
            this.mnuReplace,
            this.mnuSep1,
            this.mnuExpand,
            this.mnuCollapse});
			this.ctxMenu.Name = "ctxMenu";
			this.ctxMenu.Size = new System.Drawing.Size(153, 270);
			// 
			// mnuAdd
			// 
			this.mnuAdd.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.add;
			this.mnuAdd.Name = "mnuAdd";
			this.mnuAdd.Size = new System.Drawing.Size(152, 22);
			this.mnuAdd.Text = "&Add";
			this.mnuAdd.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// mnuSeparator2
			// 
			this.mnuSeparator2.Name = "mnuSeparator2";
			this.mnuSeparator2.Size = new System.Drawing.Size(149, 6);
			this.mnuSeparator2.Visible = false;
			// 
			// mnuCut
			// 
			this.mnuCut.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.cut;
			this.mnuCut.Name = "mnuCut";
			this.mnuCut.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.X | System.Windows.Forms.Keys.Control)));
			this.mnuCut.Size = new System.Drawing.Size(152, 22);
			this.mnuCut.Text = "Cu&t";
			this.mnuCut.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// mnuCopy
			// 
			this.mnuCopy.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.copy;
			this.mnuCopy.Name = "mnuCopy";
			this.mnuCopy.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.C | System.Windows.Forms.Keys.Control)));
			this.mnuCopy.Size = new System.Drawing.Size(152, 22);
			this.mnuCopy.Text = "&Copy";
			this.mnuCopy.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// mnuPaste
			// 
			this.mnuPaste.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.paste;
			this.mnuPaste.Name = "mnuPaste";
			this.mnuPaste.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.V | System.Windows.Forms.Keys.Control)));
			this.mnuPaste.Size = new System.Drawing.Size(152, 22);
			this.mnuPaste.Text = "&Paste";
			this.mnuPaste.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// mnuSeparator3
			// 
			this.mnuSeparator3.Name = "mnuSeparator3";
			this.mnuSeparator3.Size = new System.Drawing.Size(149, 6);
			this.mnuSeparator3.Visible = false;
			// 
			// mnuEdit
			// 
			this.mnuEdit.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.edit;
			this.mnuEdit.Name = "mnuEdit";
			this.mnuEdit.Size = new System.Drawing.Size(152, 22);
			this.mnuEdit.Text = "&Edit";
			this.mnuEdit.Visible = false;
			this.mnuEdit.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// mnuRename
			// 
			this.mnuRename.Name = "mnuRename";
			this.mnuRename.Size = new System.Drawing.Size(152, 22);
			this.mnuRename.Text = "Rename";
			this.mnuRename.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// mnuRemove
			// 
			this.mnuRemove.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.del;
			this.mnuRemove.Name = "mnuRemove";
			this.mnuRemove.ShortcutKeys = System.Windows.Forms.Keys.Delete;
			this.mnuRemove.Size = new System.Drawing.Size(152, 22);
			this.mnuRemove.Text = "&Delete";
			this.mnuRemove.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// mnuSeparator
			// 
			this.mnuSeparator.Name = "mnuSeparator";
			this.mnuSeparator.Size = new System.Drawing.Size(149, 6);
			this.mnuSeparator.Visible = false;
			// 
			// mnuReplace
			// 
			this.mnuReplace.Image = global::JALBERIO.FX.Displays.UI.Controls.Properties.Resources.replace3;
			this.mnuReplace.Name = "mnuReplace";
			this.mnuReplace.Size = new System.Drawing.Size(152, 22);
			this.mnuReplace.Text = "&Replace";
			this.mnuReplace.Visible = false;
			this.mnuReplace.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// mnuSep1
			// 
			this.mnuSep1.Name = "mnuSep1";
			this.mnuSep1.Size = new System.Drawing.Size(149, 6);
			// 
			// mnuExpand
			// 
			this.mnuExpand.Name = "mnuExpand";
			this.mnuExpand.Size = new System.Drawing.Size(152, 22);
			this.mnuExpand.Text = "Expand All";
			this.mnuExpand.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// mnuCollapse
			// 
			this.mnuCollapse.Name = "mnuCollapse";
			this.mnuCollapse.Size = new System.Drawing.Size(152, 22);
			this.mnuCollapse.Text = "Collapse All";
			this.mnuCollapse.Click += new System.EventHandler(this.MenuCommandClick);
			// 
			// FoldersExplorer
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.tvMain);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Name = "FoldersExplorer";
			this.ctxMenu.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion
	}
}
