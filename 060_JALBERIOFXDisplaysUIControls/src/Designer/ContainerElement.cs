using System;
using System.Collections.Generic;
using System.Drawing;
using JALBERIO.FX.Displays.UI.Controls.Designer.Base;


namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// UIElement that is associated to a container char.
    /// It is a composition of elements which are mapped to objects.
    /// For example a Container char is a container of date time, dates.
    /// </summary>
    public class ContainerElement:UIElement,IFittable
    {

       

        /// <summary>
        /// A flag that indicates if the container is selected.
        /// </summary>
        bool mIsSelected = false;

        /// <summary>
        /// The elements of the container.
        /// </summary>
        UIElementCollection mElements;


        /// <summary>
        /// Creates a ContainerElement
        /// </summary>
        public ContainerElement()
            : base(-1, -1,-1,-1)
        {
            // The base receives -1 for every coordinate because Area and Contains are computed
            // from the child elements.
            mElements = new UIElementCollection();
        }

        /// <summary>
        /// Creates a ContainerElement containing the given elements.
        /// </summary>
        public ContainerElement(int x, int y, List<UIElement> elements)
            : this()
        {
            foreach (var element in elements)
            {
                mElements.Add(element);
            }
            
        }

        /// <summary>
        /// Gets the area of the container element.
        /// </summary>
        public override System.Drawing.Rectangle Area
        {
	        get 
	        { 
                // Assumes at least one element; an empty container throws here.
                Rectangle area = Elements[0].Area;

                foreach (UIElement element in Elements)
                {
                    area = Rectangle.Union(area, element.Area);
                }

                return area;
            }
        }

        /// <summary>
        /// Gets or sets a value that indicates if the container is selected.
        /// </summary>
        public override bool IsSelected
        {
	        get 
	        { 
                return mIsSelected;
            }
	        set 
	        {
                // Selection is passed down so every child draws in the same selected state as the
                // container.
                mIsSelected = value;
                foreach (UIElement element in Elements)
                {
                    element.IsSelected = value;
                }
            }
        }

        /// <summary>
        /// Returns true if the point is included in one of the elements
        /// of the container.
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public override bool Contains(Point point)
        {
            foreach (UIElement uiElement in Elements)
            {
                if (uiElement.Contains(point))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Gets the collection of elements.
        /// </summary>
        public UIElementCollection Elements
        {
            get { return mElements; }
        }

        /// <summary>
        /// Gets the element which includes the specified point 
        /// or null if there is not an element at the point.
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public UIElement GetContainedElement(Point point)
        {
            foreach (UIElement uiElement in Elements)
            {
                if (uiElement.Contains(point))
                    return uiElement;
            }

            return null;
        }

        /// <summary>
        /// Returns true if the element can be dropped in.
        /// If the element is a ContainerDragElement the rule
        /// is applied between the intersection of the containers.
        /// Otherwise the rule is applied between every element of the
        /// container and the given drag element.
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        public override bool CanDrop(DragElement element)
        {
            //if the element to be dragged in is a container the the elements
            //are checked between them.
            var containerElement = element as ContainerDragElement;

            if (containerElement==null)
            {
                //check if there is intersection between every
                //element of the container and the drop element,
                //skipping the element associated to the drop element.
                foreach (UIElement item in Elements)
                {
                    UIElement element1 = item;
                    if(element1==element.AssociatedElement)
                        continue;

                    if (element1.Area.IntersectsWith(element.Area))
                        return true;
                }

            }
            else //the container is being dragged in
            {
                //for each of the dragged elements
                //for each of the current elements

                foreach (var dragged in containerElement.DraggedElements)
                {
                    foreach (var item in Elements)
                    {
                        UIElement element1 = item;

                        //if there is an intersection return true.
                        if (element1.Area.IntersectsWith(dragged.Area))
                            return true;
                    }
                }
                

            }

            

            return false;
        }

        /// <summary>
        /// Draws the elements on the provided canvas.
        /// </summary>
        public override void Draw(Canvas canvas)
        {
            foreach (UIElement uiElement in mElements)
            {
                uiElement.Draw(canvas);
            }
        }

        public override void MoveTo(int x, int y)
        {
            // Left empty on purpose of the override: the container does not move as a whole; its
            // children are placed by Align and Fit.
            return;          
        }

        /// <summary>
        /// Pads all the items (text). Moves them towards each
        /// other.
        /// First move each one to its minimum and after that move the
        /// items so they do not overlap.
        /// The first element is moved to the left edge of the area.
        /// </summary>
        private bool PadSpaces(Rectangle clientArea)
        {
            // Layout rule: first child at x=0, last child flush right, second child one pixel left
            // of the last. Example with width 100 and widths 30, 20, 25: x=0, 54, 75, with free
            // pixels from 31 on.
            int count = Elements.Count;

            bool strechable=true;

            var item = Elements[0];
            int position = 0;
            int y_pos = item.Area.Y;
            item.MoveTo(position, y_pos);

            // The first free x after the first element, keeping a one-pixel gap.
            int left_pos = position + item.Area.Width + 1;

            int rightPos = 0;

            //strechable if the left_pos is not bigger than the width.
            strechable = left_pos <= clientArea.Width;

            

            // Pad the last element of the container.
            if (count > 1)
            {
                item = Elements[count - 1];

                position = clientArea.Width - item.Area.Width;
                y_pos = item.Area.Y;
                item.MoveTo(position, y_pos);

                // It fits only while the right-placed element starts beyond the first element's
                // free edge.
                strechable = position > left_pos;
                rightPos = position;
                
            }


            // We want the two elements to be a space between
            // them, therefore we should take into account
            // and add it to other calculations.
            if (count > 2)
            {
                item = Elements[1];
                position = rightPos - 1 - item.Area.Width;
                y_pos = item.Area.Y;
                item.MoveTo(position, y_pos);

                strechable = position > left_pos;
            }

            return strechable;
                        
        }

        /// <summary>
        /// Align elements based on the alignment modes.
        /// </summary>
        public override void Align(System.Drawing.Rectangle area, Alignment alignMode)
        {
            int offsetX = 0;
            int offsetY = 0;

            Rectangle rightMost;
            Rectangle bottomMost;
            
            // Left and Top move all children by the offset of the first child, keeping their
            // relative layout.
            var firstElement=Elements[0];                

            //gets the normal difference in x.
            int x = area.X - firstElement.Area.X;

            //gets the normal difference in y.
            int y = area.Y - firstElement.Area.Y;

            //gets the deltaX to the outter right element
            if (alignMode == Alignment.Right)
            {
                rightMost = GetRightMost();

                offsetX = (area.X + area.Width) - (rightMost.X + rightMost.Width);
            }

            //gets the deltaY to the outter bottom element.
            if (alignMode == Alignment.Bottom)
            {
                bottomMost = GetBottomMost();
                offsetY = (area.Y + area.Height) - (bottomMost.Y + bottomMost.Height);
            }

            foreach (UIElement item in Elements)
            {
                switch (alignMode)
                {
                    case Alignment.Left: item.Offset(x,0); break;
                    case Alignment.Top: item.Offset(0, y); break;
                    case Alignment.Bottom: item.Offset(0, offsetY); break;
                    case Alignment.Right: item.Offset(offsetX, 0); break;
                }
            }
        }

 
        /// <summary>
        /// Gets the outer right element
        /// </summary>
        private System.Drawing.Rectangle GetRightMost()
        {
            // Starts from an empty rectangle at 0,0, so elements lying wholly at negative
            // coordinates are never picked.
            Rectangle area = System.Drawing.Rectangle.Empty;

            foreach (var item in Elements)
            {
                if ((item.Area.X + item.Area.Width) > (area.X + area.Width))
                    area = item.Area;
            }

            return area;
        }

        /// <summary>
        /// Gets the outer bottom element
        /// </summary>
        private System.Drawing.Rectangle GetBottomMost()
        {
            Rectangle area = System.Drawing.Rectangle.Empty;

            foreach (var uiElement in Elements)
            {
                if ((uiElement.Area.Y + uiElement.Area.Height) > (area.Y + area.Height))
                    area = uiElement.Area;
            }

            return area;
        }

        /// <summary>
        /// Fits the elements in the container based on the elements.
        /// First space the elements so they fit in the clientArea.
        /// If they still do not fit remove characters from the first
        /// element one by one until they do.
        /// </summary>
        public void Fit(Rectangle clientArea)
        {
            // A single element needs no spacing; with none, Elements[0] throws in PadSpaces.
            if (Elements.Count == 1)
                return;

            //Decorate the text.
            bool strechable = PadSpaces(clientArea);

            if (strechable)
                return;

            // Only text can be shortened; a non-text first element is left as spaced.
            TextElement firstElement = Elements[0] as TextElement;

            if (firstElement == null)
                return;

            //Try to remove characters from the first element
            //until it fits completely.
            for (int i = firstElement.Text.Length - 1; i > 0; i--)
            {
                String text = firstElement.Text.Substring(0, i);

                firstElement.Text = text;

                if (PadSpaces(clientArea))
                    return;

            }

        }
    }
}
