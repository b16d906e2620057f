/*
 * A tree view node bound to one point. It takes its label from the point's LongName and uses the
 * two image indexes given for its normal and selected states. It keeps the change callback it is
 * given, and the N2Point property returns the stored point.
 */
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using Drawing = System.Drawing;

namespace JALBERIO.FXCommProN2.UI
{
    public class N2TreeNodeItem : TreeNode
    {
        private ICommProN2Point _N2Point = null;
        private PointHasChangedValueCallBack _PointHasChangedValue = null;

        public N2TreeNodeItem(ICommProN2Point Point, int imageIdx, int selImageIdx, PointHasChangedValueCallBack PointHasChangedValue)
        {
            this._N2Point = Point;
            this.ImageIndex = imageIdx;
            this.SelectedImageIndex = selImageIdx;
            this.Text = Point.LongName;
            this._PointHasChangedValue = PointHasChangedValue;
        }

        public ICommProN2Point N2Point
        {
            get { return _N2Point; }
        }
    }
}
