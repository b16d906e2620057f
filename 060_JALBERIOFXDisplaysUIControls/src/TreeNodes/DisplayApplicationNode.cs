/*
 * Creates a node for a display application, labeled "Application", using image index 0 for both
 * states, and expanded on construction.
 */
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    internal class DisplayApplicationNode : CustomTreeNode<IDisplayApplication>
    {
        #region Construction


        public DisplayApplicationNode(IDisplayApplication application)
            : base(application)
        {
            Text = "Application";
            ImageIndex = 0;
            SelectedImageIndex = 0;

            Expand();
        }

        #endregion // Construction
    }
}
