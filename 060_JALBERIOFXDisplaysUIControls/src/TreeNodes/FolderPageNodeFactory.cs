/*
 * Turns a display's folders, pages and points into tree nodes, and maps nodes back to their items
 * and to command arguments. CreateTreeNode first lets the base class claim the display
 * application. It then builds a folder with one child per page, recursing through itself so each
 * page also gets its points when Mode is FoldersAndPages. GetAssociatedItem is the reverse lookup
 * that CreateEventArgument builds on, and Mode is the only state.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    internal class FolderPageNodeFactory : NodeFactory<FolderPageEventArgs>
    {
        /// <summary>
        /// Read as each page node is created, so changing Mode later leaves nodes already built as
        /// they were.
        /// </summary>
        private WorkMode mMode = WorkMode.FoldersAndPages;

        public WorkMode Mode
        {
            get { return mMode; }
            set { mMode = value; }
        }

        /// <summary>
        /// A folder node holds its pages; in the folders and pages mode each page holds its points.
        /// </summary>
        public override TreeNode CreateTreeNode(object associatedItem)
        {
            // Only an IDisplayApplication yields a node here. Any other item, including null, gets
            // null back and falls through to the checks below, and a null item ends at the
            // ArgumentException.
            TreeNode node = base.CreateTreeNode(associatedItem);
            if (node != null)
                return node;

            IFolder folder = associatedItem as IFolder;
            if (folder != null)
            {
                FolderNode folderNode = new FolderNode(folder);
                foreach (IPage page in folder.Pages)
                    folderNode.Nodes.Add(CreateTreeNode(page));
                return folderNode;
            }

            IPage aPage = associatedItem as IPage;
            if (aPage != null)
            {
                PageNode pageNode = new PageNode(aPage, mMode);
                if (mMode == WorkMode.FoldersAndPages)
                    AddPagePoints(pageNode);
                return pageNode;
            }

            throw new ArgumentException("Cannot create a node from associated item: " + associatedItem);
        }

        public PointNode CreatePointNode(IPoint point, IPage page)
        {
            // PointNode takes the page first, the reverse of this method's parameter order.
            return new PointNode(page, point);
        }

        public void AddPagePoints(PageNode pageNode)
        {
            // Appends without clearing, so call it once per page node or its points appear twice.
            foreach (IPoint point in pageNode.AssociatedItem.Points)
                pageNode.Nodes.Add(CreatePointNode(point, pageNode.AssociatedItem));
        }

        public override object GetAssociatedItem(TreeNode node)
        {
            if (node == null) return null;
            if (node is DisplayApplicationNode) return ((DisplayApplicationNode)node).AssociatedItem;
            if (node is FolderNode) return ((FolderNode)node).AssociatedItem;
            if (node is PageNode) return ((PageNode)node).AssociatedItem;
            if (node is PointNode) return ((PointNode)node).AssociatedItem;
            throw new NotImplementedException("Item not yet implemented by GetAssocitedItem");
        }

        /// <summary>
        /// A page goes with the folder of its parent node, a point with its page.
        /// </summary>
        public override FolderPageEventArgs CreateEventArgument(CommandType commandType, TreeNode node)
        {
            object item = GetAssociatedItem(node);

            if (item == null)
                return new FolderPageEventArgs(commandType);
            if (item is IDisplayApplication)
                return new FolderPageEventArgs(commandType, (IDisplayApplication)item);
            if (item is IFolder)
                return new FolderPageEventArgs(commandType, (IFolder)item, null);
            if (item is IPage)
                return new FolderPageEventArgs(commandType, GetAssociatedItem(node.Parent) as IFolder, (IPage)item);
            if (item is IPoint)
                return new FolderPageEventArgs(commandType, (IPoint)item);

            throw new ArgumentException("Type associated to passed node not supported by CreateEventArgument", "node");
        }

        public override int GetNodeIcon(object associatedItem)
        {
            if (associatedItem is IFolder)
                return new FolderNode((IFolder)associatedItem).ImageIndex;
            if (associatedItem is IPage)
                return (int)TreeViewIcon.Page;
            if (associatedItem is IPoint)
                return (int)TreeViewIcon.Point;
            throw new NotImplementedException("Only folders, pages and points implemented...");
        }
    }
}
