/*
 * Maps between enable-condition items and tree nodes for a tree whose commands carry
 * EnableConditionEventArgs. CreateTreeNode first lets the base factory build a node and builds an
 * EnableConditionNode itself only when the base returns null. GetAssociatedItem reverses the
 * mapping for application and condition nodes. CreateEventArgument uses it to build command
 * arguments, passing a null condition for the application node or when no node is given.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// Node factory creating the tree nodes for enabling conditions
    /// </summary>
    internal class EnablingConditionNodeFactory : NodeFactory<EnableConditionEventArgs>
    {
        /// <summary>Overrides NodeFactory.CreateTreeNode</summary>
        public override TreeNode CreateTreeNode(Object associatedItem)
        {
            // Null is rejected before the base factory sees it.
            if (associatedItem == null)
                throw new ArgumentNullException("associatedItem", "Parameter can't be null.");

            TreeNode node = base.CreateTreeNode(associatedItem);

            // A node from the base factory wins; an item the base ignores that is not an
            // IEnableCondition falls through to the ArgumentException below.
            if (node == null)
            {
                if (associatedItem is IEnableCondition)
                {
                    IEnableCondition item = (IEnableCondition)associatedItem;
                    EnableConditionNode item2 = new EnableConditionNode(item);
                    return item2;
                }
            }
            else
                return node;
            throw new ArgumentException("Cannot create a node from associated item: " + associatedItem.ToString());
        }

        /// <summary>Overrides NodeFactory.GetAssociatedItem</summary>
        public override Object GetAssociatedItem(TreeNode node)
        {
            // A null node maps to null, which CreateEventArgument turns into an argument with no
            // condition.
            if (node == null)
                return null;

            // Any other node type throws NotImplementedException, which also escapes from
            // CreateEventArgument.
            if (node is DisplayApplicationNode)
                return ((DisplayApplicationNode)node).AssociatedItem;
            else if (node is EnableConditionNode)
                return ((EnableConditionNode)node).AssociatedItem;
            else
                throw new NotImplementedException("Item not yet implemented by GetAssocitedItem");
        }

        /// <summary>Overrides NodeFactory.CreateEventArgument</summary>
        public override EnableConditionEventArgs CreateEventArgument(CommandType commandType, TreeNode node)
        {
            Object item = GetAssociatedItem(node);
            // No node and the application root both yield an argument with a null condition.
            if (item == null)
                return new EnableConditionEventArgs(commandType, (IEnableCondition)null);
            else if (item is IDisplayApplication)
                return new EnableConditionEventArgs(commandType, (IEnableCondition)null);
            else if (item is IEnableCondition)
                return new EnableConditionEventArgs(commandType, (IEnableCondition)item);
            else
                throw new ArgumentException("Type associated to passed node not supported by CreateEventArgument", "node");
        }

        /// <summary>Overrides NodeFactory.GetNodeIcon</summary>
        public override int GetNodeIcon(object associatedItem)
        {
            // Every enable condition uses icon index 1; any other item throws.
            if (associatedItem is IEnableCondition)
            {
                IEnableCondition ec = (IEnableCondition)associatedItem;
                return 1;
            }
            throw new NotImplementedException("Only IEnableCondition implemented on EnablingConditionNodeFactory ");
        }
    }
}
