using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// Tree node that represents the visual hierarchy info
    /// in a account.
    /// </summary>
    class AccountNode:CustomTreeNode<IAccount>
    {
        
        internal AccountNode(IAccount account): base(account) 
        {
            // Requires a non-null account; the name is read once, so later renames do not update
            // the node.
            Text = account.Name;
            ImageIndex = 1;
            SelectedImageIndex = ImageIndex;

        }
        
    }
}
