/*
 * Builds tree nodes for application items and marks each one as in use when the application
 * reports any usage for its key. GetAssociatedItem maps application and item nodes back to their
 * objects, and CreateEventArgument wraps the result in ApplicationItemEventArgs. An optional type
 * filter, read by CanAdd, limits which items may be listed. WorkMode only stores a value for
 * callers to read.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    internal class ApplicationItemNodeFactory : NodeFactory<ApplicationItemEventArgs>
    {
        private bool mIsGeneratedFromMaster;
        private IDisplayApplication mApplication;
        private WorkMode mWorkMode = WorkMode.FoldersAndPages;
        private IType mFilter;

        public ApplicationItemNodeFactory(bool isGeneratedFromMaster, IDisplayApplication application)
        {
            mIsGeneratedFromMaster = isGeneratedFromMaster;
            mApplication = application;
        }

        public WorkMode WorkMode
        {
            get { return mWorkMode; }
            set { mWorkMode = value; }
        }

        /// <summary>
        /// Only items of this type are listed; null lists all.
        /// </summary>
        public void SetFilter(IType typeFilter)
        {
            mFilter = typeFilter;
        }

        public bool CanAdd(IApplicationItem item)
        {
            // A null filter accepts every item; otherwise the item's type must equal the filter.
            // item must not be null.
            return mFilter == null || mFilter.Equals(item.Type);
        }

        /// <summary>
        /// Items the display already uses are shown in blue.
        /// </summary>
        public override TreeNode CreateTreeNode(object associatedItem)
        {
            // The base factory gets the first chance; the item path runs only when it returns
            // null.
            TreeNode node = base.CreateTreeNode(associatedItem);
            if (node != null)
                return node;

            IApplicationItem item = associatedItem as IApplicationItem;
            if (item == null)
                throw new ArgumentException("Cannot create a node from associated item: " + associatedItem);

            // An item created this way gets an empty assembly name.
            return CreateTreeNode("", item);
        }

        /// <summary>
        /// The item named after the assembly (object) it belongs to.
        /// </summary>
        public TreeNode CreateTreeNode(string assemblyName, IApplicationItem item)
        {
            // Any usage other than None marks the node as in use; mApplication must not be null
            // here.
            bool inUse = mApplication.CheckItemUsage(item.Key) != DisplayUsages.None;
            return new ApplicationItemNode(assemblyName, item, inUse);
        }

        public override object GetAssociatedItem(TreeNode node)
        {
            if (node == null) return null;
            if (node is DisplayApplicationNode) return ((DisplayApplicationNode)node).AssociatedItem;
            if (node is ApplicationItemNode) return ((ApplicationItemNode)node).AssociatedItem;
            // Other node types give null instead of throwing.
            return null;
        }

        public override ApplicationItemEventArgs CreateEventArgument(CommandType commandType, TreeNode node)
        {
            // The item is null when the node is neither kind or its object is not an
            // IApplicationItem; the last argument is always false.
            return new ApplicationItemEventArgs(commandType, GetAssociatedItem(node) as IApplicationItem, false);
        }

        public override int GetNodeIcon(object associatedItem)
        {
            // Every item gets the same Point icon.
            return (int)TreeViewIcon.Point;
        }
    }
}
