using System.Collections.Generic;
using System.Windows.Forms;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
    /// <summary>
    /// Each row keeps its parent and children itself; the grid's row list knows nothing of the
    /// tree, so rows must be added to and removed from both.
    /// </summary>
    public class JALBERIOGridRow : DataGridViewRow
    {
        public JALBERIOGridRow(JALBERIOGridRow oParentNode, object oItem)
        {
            m_oBoundItem = oItem;

            if (oParentNode != null)
            {
                m_oParentNode = oParentNode;
                m_oParentNode.AddChildNode(this);
            }

            Visible = false;

            if (oParentNode == null)
            {
                Visible = true;
            }
            else
            {
                // A child is visible only when its parent is already expanded, so a row added
                // under a collapsed parent starts hidden. A first child reads its own Visible,
                // false here, so a new subtree starts collapsed until its caller shows it
                // (ShowChildrenNodes, ExpandAllNodes).
                Visible = oParentNode.Expanded == ExpandedStatus.Expanded;
            }
        }

        public object BoundItem
        {
            get { return m_oBoundItem; }
            set { m_oBoundItem = value; }
        }

        public JALBERIOGridRow ParentNode
        {
            get { return m_oParentNode; }
        }

        /// <summary>
        /// Counts only visible ancestors, so it can be smaller than Level; for a row under a hidden
        /// parent and a visible root it gives 1 while Level gives 2.
        /// </summary>
        public int IndentationLevel
        {
            get
            {
                int nIndex = 0;
                JALBERIOGridRow oParent = ParentNode;

                while (oParent != null)
                {
                    if (oParent.Visible)
                    {
                        nIndex++;
                    }


                    oParent = oParent.ParentNode;
                }

                return nIndex;
            }
        }

        /// <summary>
        /// Counts every ancestor regardless of visibility: a root is 0, its child 1, a grandchild
        /// 2.
        /// </summary>
        public int Level
        {
            get
            {
                int nIndex = 0;
                JALBERIOGridRow oParent = ParentNode;

                while (oParent != null)
                {
                    nIndex++;
                    oParent = oParent.ParentNode;
                }

                return nIndex;
            }
        }

        public ExpandedStatus Expanded
        {
            get
            {
                if (HasChildren == false)
                {
                    return ExpandedStatus.None;
                }

                // The first child alone decides the state, so this holds only while all children
                // of a row are shown or hidden together.
                if (ChildrenNodes[0].Visible == false)
                {
                    return ExpandedStatus.Collapsed;
                }

                return ExpandedStatus.Expanded;
            }
        }

        public List<JALBERIOGridRow> ChildrenNodes
        {
            get { return m_oChildrenNodes; }
        }

        public bool HasChildren
        {
            get
            {
                if (m_oChildrenNodes == null)
                {
                    return false;
                }

                return m_oChildrenNodes.Count > 0;
            }
        }


        /// <summary>
        /// This method toggles the expanded property. If the node
        /// is expanded it is collapsed and if it is collapsed it is
        /// expanded. The two properties HasChildren and Expanded
        /// are used to determine which action is needed to be taken.
        /// </summary>
        public void ToggleExpanded()
        {
            if (Expanded == ExpandedStatus.None)
            {
                return;
            }
            else if (Expanded == ExpandedStatus.Collapsed)
            {
                ShowChildrenNodes();
            }
            else
            {
                HideChildrenNodes();
            }
        }

        public void AddChildNode(JALBERIOGridRow oTreeGridNode)
        {
            if (m_oChildrenNodes == null)
            {
                m_oChildrenNodes = new List<JALBERIOGridRow>();
            }

            m_oChildrenNodes.Add(oTreeGridNode);
        }

        /// <summary>
        /// This method shows the immediate children
        /// of this node if this node has any. If this
        /// node has grand children and if the children
        /// nodes are expanded the grand children as well
        /// as others are expanded recursively.
        /// </summary>
        public void ShowChildrenNodes()
        {
            if (m_oChildrenNodes == null)
            {
                return;
            }

            foreach (JALBERIOGridRow oJALBERIOTreeGridNode in m_oChildrenNodes)
            {

                oJALBERIOTreeGridNode.Visible = true;

                // A child that was expanded before its parent collapsed had its own children
                // hidden, which makes its first child invisible and the check false, so after
                // collapse and re-expand only the immediate children reappear.
                if (oJALBERIOTreeGridNode.Expanded == ExpandedStatus.Expanded)
                {
                    oJALBERIOTreeGridNode.ShowChildrenNodes();
                }
            }
        }

        /// <summary>
        /// Recursively expands all the nodes from this node down to the given level.
        /// If the specified level is negative then the entire tree is expanded
        /// </summary>
        /// <param name="nLevel">The level at which to stop expanding</param>
        public void ExpandAllNodes(int nLevel)
        {
            if (m_oChildrenNodes == null)
            {
                return;
            }

            // Stops at rows whose Level is at or past nLevel, so ExpandAllNodes(1) on a root shows
            // children and grandchildren but no deeper rows; any negative nLevel never stops.
            if (nLevel > -1 && Level >= nLevel)
            {
                return;
            }

            foreach (JALBERIOGridRow oJALBERIOTreeGridNode in m_oChildrenNodes)
            {
                oJALBERIOTreeGridNode.Visible = true;
                oJALBERIOTreeGridNode.ExpandAllNodes(nLevel);
            }
        }

        /// <summary>
        /// This method hides the children nodes of this node.
        /// Children that have children of their own are
        /// hidden recursively.
        /// </summary>
        public void HideChildrenNodes()
        {
            if (m_oChildrenNodes == null)
            {
                return;
            }

            foreach (JALBERIOGridRow oJALBERIOTreeGridNode in m_oChildrenNodes)
            {
                // Descendants are hidden first so no grandchild stays visible under a hidden
                // child.
                if (oJALBERIOTreeGridNode.HasChildren == true)
                {
                    oJALBERIOTreeGridNode.HideChildrenNodes();
                }

                oJALBERIOTreeGridNode.Visible = false;
            }
        }

        /// <summary>
        /// Removes itself from its parent node, if it has one,
        /// and from the rows of the grid.
        /// </summary>
        public void Remove()
        {
            if (ParentNode != null)
            {
                ParentNode.pRemoveChildNode(this);
            }

            // Throws if the row is not in a grid, since DataGridView is then null.
            this.DataGridView.Rows.Remove(this);
        }

        /// <summary>
        /// This method removes all the children nodes of
        /// the current node recursively. Only the children
        /// nodes of the current node are removed but this
        /// node is not removed from its parent.
        /// </summary>
        public void RemoveChildrenNodes()
        {
            if (m_oChildrenNodes == null)
            {
                return;
            }

            // Descendants are removed from the grid before the child itself, depth first; the
            // child lists of the descendants are cleared as they go.
            foreach (JALBERIOGridRow oJALBERIOTreeGridNode in m_oChildrenNodes)
            {
                if (oJALBERIOTreeGridNode.HasChildren == true)
                {
                    oJALBERIOTreeGridNode.RemoveChildrenNodes();
                }

                this.DataGridView.Rows.Remove(oJALBERIOTreeGridNode);
            }

            // Clearing the list rather than emptying it lets HasChildren report false and Expanded
            // report None.
            m_oChildrenNodes = null;
        }

        /// <summary>
        /// A convenient method to determine if this grid row
        /// is a root node.
        /// </summary>
        public bool IsRootNode()
        {
            return ParentNode == null;
        }

        /// <summary>
        /// Refresh the current row with the latest data values
        /// </summary>
        public void Refresh()
        {
            if (this.DataGridView != null)
            {
                // Invalidates each cell so the grid repaints values read from the bound item; does
                // nothing while the row is not in a grid.
                for (int i = 0; i < this.Cells.Count; i++)
                {
                    this.DataGridView.InvalidateCell(this.Cells[i]);
                }
            }
        }

        /// <summary>
        /// Removes only the link from this parent, not the row from the grid.
        /// </summary>
        private void pRemoveChildNode(JALBERIOGridRow oChildRow)
        {
            if (m_oChildrenNodes == null)
            {
                return;
            }

            m_oChildrenNodes.Remove(oChildRow);
        }

        private object m_oBoundItem;
        private JALBERIOGridRow m_oParentNode;
        private List<JALBERIOGridRow> m_oChildrenNodes;
    }
}
