/*
 * Adds editing behaviour to a DisplayCanvas. Left-button mouse moves either drag the selected
 * elements through a DragEngine or stretch a rubber-band SelectionRectangle when nothing is
 * selected. Mouse up raises the click events, then ends whichever of the two is active.
 * mBlockSelection being non-null and mDragEngine.IsDragging are the shared state that routes each
 * mouse event. Align and Fit act on SelectedElements, and ShiftDown and CanShiftDown move elements
 * lying below the last click location.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public partial class DisplaySurface : DisplayCanvas
    {
        // Public methods and properties

        public DisplaySurface()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Passed to the drag engine only when a drag begins, so it is read once per drag.
        /// </summary>
        [System.ComponentModel.Category("Custom")]
        public bool AllowOverlap
        {
            get { return mAllowOverlap; }
            set { mAllowOverlap = value; }
        }

        /// <summary>
        /// Drag mode used only when a single child is dragged out of a container with Control held.
        /// </summary>
        [System.ComponentModel.Category("Custom")]
        public UIElementDragMode ContainedElementDragMode
        {
            get { return mContainedElementDragMode; }
            set { mContainedElementDragMode = value; }
        }

        /// <summary>
        /// Drag mode used for ordinary elements and for whole containers.
        /// </summary>
        [System.ComponentModel.Category("Custom")]
        public UIElementDragMode ElementDragMode
        {
            get { return mElementDragMode; }
            set { mElementDragMode = value; }
        }

        /// <summary>
        /// Nothing happens unless at least two elements are selected.
        /// </summary>
        public void Align(Alignment alignMode)
        {
            if (SelectedElements.Count > 1)
            {
                bool canDrag;
                // The first selected element is the reference the others are aligned to.
                UIElement baseElement = SelectedElements[0];

                for (int i = 1; i < SelectedElements.Count; i++)
                {
                    UIElement element = SelectedElements[i];

                    // this won't ever happen, but put it in there
                    // anyway just in case...
                    if (element == baseElement)
                        continue;

                    switch (alignMode)
                    {
                        case Alignment.Left:
                            // CanMoveTo checks the target position against ClientArea first, and
                            // an element that would leave it is skipped without notice;
                            // element.Align then performs the actual move.
                            canDrag = CanMoveTo(element, baseElement.Area.X, element.Area.Y);
                            if (canDrag)
                                element.Align(baseElement.Area, Alignment.Left);
                            break;

                        case Alignment.Top:
                            canDrag = CanMoveTo(element, element.Area.X, baseElement.Area.Y);
                            if (canDrag)
                                element.Align(baseElement.Area, Alignment.Top);
                            break;

                        case Alignment.Bottom:
                            // Target Y puts both bottom edges level: a base at Y 10 with height 40
                            // and an element of height 15 gives 10 + 40 - 15 = 35.
                            canDrag = CanMoveTo(element, element.Area.X, baseElement.Area.Y + baseElement.Area.Height - element.Area.Height);
                            if (canDrag)
                                element.Align(baseElement.Area, Alignment.Bottom);
                            break;

                        case Alignment.Right:
                            // Target X puts both right edges level: a base at X 20 with width 100
                            // and an element of width 30 gives x = 90.
                            int x = (baseElement.Area.X + baseElement.Area.Width) - element.Area.Width;
                            canDrag = CanMoveTo(element, x, element.Area.Y);
                            if (canDrag)
                                element.Align(baseElement.Area, Alignment.Right);
                            break;
                    }

                }

                Invalidate();
            }
        }

        /// <summary>
        /// Only selected elements implementing IFittable respond, each fitting itself to
        /// ClientArea; the repaint happens only if at least one did.
        /// </summary>
        public void Fit()
        {
            bool didFit = false;

            foreach (UIElement element in SelectedElements)
            {
                IFittable fittable = element as IFittable;

                if (fittable != null)
                {
                    fittable.Fit(ClientArea);
                    didFit = true;
                }
            }

            if (didFit == true)
                Invalidate();
        }

        // Non-public methods and properties

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);

            try
            {
                // Graphics is exposed for the duration of painting so element.Draw(this) can use
                // it; the finally block clears it so no stale Graphics outlives the paint event.
                Graphics = pe.Graphics;

                // Dragged elements are drawn after the base painting and the selection rectangle
                // last, so both appear on top.
                if (mDragEngine.IsDragging == true)
                {
                    foreach (UIElement element in mDragEngine)
                    {
                        element.Draw(this);
                    }
                }

                if (mBlockSelection != null)
                    mBlockSelection.Draw(this);
            }
            finally
            {
                Graphics = null;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            // Only left-button moves act. An active block selection takes priority; otherwise the
            // first move starts a drag or block selection and later moves continue it.
            if (e.Button == MouseButtons.Left)
            {
                if (mBlockSelection != null)
                {
                    DragBlockSelection(e);
                }
                else if (mDragEngine.IsDragging == false)
                {
                    BeginDrag(e);
                }
                else
                {
                    DragElements(e);
                }
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            // Click events fire before the drag or block selection is finished, so handlers still
            // see the selection as it was before EndBlockSelection adds to it.
            if (e.Button == MouseButtons.Right)
                OnMouseRightClick(e);
            if (e.Button == MouseButtons.Left)
                OnMouseLeftClick(e);

            // EndDrag is reached for any button when no block selection exists, but it does
            // nothing unless a drag is running.
            if (mBlockSelection != null)
                EndBlockSelection();
            else
                EndDrag(e);
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            Focus();
        }

        public event EventHandler<SurfaceMouseEventArgs> MouseRightClick;

        protected void OnMouseRightClick(MouseEventArgs e)
        {
            if(MouseRightClick != null)
            {
                // Hit testing runs only when there are subscribers; the element under the
                // hit-tested point and whether more than one element was selected go into the
                // event arguments.
                Point p = HitTest(e.X, e.Y);
                DisplayArea area = HitTestCanvasArea(e.X, e.Y);

                UIElement element = GetElement(p, false, false);
                bool wasMultiSelect=(SelectedElements.Count > 1);

                SurfaceMouseEventArgs args = new SurfaceMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, area, p, element, wasMultiSelect);
                MouseRightClick(this, args);
            }
        }

        public event EventHandler<SurfaceMouseEventArgs> MouseLeftClick;

        protected void OnMouseLeftClick(MouseEventArgs e)
        {
            if (MouseLeftClick != null)
            {
                // Same hit testing and arguments as the right-click event.
                Point p = HitTest(e.X, e.Y);
                DisplayArea area = HitTestCanvasArea(e.X, e.Y);

                UIElement element = GetElement(p, false, false);
                bool wasMultiSelect = (SelectedElements.Count > 1);

                SurfaceMouseEventArgs args = new SurfaceMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, area, p, element, wasMultiSelect);
                MouseLeftClick(this, args);
            }
        }

        /// <summary>
        /// Passed as a delegate to the drag engine when a drag begins; derived classes override it
        /// to veto a drag, and the base accepts every one.
        /// </summary>
        protected virtual bool OnQueryConfirmDrag(DragElement element)
        {
            return true;
        }

        protected void ShiftDown(int rows)
        {
            // Elements whose top is at or above this Y are moved; containers are not offset
            // themselves, only their children.
            int mouseY = MouseClickLocation.Y;

            foreach (UIElement element in UIElements)
            {
                ContainerElement container = element as ContainerElement;
                if (container != null)
                {
                    foreach (UIElement child in container.Elements)
                    {
                        // An element that would pass DisplaySize.Height stays put, so calling
                        // CanShiftDown first keeps the shift all-or-nothing.
                        ShiftElementDown(child, mouseY, rows);
                    }
                }
                else
                    ShiftElementDown(element, mouseY, rows);
            }

            Invalidate();
        }

        protected bool CanShiftDown(int rows)
        {
            // Returns false as soon as any qualifying element would overflow; elements above the
            // click row always pass.
            int mouseY = MouseClickLocation.Y;

            foreach (UIElement element in UIElements)
            {
                ContainerElement container = element as ContainerElement;
                if (container != null)
                {
                    foreach (UIElement child in container.Elements)
                    {
                        if (TryShiftElementDown(child, mouseY, rows) == false)
                            return false;
                    }
                }
                else
                {
                    if (TryShiftElementDown(element, mouseY, rows) == false)
                        return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Non-null only while a rubber-band selection is in progress.
        /// </summary>
        private SelectionRectangle mBlockSelection = null;
        private DragEngine mDragEngine = new DragEngine();

        private bool mAllowOverlap = true;
        private UIElementDragMode mContainedElementDragMode = UIElementDragMode.Horizontal;
        private UIElementDragMode mElementDragMode = UIElementDragMode.Both;

        private void BeginDrag(MouseEventArgs e)
        {
            Point mouse = HitTest(e.X, e.Y);

            // With nothing selected, a left-button drag becomes a block selection instead.
            if (SelectedElements.Count > 0)
            {
                // The engine is started before elements are added to it.
                mDragEngine.BeginDrag(mouse, AllowOverlap, new DragEngine.QueryDragConfirm(OnQueryConfirmDrag));
                int total = SelectedElements.Count;

                foreach (UIElement element in SelectedElements)
                {
                    ContainerElement container = element as ContainerElement;

                    if (container != null)
                    {
                        // Control held with exactly one selected container drags only the child
                        // under the mouse; if no child is there, the method returns without adding
                        // anything.
                        if ((Control.ModifierKeys & Keys.Control) != 0 && (total == 1))
                        {
                            UIElement child = GetElement(mouse, true);

                            if (child == null)
                                return;

                            SingleDragElement drag = new SingleDragElement(child, ContainedElementDragMode);
                            mDragEngine.Add(drag);
                        }
                        else
                        {
                            ContainerDragElement drag = new ContainerDragElement(container, ElementDragMode);
                            mDragEngine.Add(drag);
                        }
                    }
                    else
                    {
                        SingleDragElement drag = new SingleDragElement(element, ElementDragMode);
                        mDragEngine.Add(drag);
                    }
                }
            }
            else
                BeginBlockSelect(mouse);
        }

        private void DragElements(MouseEventArgs e)
        {
            Point p = HitTest(e.X, e.Y);

            // MoveRelative reports whether the new position was accepted within ClientArea; the No
            // cursor signals a rejected position.
            Cursor.Current = (mDragEngine.MoveRelative(p, ClientArea) == true)
                ? Cursors.Default
                : Cursors.No;

            Invalidate();
        }

        private void EndDrag(MouseEventArgs e)
        {
            if (mDragEngine.IsDragging == true)
            {
                Point p = HitTest(e.X, e.Y);

                // The surface is handed to the engine so it can commit the drag.
                mDragEngine.EndDrag(this);

                // force the surface to invalidate (cheap)
                // and make it paint the elements again (expensive)
                Invalidate();
            }
        }

        private void BeginBlockSelect(Point startingPoint)
        {
            mBlockSelection = new SelectionRectangle(startingPoint);
            Invalidate();
        }

        private void DragBlockSelection(MouseEventArgs e)
        {
            Point p = HitTest(e.X, e.Y);
            mBlockSelection.Resize(p);
            Invalidate();
        }

        /// <summary>
        /// Matches are added to the current selection, which is not cleared first.
        /// </summary>
        private void EndBlockSelection()
        {
            foreach (UIElement element in UIElements)
            {
                ContainerElement container = element as ContainerElement;

                if (container != null)
                {
                    foreach (UIElement child in container.Elements)
                    {
                        // A container is selected when any one of its children lies fully inside
                        // the rectangle; the break stops after the first match.
                        if (mBlockSelection.Area.Contains(child.Area))
                        {
                            container.IsSelected = true;
                            SelectedElements.AddUnique(container);
                            break;
                        }
                    }
                }
                else
                {
                    // Ordinary elements must lie fully inside the rectangle.
                    if (mBlockSelection.Area.Contains(element.Area))
                    {
                        element.IsSelected = true;
                        SelectedElements.AddUnique(element);
                    }
                }

            }

            // Clearing this ends block mode, so the next mouse up goes to EndDrag.
            mBlockSelection = null;

            Invalidate();
        }

        /// <summary>
        /// For a container, x and y are the new position of its first child, and each child keeps
        /// its offset from that child: with the first child at (10,5), another at (30,5) and x = 0,
        /// the other lands at X 20. The container must have at least one child.
        /// </summary>
        private bool CanMoveTo(UIElement element, int x, int y)
        {
            ContainerElement container = element as ContainerElement;

            if (container != null)
            {
                int referenceX = container.Elements[0].Area.X;
                int referenceY = container.Elements[0].Area.Y;

                foreach (UIElement child in container.Elements)
                {
                    int xx = x + (child.Area.X - referenceX);
                    int yy = y + (child.Area.Y - referenceY);
                    Rectangle rect = new Rectangle(xx, yy, child.Area.Width, child.Area.Height); 
                    if (ClientArea.Contains(rect) == false)
                    {
                        return false;
                    }
                }

                return true;
            }
            else
            {
                Rectangle client = new Rectangle(x, y, element.Area.Width, element.Area.Height);
                return ClientArea.Contains(client);
            }
        }

        private void ShiftElementDown(UIElement element, int y, int rows)
        {
            // Moves the element only if its top is at or below y and the shifted bottom still fits
            // within DisplaySize.Height: with height 64, Y 50, element height 10 and 5 rows, 65 >
            // 64 so it stays.
            if(element.Area.Y >= y && 
                (element.Area.Y + rows + element.Area.Height) <= DisplaySize.Height)
            {
                element.Offset(0, rows);
            }
        }

        private bool TryShiftElementDown(UIElement element, int y, int rows)
        {
            // Mirrors ShiftElementDown's test: true for elements above y, which are not moved, and
            // for those that still fit after moving.
            if (element.Area.Y < y || element.Area.Y + rows + element.Area.Height <= DisplaySize.Height)
            {
                return true;
            }
            else
                return false;
        }
    }

}
