/*
 * Canvas control that holds display areas and UI elements, paints them, and turns mouse and
 * keyboard input into selection changes and events. A mouse press converts pixels to a cell with
 * HitTest, picks the top-most element there, and updates both that element's IsSelected flag and
 * SelectedElements, which are kept in step. Keys then act on that selection. Painting draws the
 * areas first and the elements over them. Copy, cut, paste, delete and Enter are not handled here;
 * they are reported through events for the owner to handle.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Canvas holding areas and elements: draws them, selects them with the mouse and reports
    /// the keys and clicks made on them.
    /// </summary>
    public class DisplayCanvas : Canvas
    {
        private UIElementCollection mUIElements = new UIElementCollection();
        /// <summary>
        /// The subset of UIElements that is selected; SelectUIElement and OnMouseDown keep each
        /// member's IsSelected flag true.
        /// </summary>
        private UIElementCollection mSelectedElements = new UIElementCollection();
        private AreaCollection mAreas = new AreaCollection();
        private DisplaySelectionMode mSelectionMode = DisplaySelectionMode.Single;
        private Point mMouseClickLocation = Point.Empty;

        public DisplayCanvas()
        {
            SetStyle(ControlStyles.Selectable, true);
        }

        public UIElementCollection UIElements
        {
            get { return mUIElements; }
        }

        public UIElementCollection SelectedElements
        {
            get { return mSelectedElements; }
        }

        public AreaCollection Areas
        {
            get { return mAreas; }
        }

        public DisplaySelectionMode SelectionMode
        {
            get { return mSelectionMode; }
            set { mSelectionMode = value; }
        }

        /// <summary>
        /// The cell of the last mouse press.
        /// </summary>
        public Point MouseClickLocation
        {
            get { return mMouseClickLocation; }
        }

        /// <summary>
        /// The client area when one is set, else the whole view.
        /// </summary>
        public override Rectangle ClientArea
        {
            get { return mAreas.ClientArea != null ? mAreas.ClientArea.Area : base.ClientArea; }
        }

        public event EventHandler<UIElementEventArgs> UIElementDoubleClick;
        public event EventHandler<UIElementKeyPressEventArgs> UIElementEnterKeyPressed;
        public event EventHandler<UIElementEventArgs> UIElementSelected;
        public event EventHandler<EventArgs> UIElementDeleteKeyPressed;
        /// <summary>
        /// Hides Control.MouseLeave with an event of generic handler type, raised from
        /// OnMouseLeave. Code that subscribes through a Control reference gets the base event
        /// instead.
        /// </summary>
        public new event EventHandler<EventArgs> MouseLeave;
        public event EventHandler<EventArgs> RequestCopy;
        public event EventHandler<EventArgs> RequestCut;
        public event EventHandler<EventArgs> RequestPaste;

        /// <summary>
        /// Clears the selection and selects the element given (none when null).
        /// </summary>
        public void SelectUIElement(UIElement element)
        {
            foreach (UIElement selected in mSelectedElements)
                selected.IsSelected = false;
            mSelectedElements.Clear();

            if (element != null)
            {
                element.IsSelected = true;
                mSelectedElements.Add(element);
            }
        }

        public void UpdateElements()
        {
            foreach (UIElement element in mUIElements)
            {
                IPointElement pointElement = element as IPointElement;
                if (pointElement != null)
                    pointElement.UpdatePointAssociation();
            }
        }

        public DisplayArea HitTestCanvasArea(int x, int y)
        {
            // The pixel is converted to a cell first. Areas are tested in order and the last one
            // containing the cell wins, so when areas overlap the later one is returned; null is
            // returned when no area contains the cell.
            Point p = HitTest(x, y);
            DisplayArea found = null;
            foreach (DisplayArea area in mAreas)
            {
                if (area.Area.Contains(p))
                    found = area;
            }
            return found;
        }

        public UIElement GetElement(Point point, bool contained)
        {
            return GetElement(point, contained, false);
        }

        /// <summary>
        /// The top-most element at the cell; with contained, the child of a container there;
        /// with selectedOnly, only among the selected elements.
        /// </summary>
        public UIElement GetElement(Point point, bool contained, bool selectedOnly)
        {
            UIElementCollection elements = selectedOnly ? mSelectedElements : mUIElements;
            // Walks backwards so that the element drawn last, and therefore shown on top, is
            // returned first. For example, with elements A then B both covering the cell, B is
            // returned.
            for (int i = elements.Count - 1; i >= 0; i--)
            {
                UIElement element = elements[i];
                if (!element.Contains(point))
                    continue;

                ContainerElement container = element as ContainerElement;
                // With contained set, a hit on a container returns whatever the container gives
                // for that point, and no lower element is tried.
                if (contained && container != null)
                    return container.GetContainedElement(point);
                return element;
            }
            return null;
        }

        /// <summary>
        /// The element the dragged one would fall on, or null.
        /// </summary>
        public UIElement CheckOverlap(DragElement element)
        {
            foreach (UIElement item in mUIElements)
            {
                // The dragged element's own source is skipped so it is never reported as
                // overlapping itself. The first element in list order that accepts the drop wins,
                // which is not necessarily the top-most one.
                if (item != element.AssociatedElement && item.CanDrop(element))
                    return item;
            }
            return null;
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);

            // Graphics is set for the draw calls below and reset in finally, so it is null outside
            // painting even if a Draw call throws.
            Graphics = pe.Graphics;
            try
            {
                foreach (DisplayArea area in mAreas)
                    area.Draw(this);
                foreach (UIElement element in mUIElements)
                    element.Draw(this);
            }
            finally
            {
                Graphics = null;
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // Focus works because the constructor made the control selectable, and it lets later
            // key presses reach OnKeyDown.
            Focus();

            mMouseClickLocation = HitTest(e.X, e.Y);
            UIElement element = GetElement(mMouseClickLocation, false, false);

            if (element == null)
            {
                if (e.Button == MouseButtons.Left)
                    SelectUIElement(null);
            }
            else if (!element.IsSelected)
            {
                // Ctrl+click in Multiple mode adds the element and keeps the others, and AddUnique
                // prevents it from being listed twice; otherwise the element becomes the only
                // selection. Pressing an already-selected element changes nothing and raises no
                // UIElementSelected, so an existing multi-selection stays intact.
                if (mSelectionMode == DisplaySelectionMode.Multiple && (Control.ModifierKeys & Keys.Control) != 0)
                {
                    element.IsSelected = true;
                    mSelectedElements.AddUnique(element);
                }
                else
                    SelectUIElement(element);

                if (UIElementSelected != null)
                    UIElementSelected(this, new UIElementEventArgs(element));
            }
            Invalidate();
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);

            UIElement element = GetElement(HitTest(e.X, e.Y), false, false);
            if (element != null && UIElementDoubleClick != null)
                UIElementDoubleClick(this, new UIElementEventArgs(element));
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (MouseLeave != null)
                MouseLeave(this, e);
        }

        protected override bool IsInputKey(Keys keyData)
        {
            // Return is claimed as an input key so that it reaches OnKeyDown instead of being
            // taken by the form, for example by an AcceptButton.
            return keyData == Keys.Return || base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);

            // Every Ctrl chord ends here: C, X and V raise the matching request event, and other
            // Ctrl keys do nothing. As a result, Ctrl+Enter and Ctrl+Delete never reach the
            // element events below.
            if (e.Control)
            {
                EventHandler<EventArgs> request = null;
                if (e.KeyCode == Keys.C) request = RequestCopy;
                if (e.KeyCode == Keys.X) request = RequestCut;
                if (e.KeyCode == Keys.V) request = RequestPaste;
                if (request != null)
                    request(this, EventArgs.Empty);
                return;
            }

            // Enter and Delete need a selection. Enter passes only the first selected element,
            // while Delete passes none, so its handler must read SelectedElements.
            if (mSelectedElements.Count == 0)
                return;

            if (e.KeyCode == Keys.Return && UIElementEnterKeyPressed != null)
                UIElementEnterKeyPressed(this, new UIElementKeyPressEventArgs(e.KeyData, mSelectedElements[0]));
            if (e.KeyCode == Keys.Delete && UIElementDeleteKeyPressed != null)
                UIElementDeleteKeyPressed(this, EventArgs.Empty);
        }
    }
}
