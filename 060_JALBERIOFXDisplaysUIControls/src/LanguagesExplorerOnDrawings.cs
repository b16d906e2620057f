/*
 * Lists an application's languages in a tree and turns tree selection, right-click menu choices
 * and the Delete key into language commands. SetContent keeps the application, and FillTree
 * rebuilds the tree as one root node with a child per language. Each command passes through
 * RaiseEvent: PreviewUserCommand subscribers can set CanExecute, then UserCommand is raised, and
 * InvokeCommand changes the tree to match. The context menu asks the preview event before it
 * opens, so its item clicks skip that step.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public partial class LanguagesExplorer : UserControl, ILanguagesExplorer
    {
        /// <summary>
        /// Null until SetContent runs; while it is null, FillTree leaves the tree empty.
        /// </summary>
        private IDisplayApplication mApplication = null;
        /// <summary>
        /// Creates both the tree nodes and the LanguageEventArgs, so each node and each command
        /// argument comes from this one factory.
        /// </summary>
        private TreeNodes.LanguageNodeFactory mNodeFactory = new TreeNodes.LanguageNodeFactory();

        public LanguagesExplorer()
        {
            InitializeComponent();
        }

        public void SetContent(IDisplayApplication content)
        {
            mApplication = content;
            // Rebuilds the whole tree, so earlier additions and removals are replaced by what
            // content holds now; null clears the tree.
            FillTree();
        }

        public void UpdateContents()
        {

        }

        public void UpdateSelectedItem(object item)
        {

        }

        public void BeginInit()
        {

        }

        public void EndInit()
        {

        }

        [System.ComponentModel.Category("Custom")]
        public event EventHandler<LanguageEventArgs> PreviewUserCommand;

        [System.ComponentModel.Category("Custom")]
        public event EventHandler<LanguageEventArgs> UserCommand;

        [System.ComponentModel.Category("Custom")]
        public event EventHandler<Drawings.MoveCommandEventArgs> PreviewMoveCommand;

        [System.ComponentModel.Category("Custom")]
        public event EventHandler<Drawings.MoveCommandEventArgs> MoveCommand;

        private void FillTree()
        {
            // BeginUpdate has to be matched by EndUpdate on both exits below, or the tree stops
            // repainting.
            tvMain.BeginUpdate();
            tvMain.Nodes.Clear();

            if (mApplication == null)
            {
                tvMain.EndUpdate();
                return;
            }

            TreeNode rootNode = mNodeFactory.CreateTreeNode(mApplication);
            // The factory's text for the application node is replaced by a fixed caption.
            rootNode.Text = "Languages";
            tvMain.Nodes.Add(rootNode);

            TreeNode node;

            foreach (IApplicationLanguage item in mApplication.Languages)
            {
                node = mNodeFactory.CreateTreeNode(item);
                rootNode.Nodes.Add(node);
            }

            // Selecting the root can raise AfterSelect, which runs a Select command through the
            // events.
            tvMain.SelectedNode = rootNode;
            tvMain.ExpandAll();
            tvMain.EndUpdate();
        }

        private void tvMain_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Each selection change, whether made by code or by the user, sends a Select command
            // through the preview step; Select leaves the tree unchanged.
            InvokeCommand(CommandType.Select, InvokeMode.Default);
        }

        private void tvMain_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // Right-clicking blank space gives a null node, which clears the selection and
                // makes InitializeContextMenu return false, so no menu is shown.
                TreeViewHitTestInfo info = tvMain.HitTest(e.X, e.Y);
                tvMain.SelectedNode = info.Node;
                bool visible = InitializeContextMenu(info.Node);

                if (!visible)
                    return;

                System.Drawing.Point pnt = tvMain.PointToScreen(e.Location);
                ctxMenu.Show(pnt);
            }
        }

        private bool InitializeContextMenu(TreeNode treeNode)
        {
            bool retVal = false;

            if (treeNode == null)
                return retVal;

            // Without a preview subscriber, both items keep their last visibility, and Remove
            // starts hidden.
            if (PreviewUserCommand != null)
            {
                LanguageEventArgs args = mNodeFactory.CreateEventArgument(CommandType.Add, treeNode);
                PreviewUserCommand(this, args);
                bool enabled = args.CanExecute;
                mnuAdd.Visible = enabled;

                // The args object is reused, so a handler that does not set CanExecute for Remove
                // leaves the Add answer in place.
                args.CommandType = CommandType.Remove;
                PreviewUserCommand(this, args);
                enabled = args.CanExecute;
                mnuRemove.Visible = enabled;
            }

            // The menu is shown when at least one item reports Enabled.
            foreach (ToolStripItem item in ctxMenu.Items)
            {
                if (item.Enabled)
                {
                    retVal = true;
                    break;
                }
            }

            return retVal;
        }

        private void MenuCommandClick(object sender, EventArgs e)
        {
            ToolStripDropDownItem item = sender as ToolStripDropDownItem;

            switch (item.Name)
            {
                case "mnuAdd":
                    // No preview here, because InitializeContextMenu already asked the preview
                    // event before showing this item; RaiseEvent then sets CanExecute to true.
                    InvokeCommand(CommandType.Add, InvokeMode.NoPreview);
                    break;

                case "mnuRemove":
                    InvokeCommand(CommandType.Remove, InvokeMode.NoPreview);
                    break;
            }
        }

        private void InvokeCommand(CommandType commandType, InvokeMode mode)
        {
            LanguageEventArgs args = RaiseEvent(commandType, tvMain.SelectedNode, mode);

            // When the preview handler refuses, the tree is left as it is.
            if (!args.CanExecute)
                return;

            switch (commandType)
            {
                case CommandType.Add:
                    // The UserCommand handler supplies the new language in args.Language; if it
                    // stays null, nothing is added. The node is placed under Nodes[0], the root
                    // from FillTree.
                    if (args.Language != null)
                    {
                        TreeNode node = mNodeFactory.CreateTreeNode(args.Language);
                        tvMain.Nodes[0].Nodes.Add(node);
                    }
                    break;

                case CommandType.Remove:
                    tvMain.Nodes.Remove(tvMain.SelectedNode);
                    break;

                case CommandType.Select:
                    break;

                default:
                    // Any other command type throws here, after UserCommand has already been
                    // raised.
                    throw new ArgumentException("CommandType not supported: " + commandType);
            }
        }

        private LanguageEventArgs RaiseEvent(CommandType commandType, TreeNode node, InvokeMode mode)
        {
            LanguageEventArgs args = mNodeFactory.CreateEventArgument(commandType, node);

            // The preview event is raised only in Default mode.
            if (PreviewUserCommand != null && mode == InvokeMode.Default)
                PreviewUserCommand(this, args);

            // Example: choosing Delete from the menu raises only UserCommand with CanExecute true,
            // while the Delete key raises PreviewUserCommand first and stops if it clears
            // CanExecute.
            if (mode == InvokeMode.NoPreview)
                args.CanExecute = true;

            if (args.CanExecute && UserCommand != null)
            {
                UserCommand(this, args);
            }

            return args;
        }

        private void tvMain_KeyDown(object sender, KeyEventArgs e)
        {
            // The Delete key sends Remove through the preview step, unlike the menu item.
            if (e.KeyCode == Keys.Delete)
                InvokeCommand(CommandType.Remove, InvokeMode.Default);
        }
    }
}
