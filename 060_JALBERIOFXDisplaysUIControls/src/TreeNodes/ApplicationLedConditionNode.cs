/*
 * Wraps an LED condition in a tree node labelled with its name and drawn with image index 2,
 * selected or not.
 */
using JALBERIO.Common.Displays.Leds;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// redefining a node type.... 
    /// </summary>
    class ApplicationLedConditionNode : CustomTreeNode<ILedCondition>
    {
        internal ApplicationLedConditionNode(ILedCondition condition)
            : base(condition)
        {
            Text = condition.Name;
            ImageIndex = 2;
            SelectedImageIndex = ImageIndex;
        }
        /// <summary>
        /// Re-reads the condition's name so the label follows later changes to it.
        /// </summary>
        public void UpdateAssociationText()
        {
            Text = AssociatedItem.Name;
        }
    }
}
