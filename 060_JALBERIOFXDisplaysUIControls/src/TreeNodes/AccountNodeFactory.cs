/*
 * Turns account objects into tree nodes and back, and builds the AccountEventArgs for commands
 * issued on those nodes. CreateTreeNode lets the base NodeFactory try first and falls back to an
 * AccountNode only for an IAccount the base did not handle. GetAssociatedItem recovers the object
 * from application and account nodes. CreateEventArgument then uses that object to decide whether
 * the argument carries an account.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    internal class AccountNodeFactory : NodeFactory<AccountEventArgs >
    {
        public override TreeNode CreateTreeNode(object associatedItem)
        {
            // A null item is rejected before the base factory is asked.
            if (associatedItem == null)
                throw new ArgumentNullException("associatedItem", "Parameter can't be null.");

            TreeNode node = base.CreateTreeNode(associatedItem);

            // A node from the base wins. Only when the base returns null is an IAccount wrapped in
            // an AccountNode, and any other item falls through to the exception below.
            if (node == null)
            {
                if (associatedItem is IAccount)
                {
                    IAccount aAccount = (IAccount)associatedItem;
                    AccountNode accountNode = new AccountNode(aAccount);
                    return accountNode;
                }
            }
            else
                return node;

            throw new ArgumentException("Cannot create a node from associated item: " + associatedItem.ToString());
        }


        public override object GetAssociatedItem(TreeNode node)
        {
            // Nodes of any other type throw instead of returning null.
            if (node == null)
                return null;
            else if (node is DisplayApplicationNode)
                return ((DisplayApplicationNode)node).AssociatedItem;
            else if (node is AccountNode)
                return ((AccountNode)node).AssociatedItem;
            else
                throw new NotImplementedException("Item not yet implemented by GetAssocitedItem");
        }


        public override AccountEventArgs CreateEventArgument(CommandType commandType, TreeNode node)
        {
            object aAssociatedItem = this.GetAssociatedItem(node);

            // No node and an application node both yield an argument with a null account.
            if (aAssociatedItem == null)
                return new AccountEventArgs(commandType, null);
            else if (aAssociatedItem is IDisplayApplication)
                return new AccountEventArgs(commandType, null);
            else if (aAssociatedItem is IAccount)
                return new AccountEventArgs(commandType, (IAccount)aAssociatedItem);
            else
                throw new ArgumentException("Type associated to passed node not supported by CreateEventArgument", "node");
        }

        public override int GetNodeIcon(object associatedItem)
        {
            // Every account gets the same AccountLevel icon, and the account's own data is not
            // read.
            if (associatedItem is IAccount)
            {
                IAccount account = (IAccount)associatedItem;

                return (int)TreeViewIcon.AccountLevel;
            }
            else
                throw new NotImplementedException("Only IAccount implemented...");
        }
    }
}
