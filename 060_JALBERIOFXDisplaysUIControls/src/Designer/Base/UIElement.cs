using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Shape placed on a <see cref="DisplayCanvas"/>; its area is in display cells.
    /// </summary>
    public abstract class UIElement
    {
        private Rectangle mArea;
        private bool mIsSelected = false;

        protected UIElement(int x, int y, int width, int height)
            : this(new Rectangle(x, y, width, height))
        {
        }

        protected UIElement(Rectangle area)
        {
            mArea = area;
        }

        public virtual Rectangle Area
        {
            get { return mArea; }
        }

        public void SetArea(Rectangle area)
        {
            mArea = area;
        }

        public virtual bool IsSelected
        {
            get { return mIsSelected; }
            set { mIsSelected = value; }
        }

        public virtual bool Contains(Point point)
        {
            return Area.Contains(point);
        }

        /// <summary>
        /// True when the dragged element would fall on this one.
        /// </summary>
        public virtual bool CanDrop(DragElement element)
        {
            return element.AssociatedElement != this && Area.IntersectsWith(element.Area);
        }

        public abstract void Draw(Canvas canvas);

        public virtual void MoveTo(int x, int y)
        {
            mArea.Location = new Point(x, y);
        }

        public void Offset(int deltaX, int deltaY)
        {
            MoveTo(Area.X + deltaX, Area.Y + deltaY);
        }

        public virtual void Align(Rectangle area, Alignment alignMode)
        {
            switch (alignMode)
            {
                case Alignment.Left: MoveTo(area.X, Area.Y); break;
                case Alignment.Top: MoveTo(Area.X, area.Y); break;
                case Alignment.Bottom: MoveTo(Area.X, area.Y + area.Height - Area.Height); break;
                case Alignment.Right: MoveTo(area.X + area.Width - Area.Width, Area.Y); break;
            }
        }
    }
}
