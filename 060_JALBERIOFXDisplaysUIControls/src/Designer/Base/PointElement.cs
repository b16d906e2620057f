/*
 * Canvas elements for points. PointElement draws one localized label at that label's current
 * location and keeps the two in step both ways: MoveTo moves the label too, and
 * UpdatePointAssociation pulls the location and text back from the label. ContainerPointElement
 * groups the element for the point's label and, when there is one, the element for its value
 * label, and it forwards updates to each. ContainerSegmentPointElement changes only how that group
 * is drawn.
 */
using JALBERIO.Common.Displays.Points;
using JALBERIO.FX.Displays.UI.Controls.Designer.Base;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// One label of a point (its text or its value) drawn at the label's location.
    /// </summary>
    public class PointElement : TextElement, IPointElement
    {
        private IPoint mPoint;
        private ILocalizedLabel mLabel;

        public PointElement(IPoint point, ILocalizedLabel label)
            : base(label.CurrentLocation.X, label.CurrentLocation.Y, label.Value)
        {
            mPoint = point;
            mLabel = label;
        }

        public IPoint AssociatedPoint
        {
            get { return mPoint; }
        }

        public ILocalizedLabel Label
        {
            get { return mLabel; }
        }

        /// <summary>
        /// Moving the element moves the label of the point.
        /// </summary>
        public override void MoveTo(int x, int y)
        {
            base.MoveTo(x, y);
            mLabel.Move(x, y);
        }

        public void UpdatePointAssociation()
        {
            // Calls base.MoveTo instead of the override, so syncing from the label does not write
            // the same position back into the label.
            base.MoveTo(mLabel.CurrentLocation.X, mLabel.CurrentLocation.Y);
            Text = mLabel.Value;
        }
    }

    /// <summary>
    /// A point shown as its label and its value.
    /// </summary>
    public class ContainerPointElement : ContainerElement, IPointElement
    {
        private IPoint mPoint;

        public ContainerPointElement(IPoint point)
        {
            mPoint = point;
            // The label element is always first; the value label element is added second, and only
            // when the point has a value label.
            Elements.Add(CreateElement(point, point.PointLabel));
            if (point.PointValueLabel != null)
                Elements.Add(CreateElement(point, point.PointValueLabel));
        }

        /// <summary>
        /// Subclasses can override this to build a different element for each label.
        /// UpdatePointAssociation casts every child to IPointElement, so the result must implement
        /// it or the update throws InvalidCastException.
        /// </summary>
        protected virtual UIElement CreateElement(IPoint point, ILocalizedLabel label)
        {
            return new PointElement(point, label);
        }

        public IPoint AssociatedPoint
        {
            get { return mPoint; }
        }

        public void UpdatePointAssociation()
        {
            foreach (UIElement element in Elements)
                ((IPointElement)element).UpdatePointAssociation();
        }
    }

    /// <summary>
    /// A point of a segment display: its value runs along the row (horizontal) or is stacked
    /// one character per row.
    /// </summary>
    public class ContainerSegmentPointElement : ContainerPointElement
    {
        private bool mIsHorizontal;
        private bool mReadOnly;

        public ContainerSegmentPointElement(IPoint point, bool isHorizontal, bool readOnly)
            : base(point)
        {
            mIsHorizontal = isHorizontal;
            mReadOnly = readOnly;
        }

        public bool IsHorizontal
        {
            get { return mIsHorizontal; }
        }

        public bool ReadOnly
        {
            get { return mReadOnly; }
        }

        public override void Draw(Canvas canvas)
        {
            if (mIsHorizontal)
            {
                base.Draw(canvas);
                return;
            }

            // The vertical layout requires every child to be a TextElement. Each character is
            // drawn one row below the previous one, starting at the element's top-left cell. For
            // example, the text "AB" at cell (3, 1) puts A at (3, 1) and B at (3, 2).
            foreach (UIElement element in Elements)
            {
                TextElement text = (TextElement)element;
                for (int i = 0; i < text.Text.Length; i++)
                    canvas.DrawText(canvas.Graphics, canvas.TextColor, text.Text.Substring(i, 1), text.Area.X, text.Area.Y + i);
            }
        }
    }
}
