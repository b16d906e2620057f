/*
 * Builds tree nodes for application LEDs and maps selected nodes back to their items and to
 * ApplicationLedEventArgs. CreateTreeNode first defers to the base factory. Only when the base
 * factory returns null does it build an LED node with one child per LED condition. A condition
 * node resolves to the LED of its parent node, so commands issued on a condition act on the owning
 * LED.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays; 
using JALBERIO.Common.Displays.Leds;


namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    internal class ApplicationLedNodeFactory : NodeFactory<ApplicationLedEventArgs>
    {
        public override TreeNode CreateTreeNode(IDisplay display, object associatedItem)
        {
            // A null item is rejected before the base factory is consulted.
            if (associatedItem == null) throw new ArgumentNullException("associatedItem", "Parameter can't be null.");
            
            // First, let see if the based class implmenets the node factory for this kind of object.
            TreeNode node = base.CreateTreeNode(associatedItem);
            if (node != null)   
                return node;

                        
            // If not, try to build the tree nodes pertinent for this kind of item
            if (associatedItem is IApplicationLed)
            {
                IApplicationLed appLed = (IApplicationLed)associatedItem;
                ApplicationLedNode appLedNode = new ApplicationLedNode(display, appLed);
                if (appLed.LedConditions.Count > 0)
                {
                    foreach (ILedCondition condition in appLed.LedConditions)
                    {
                        ApplicationLedConditionNode condLedNode = new ApplicationLedConditionNode(condition);
                        appLedNode.Nodes.Add(condLedNode);    
                    }                    
                }
                return appLedNode;
            }


            // Unimplmemented associatedItem
            throw new ArgumentException("Cannot create a node from associated item: " + associatedItem.ToString());
        }
    


        public override object GetAssociatedItem(TreeNode node)
        {
            if (node == null) return null;
            if (node is DisplayApplicationNode) return ((DisplayApplicationNode)node).AssociatedItem;
            if (node is ApplicationLedNode) return ((ApplicationLedNode)node).AssociatedItem;
            // A condition node carries no item of its own here, so the item of its parent LED node
            // is returned instead.
            if (node is ApplicationLedConditionNode) return ((ApplicationLedNode)node.Parent).AssociatedItem; 
            throw new NotImplementedException("Item not yet implemented by GetAssocitedItem");
        }



        public override ApplicationLedEventArgs CreateEventArgument(CommandType commandType, TreeNode node)
        {
            object associatedItem = GetAssociatedItem(node);
            // A null node yields arguments that carry only the command type, with no item
            // attached.
            if (associatedItem == null || associatedItem is ILedCondition) return new ApplicationLedEventArgs(commandType);
            if (associatedItem is IDisplayApplication) return new ApplicationLedEventArgs(commandType, (IDisplayApplication)associatedItem);
            if (associatedItem is IApplicationLed) return new ApplicationLedEventArgs(commandType, (IApplicationLed)associatedItem);
            // Any other associated item type, for example one returned by a base-built node, is
            // rejected with an ArgumentException.
            throw new ArgumentException("Type associated to passed node not supported by CreateEventArgument", "node"); 	
        }


        /// <summary>
        /// Every LED maps to icon index 1; any other item type throws.
        /// </summary>
        public override int GetNodeIcon(object associatedItem)
        {
            if (associatedItem is IApplicationLed)
            {
                IApplicationLed appLed = (IApplicationLed)associatedItem;

                return 1;
            }
            throw new NotImplementedException("Only IApplicationLed implemented...");
        }
    }
}
