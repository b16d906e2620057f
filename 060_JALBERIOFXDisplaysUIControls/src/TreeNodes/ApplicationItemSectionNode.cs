/*
 * Builds a tree node that heads a group of application items, setting its caption and icon from
 * the group type.
 */
using System;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// Tree node that represents a group of application items.
    /// </summary>
    class ApplicationItemSectionNode:System.Windows.Forms.TreeNode
    {
        
        /// <summary>
        /// Innits the node.
        /// </summary>
        /// <param name="groupType">The type of group the node respresents.</param>
        internal ApplicationItemSectionNode(ApplicationItemGroup groupType) 
        {
            // Four groups get fixed captions; any other group, Device included, leaves Text unset
            // for the second constructor to fill.
            switch (groupType)
            {
                case ApplicationItemGroup.VolatileInputs:
                    Text = "Volatile inputs";
                    break;
                case ApplicationItemGroup.PermanentInputs :
                    Text = "Permanents inputs";
                    break;
                case ApplicationItemGroup.Outputs :
                    Text = "Outputs";
                    break;
                case ApplicationItemGroup.ObjectOutputs:
                    Text = "Object Outputs";
                    break;

            }

            // Icon 8 for all non-device groups and 9 for Device; the selected icon matches, so it
            // does not change on selection.
            if (groupType != ApplicationItemGroup.Device)
                ImageIndex = 8;
            else
                ImageIndex = 9;

            SelectedImageIndex = ImageIndex;
            
                        
        }

        internal ApplicationItemSectionNode(ApplicationItemGroup groupType, string text): this(groupType)
        {
            // Overrides the caption set by the first constructor.
            Text = text;
           
        }
        
    }
}
