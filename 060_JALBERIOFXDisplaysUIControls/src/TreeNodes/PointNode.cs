/*
 * Tree node for a point that remembers the page hosting it, exposed as HostingPage, and labels
 * itself from the point's data label.
 */
using JALBERIO.Common.Displays.Points;

using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    class PointNode : CustomTreeNode<IPoint>
    {
        private IPage mOwnerPage = null;

        public IPage HostingPage { get { return mOwnerPage; } }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="page">Page hosting the point.</param>
        /// <param name="point">Reference to the point displayed.</param>
        public PointNode(IPage page, IPoint point) : base(point)
        {
            mOwnerPage = page;

            // A null or empty label is shown as "-", so the node never has blank text.
            Text = string.IsNullOrEmpty(point.DataPoint.PointLabel) ? "-": point.DataPoint.PointLabel;
            ImageIndex = 20;
            SelectedImageIndex = ImageIndex;
        }
    }
}
