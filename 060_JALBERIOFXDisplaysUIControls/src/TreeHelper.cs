using System;
using System.Windows.Forms;
using JALBERIO.FX.Displays.UI.Controls.TreeNodes;
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// encapsulates all the common tree view operations....
    /// </summary>
    ///<remarks>
    /// this component hides all the logic of cut - drag selected node items on the
    /// tree view component...
    /// </remarks>
    class TreeHelper<TArgs>
        where TArgs : EventArgs
    {
        private NodeFactory<TArgs>                      mFactory;
        private TreeView                                mTree = null;
        private TreeNode                                mCutNode = null;
        private TreeNode                                mDragSourceNode = null;
        private EventHandler<MoveCommandEventArgs>      mPreviewMoveHandler = null;
        private EventHandler<MoveCommandEventArgs>      mMoveHandler = null;

        /// <summary>
        /// creates an instance of the private object...
        /// </summary>
        /// <param name="source"></param>
        /// <param name="factory"></param>
        public TreeHelper(TreeView source, NodeFactory<TArgs> factory)
        {
            if (source == null) throw new ArgumentNullException("source", "Parameter cannot be null.");
            if (factory == null) throw new ArgumentNullException("factory", "Parameter cannot be null.");
            mTree = source;
            mFactory = factory;
            // Handlers stay attached for the tree's life; nothing here removes them.
            source.ItemDrag += new ItemDragEventHandler(OnItemDrag);
            source.DragOver += new DragEventHandler(OnItemDragOver);
            source.DragDrop += new DragEventHandler(OnItemDrop);
        }

        #region DRAG&DROP AUXILIARY ROUTINES...
        /// <summary>
        /// item has been drag&droppped
        /// </summary>
        /// <remarks>
        /// preserve this method as private because of correct event subscription and unsubscription sequence.
        /// </remarks>
        private void OnItemDrop(Object sender, DragEventArgs e)
        {
            // taget...
            if (mPreviewMoveHandler == null || mMoveHandler == null) return;
            TreeNode target = GetTarget(e.X, e.Y);
            Object targetObject = mFactory.GetAssociatedItem(target);
            if (targetObject != null)
            {
                // The move handler decides and sets CanExecute; the tree is changed only
                // afterwards.
                MoveCommandEventArgs commandEventArguments = new MoveCommandEventArgs(mFactory.GetAssociatedItem(mDragSourceNode), targetObject);
                //---
                try
                {
                    // esegue il comando...
                    mMoveHandler(this, commandEventArguments);
                }
                finally
                {
                    // Runs in finally so the tree still reflects an allowed move even if the
                    // handler throws, and the drag source is always cleared.
                    if (commandEventArguments.CanExecute)
                    {
                        // Dropping a node on itself moves nothing.
                        if (target != mDragSourceNode)
                        {
                            //---
                            mDragSourceNode.Remove(); // always on the parent...
                            // The node is inserted before the target among the target's siblings,
                            // not as its child; a root target's siblings are the tree's root nodes.
                            (target.Parent != null ? target.Parent.Nodes : mTree.Nodes).Insert(target.Index, mDragSourceNode);
                        }
                    }
                    mDragSourceNode = null;
                }
            }
        }
        /// <summary>
        /// handlers for drag to enable/disable drop accordingly a condition...
        /// </summary>
        private void OnItemDragOver(Object sender, DragEventArgs e)
        {
            //---
            if (mPreviewMoveHandler == null) return;
            TreeNode target = GetTarget(e.X, e.Y);
            Object targetObject = mFactory.GetAssociatedItem(target);
            if (targetObject != null)
            {
                // The preview handler is asked on every drag-over to decide whether the move
                // cursor is shown.
                MoveCommandEventArgs commandEventArguments = new MoveCommandEventArgs(mFactory.GetAssociatedItem(mDragSourceNode), targetObject);
                mPreviewMoveHandler(this, commandEventArguments);
                e.Effect = (commandEventArguments.CanExecute) ? DragDropEffects.Move : DragDropEffects.None;
            }
        }
        /// <summary>
        /// handler for drag&drop...
        /// </summary>
        private void OnItemDrag(Object sender, ItemDragEventArgs e)
        {
            // evento di notifica di tutto ciò che è successo...
            if (mPreviewMoveHandler == null) return;
            // A null target asks whether the node may be dragged at all, before any drop position
            // is known.
            MoveCommandEventArgs commandEventArguments = new MoveCommandEventArgs(mFactory.GetAssociatedItem(e.Item as TreeNode), null);
            mPreviewMoveHandler(this, commandEventArguments);
            if (commandEventArguments.CanExecute)
            {
                mDragSourceNode = e.Item as TreeNode;
                // Blocks until the drag ends; drop and drag-over events arrive during this call.
                mTree.DoDragDrop(mDragSourceNode, DragDropEffects.Move);
            }
        }
                
        /// <summary>
        /// restituisce la treenode posta sotto le coordinate che gli sono passate come parametri
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public TreeNode GetTarget(Int32 x, Int32 y)
        {
            // Drag coordinates are in screen space and must be turned into tree client coordinates
            // before hit testing.
            Point p = mTree.PointToClient(new Point(x, y));
            return mTree.GetNodeAt(p);
        }
        #endregion

        #region MOVE COMMAND
        /// <summary>
        /// commuta lo stato del tasload di handle...
        /// </summary>
        public void SetCutMode(bool isActive)
        {
            if (isActive)
            {
                // Only one node is marked as cut at a time; the previous one gets its normal color
                // back first.
                if (mCutNode != null) SetCutMode(false);
                // Throws if no node is selected, since the node's color is set straight away.
                mCutNode                = mTree.SelectedNode;
                mCutNode.ForeColor      = System.Drawing.SystemColors.GrayText;
            }
            else
            {
                if (mCutNode != null)
                {
                    mCutNode.ForeColor  = System.Drawing.SystemColors.ControlText;
                    mCutNode = null;
                }
            }
        }
        /// <summary>
        /// rimuove la tasload di handle...
        /// </summary>
        public void RemoveCuttedNode()
        {
            // The cut node reference is kept after removal; call SetCutMode(false) to clear it.
            if (mCutNode != null) mCutNode.Remove();
        }                
        #endregion

        #region CUT-PASTE - NODE DELETION - RENAME
        /// <summary>
        /// restituisce la root del tree...
        /// </summary>
        public TreeNode ApplicationNode
        {
            // Assumes the application node is the first root node; throws on an empty tree.
            get { return mTree.Nodes[0]; }
        }
        /// <summary>
        /// imposta il preview command...
        /// </summary>
        /// <param name="previewMoveCommand"></param>
        public void SetPreviewCommand(EventHandler<MoveCommandEventArgs> previewMoveCommand)
        {
            mPreviewMoveHandler = previewMoveCommand;
        }
        /// <summary>
        /// imposta il move command...
        /// </summary>
        /// <param name="moveCommand"></param>
        public void SetMoveCommand(EventHandler<MoveCommandEventArgs> moveCommand)
        {
            mMoveHandler = moveCommand;
        }
        /// <summary>
        /// remove node from tree and related business...
        /// </summary>
        public void RemoveSelectedNode()
        {
            // Removes from the selected node's own children collection.
            mTree.SelectedNode.Nodes.Remove(mTree.SelectedNode);
        }
        /// <summary>
        /// removes selected node with a new perent node...
        /// </summary>
        /// <param name="parentNode"></param>
        internal void RemoveSelectedNode(TreeNode parentNode)
        {
            parentNode.Nodes.Remove(mTree.SelectedNode);
        }        
        /// <summary>
        /// starts renaming the selected item in the tree...
        /// </summary>
        internal void BeginRenamingSelectedNode()
        {
            mTree.LabelEdit = true;
            // LabelEdit must be enabled first or BeginEdit has no effect.
            if (!mTree.SelectedNode.IsEditing) mTree.SelectedNode.BeginEdit();
        }
        /// <summary>
        /// ends renaming node selected in the tree...
        /// </summary>
        /// <param name="e"></param>
        internal Boolean EndRenamingSelectedNode(NodeLabelEditEventArgs e)
        {
            // se il nuovo nome è solo whitespace annullo l'operazione
            if (String.IsNullOrWhiteSpace(e.Label))
            {
                // Blank or whitespace names are rejected; label editing stays enabled so the user
                // can retry.
                e.CancelEdit = true;
                e.Node.EndEdit(true);
                return false;
            }
            //---
            else
            {
                e.Node.EndEdit(false);
                // Label editing is turned off only after a valid name, so F2-style edits need
                // BeginRenamingSelectedNode again.
                mTree.LabelEdit = false;
                return true;
            }
        }        
        #endregion        
    }
}
