using JALBERIO.Common.Displays.Folders;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// associates an enable condition to a tree node...
    /// </summary>
    /// <remarks>
    /// note: bind node image to mark folders...
    /// </remarks>
    class EnableConditionNode : CustomTreeNode<IEnableCondition>
    {
        /// <summary>
        /// constructor. inits the object for a valid enable condition 
        /// and selects the folder image...
        /// </summary>
        /// <param name="enableCondition"></param>
        internal EnableConditionNode(IEnableCondition enableCondition)
            : base(enableCondition)
        {
            Text = enableCondition.Name;
            ImageIndex = 1;
            // Selected image mirrors the normal one so the icon does not change on selection.
            SelectedImageIndex = ImageIndex;
        }
    }
}
