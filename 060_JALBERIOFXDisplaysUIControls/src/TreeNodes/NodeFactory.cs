using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// Builds the tree nodes of an explorer and the command arguments of its nodes. The base
    /// builds the root node of the display application; each explorer's factory the rest.
    /// </summary>
    internal abstract class NodeFactory<TArgs> where TArgs : EventArgs
    {
        /// <summary>
        /// The root node for the display application; null for any other item.
        /// </summary>
        public virtual TreeNode CreateTreeNode(object associatedItem)
        {
            IDisplayApplication application = associatedItem as IDisplayApplication;
            return application != null ? new DisplayApplicationNode(application) : null;
        }

        /// <summary>
        /// Factories whose nodes depend on the display override this one.
        /// </summary>
        public virtual TreeNode CreateTreeNode(IDisplay display, object associatedItem)
        {
            return CreateTreeNode(associatedItem);
        }

        public abstract object GetAssociatedItem(TreeNode node);

        public abstract TArgs CreateEventArgument(CommandType commandType, TreeNode node);

        public abstract int GetNodeIcon(object associatedItem);
    }
}
