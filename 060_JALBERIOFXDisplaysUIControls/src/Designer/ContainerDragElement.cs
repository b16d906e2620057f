/*
 * Drags all children of a container element as a group: the constructor wraps each child in a
 * SingleDragElement with the same allowed drag mode. Bounds checks, offsets, commits and drawing
 * are forwarded to every wrapper, a move is allowed only if every child allows it, and Commit
 * writes each child's dragged position back to its element.
 */
using System.Drawing;
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.FX.Displays.UI.Controls;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public class ContainerDragElement : DragElement
    {
        List<SingleDragElement> mDragElements = new List<SingleDragElement>();
        UIElementDragMode mAllowedDragMode = UIElementDragMode.Both;

        public ContainerDragElement(ContainerElement associatedElement,
            UIElementDragMode allowedDragMode)
            : base(associatedElement)
        {
            mAllowedDragMode = allowedDragMode;
            foreach (UIElement element in associatedElement.Elements)
            {
                SingleDragElement e = new SingleDragElement(element, allowedDragMode);
                mDragElements.Add(e);
            }
        }

        public override Rectangle Area
        {
            get
            {
                // Indexes the first child, so a container with no children throws
                // ArgumentOutOfRangeException. Areas (0,0,10,10) and (20,5,10,10) unite to
                // (0,0,30,15).
                Rectangle area = DraggedElements[0].Area;

                foreach (UIElement u in DraggedElements)
                {
                    area = Rectangle.Union(area, u.Area);
                }

                return area;
            }
        }
        
        /// <summary>
        /// Every child is tested with the same delta and bounds; the first refusal ends the check.
        /// </summary>
        public override bool CanOffsetTo(int deltaX, int deltaY, Rectangle bounds)
        {
            foreach (SingleDragElement e in mDragElements)
            {
                if (!e.CanOffsetTo(deltaX, deltaY, bounds))
                    return false;
            }
            return true;
        }        

        /// <summary>
        /// Moves each child's drag area without any bounds check; CanOffsetTo is the separate check
        /// for that.
        /// </summary>
        public override void OffsetTo(int deltaX, int deltaY)
        {
            foreach (SingleDragElement e in mDragElements)
            {
                e.Offset(deltaX, deltaY);
            }
        }

        public override void Commit()
        {
            foreach (SingleDragElement e in mDragElements)
            {
                e.AssociatedElement.MoveTo(e.Area.X, e.Area.Y);
            }
        }

        /// <summary>
        /// Draws one drag rectangle per child rather than one for the union in Area.
        /// </summary>
        public override void Draw(Canvas canvas)
        {
            foreach (SingleDragElement e in mDragElements)
            {
                canvas.DrawDragRectangle(canvas.Graphics, e.Area, true);
            }
        }

        public List<SingleDragElement> DraggedElements { get { return mDragElements; } }
    }
}
