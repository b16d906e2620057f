/*
 * Fills the control with a tree view that holds exactly one root node, whose text is the name of
 * the current ExplorerType value. The tree is built in the constructor with the default value
 * Events and rebuilt each time ExplorerType is set.
 */
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Explorer of a special feature (events, trends or schedulers): one node naming it.
    /// </summary>
    public class SpecialFeaturesExplorer : UserControl
    {
        private TreeView tvMain;
        private SpecialFeatures mExplorerType = SpecialFeatures.Events;

        public SpecialFeaturesExplorer()
        {
            tvMain = new TreeView();
            tvMain.Dock = DockStyle.Fill;
            Controls.Add(tvMain);
            FillTree();
        }

        public SpecialFeatures ExplorerType
        {
            get { return mExplorerType; }
            set
            {
                // Rebuilt even when the value is unchanged; the old node is cleared first, so
                // there is still exactly one node.
                mExplorerType = value;
                FillTree();
            }
        }

        private void FillTree()
        {
            tvMain.Nodes.Clear();
            tvMain.Nodes.Add(mExplorerType.ToString());
        }
    }
}
