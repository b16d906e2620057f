/*
 * Maps between language-editor tree nodes and the objects behind them. The base factory gets the
 * first try at building a node, and a LanguageNode is built only for an IApplicationLanguage.
 * GetAssociatedItem reads the object back from application or language nodes, and
 * CreateEventArgument uses it to build LanguageEventArgs for a command, with a language only when
 * the node holds one.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// creates language nodes...
    /// </summary>
    class LanguageNodeFactory : NodeFactory<LanguageEventArgs>
    {
        /// <summary>
        /// creates a node bound to the passed item...
        /// </summary>
        /// <param name="associatedItem"></param>
        /// <returns></returns>
        public override TreeNode CreateTreeNode(Object associatedItem)
        {
            if (associatedItem == null)
                throw new ArgumentNullException("associatedItem", "Parameter can't be null.");
            //---
            TreeNode retVal = base.CreateTreeNode(associatedItem);
            // A non-null node from the base factory is returned as is; the language case is tried
            // only when the base returns null.
            if (retVal == null)
            {
                // Any other item type leaves retVal null and reaches the ArgumentException below.
                if (associatedItem is IApplicationLanguage)
                {
                    IApplicationLanguage applicationLanguage = (IApplicationLanguage)associatedItem;
                    retVal = new LanguageNode(applicationLanguage);
                }
            }
            else
                return retVal;
            //---
            if (retVal != null)
            {
                return retVal;
            }
            //---
            throw new ArgumentException("Cannot create a node from associated item: " + associatedItem.ToString());
        }
        /// <summary>
        /// gets language object assiated to passed node...
        /// </summary>
        /// <param name="node"></param>
        /// <returns></returns>
        public override Object GetAssociatedItem(TreeNode node)
        {
            // A null node yields null instead of throwing; any node other than an application or
            // language node throws NotImplementedException.
            if (node == null) return null;                
            else if (node is DisplayApplicationNode) return ((DisplayApplicationNode)node).AssociatedItem;
            else if (node is LanguageNode) return ((LanguageNode)node).AssociatedItem;
            else
                throw new NotImplementedException("Item not yet implemented by LanguageNodeFactory:GetAssocitedItem");
        }
        /// <summary>
        /// creates command based on passed type...
        /// </summary>
        /// <param name="commandType"></param>
        /// <param name="node"></param>
        /// <returns></returns>
        public override LanguageEventArgs CreateEventArgument(CommandType commandType, TreeNode node)
        {
            // Unknown node types already throw inside GetAssociatedItem, before the type checks
            // below.
            Object associatedItem = GetAssociatedItem(node);
            // A null node and an application item both give an argument carrying only the command
            // type; a language item also carries that language.
            if ((associatedItem == null) || associatedItem is IDisplayApplication)
                return new LanguageEventArgs(commandType);
            else if (associatedItem is IApplicationLanguage)
                return new LanguageEventArgs(commandType, (IApplicationLanguage)associatedItem);
            else
                throw new ArgumentException("Type associated to passed node not supported by LanguageNodeFactory:CreateEventArgument", "node");
        }
        /// <summary>
        /// workaround for icon index...
        /// </summary>
        /// <param name="associatedItem"></param>
        /// <returns></returns>
        public override Int32 GetNodeIcon(Object associatedItem)
        {
            // Only languages have an icon here; any other item throws instead of getting a default
            // index.
            if(associatedItem is IApplicationLanguage)
                return 1;
            //---
            throw new NotImplementedException("Only IApplicationLanguage implemented...");
        }
    }
}
