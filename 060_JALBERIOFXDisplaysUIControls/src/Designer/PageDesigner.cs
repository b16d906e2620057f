/*
 * Wraps a page surface built by DesignerFactory and turns its mouse, key and scroll events into
 * context menus, a cell position readout, a point source panel and a vertical trackbar. User
 * actions are not applied here. They are raised as PageDesignerEventArgs: PreviewUserCommand asks
 * the host whether a command may run (its handlers set CanExecute), and UserCommand asks the host
 * to carry it out. The host then mirrors results onto the surface through AddPoint, RemovePoint,
 * SelectPoint, ReplacePoint, UpdateContents or RedrawFullPage. SetContent must be called first,
 * because until then the surface field is null and every member that reaches it fails.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.UI;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public partial class PageDesigner : UserControl, IPageDesigner
    {
        #region Private Fields

        /// <summary>
        /// The hosted surface, created in SetContent; everything that draws, selects or scrolls
        /// goes through it.
        /// </summary>
        private IPageSurface            mPageDesigner = null;
        private PointManager            mPointManager = null;

        private IDisplayApplication     mApplication = null;
        private IPage                   mPage = null;

        /// <summary>
        /// Set while a Select command raised from the surface is being handled, so that a
        /// SelectPoint call coming back from the host returns at once instead of selecting the
        /// element again.
        /// </summary>
        private bool                    mIgnoreSelect = false;
        private bool                    mLockUpdate = false;

        /// <summary>
        /// Bounds and origin of the last copied or cut selection, captured in HandleCopyPaste and
        /// sent with every later Paste request; before any copy they stay Empty.
        /// </summary>
        private Rectangle               mSelectionRectangle = Rectangle.Empty;
        private Point                   mSelectionOrigin = Point.Empty;
        /// <summary>
        /// Last trackbar value already applied to the surface; tbScroll_ValueChanged scrolls only
        /// by the difference from it.
        /// </summary>
        private int                     mPreviousScrollvalue;

        #endregion


        #region Constructors

        /// <summary>
        /// The point source label, caption and browse button stay hidden until ViewSelectedPoint
        /// finds a single selected control point.
        /// </summary>
        public PageDesigner()
        {
            InitializeComponent();
            lblSource.Visible = false;
            lblPointSource.Visible = false;
            btnBrowse.Visible = false;
        }

        #endregion


        #region Events

        /// <summary>
        /// Raised before a command so the host can allow or veto it; this class reads CanExecute
        /// from the args afterwards, and with no subscriber the add menu never opens and keyboard
        /// copy, cut and paste do nothing.
        /// </summary>
        public event EventHandler<PageDesignerEventArgs> PreviewUserCommand;

        /// <summary>
        /// Raised to ask the host to perform Add, Remove, Edit, Select, Copy, Cut, Paste or
        /// Replace.
        /// </summary>
        public event EventHandler<PageDesignerEventArgs> UserCommand;
        #endregion


        #region Public Properties

        public Point CurrentMousePosition
        {
            get { return mPageDesigner.CurrentMousePosition; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Both arguments are required. The surface type is chosen by the display, all surface
        /// events are wired before the surface is added to the controls, and the scroll bar and
        /// add-menu states are set up last because both read the new surface.
        /// </summary>
        public void SetContent(IDisplayApplication displayApplication, PointManager pointManager)
        {
            if (displayApplication == null) throw new ArgumentNullException("displayApplication");
            if (pointManager == null) throw new ArgumentNullException("pointManager");

            mApplication = displayApplication;
            mPointManager = pointManager;

            mPageDesigner = DesignerFactory.CreateSurface(displayApplication.Display);

            mPageDesigner.MouseRightClick += new EventHandler<SurfaceMouseEventArgs>(mPageDesigner_MouseRightClick);
            mPageDesigner.MouseLeftClick += new EventHandler<SurfaceMouseEventArgs>(mPageDesigner_MouseLeftClick);
            mPageDesigner.UIElementDoubleClick += new EventHandler<UIElementEventArgs>(mPageDesigner_UIElementDoubleClick);
            mPageDesigner.CellMouseMove += new EventHandler<CellMouseEventArgs>(mPageDesigner_CellMouseMove);
            mPageDesigner.UIElementSelected += new EventHandler<UIElementEventArgs>(mPageDesigner_UIElementSelected);
            mPageDesigner.UIElementEnterKeyPressed += new EventHandler<UIElementKeyPressEventArgs>(mPageDesigner_UIElementEnterKeyPressed);
            mPageDesigner.UIElementDeleteKeyPressed += new EventHandler<EventArgs>(mPageDesigner_UIElementDeleteKeyPressed);

            mPageDesigner.MouseLeave += new EventHandler<EventArgs>(mPageDesigner_MouseLeave);

            mPageDesigner.RequestCopy += new EventHandler<EventArgs>(mPageDesigner_RequestCopy);
            mPageDesigner.RequestPaste += new EventHandler<EventArgs>(mPageDesigner_RequestPaste);
            mPageDesigner.RequestCut += new EventHandler<EventArgs>(mPageDesigner_RequestCut);

            mPageDesigner.VerticalScrolled += new EventHandler<EventArgs>(mPageDesigner_VerticalScrolled);

            SetupScroll();

            Controls.Add(mPageDesigner as Control);

            InitializeContextMenu();
        }

        void mPageDesigner_VerticalScrolled(object sender, EventArgs e)
        {
            // The trackbar runs opposite to the surface offset, so with Maximum 100 and OffsetY 20
            // the value becomes 80. The previous value is stored before Value is set so that
            // tbScroll_ValueChanged sees a step of 0 and does not scroll the surface a second
            // time.
            mPreviousScrollvalue = tbScroll.Maximum - mPageDesigner.OffsetY;
            tbScroll.Value = mPreviousScrollvalue;
        }

        /// <summary>
        /// Setting the page clears every element on the surface and rebuilds them from the page's
        /// points; null just leaves the surface empty. No repaint is requested here.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IPage Page
        {
            get { return mPage; }
            set
            {
                mPage = value;
                mPageDesigner.UIElements.Clear();
                if (Page != null)
                    CreatePointElements();
            }
        }

        private void CreatePointElements()
        {
            // Each point goes through AddPointInternal, so points whose type it does not handle
            // get no element.
            foreach (IPoint point in mPage.Points)
            {
                AddPointInternal(point);
            }
        }

        /// <summary>
        /// Elements are refreshed every time, but the repaint is skipped while mLockUpdate is set.
        /// </summary>
        public void UpdateContents()
        {
            mPageDesigner.UpdateElements();
            if (!mLockUpdate) mPageDesigner.Invalidate();
        }

        public void AddPoint(IPoint point)
        {
            AddPointInternal(point);
            if (!mLockUpdate) mPageDesigner.Invalidate();
        }

        /// <summary>
        /// Finds the first element bound to the point by reference. The loop stops right after
        /// Remove so the enumeration never continues over the changed collection; a point with no
        /// element is ignored.
        /// </summary>
        public void RemovePoint(IPoint point)
        {
            foreach (IPointElement pe in mPageDesigner.UIElements)
            {
                if (pe.AssociatedPoint == point)
                {
                    mPageDesigner.UIElements.Remove(pe as UIElement);
                    mPageDesigner.Invalidate();
                    break;
                }
            }
        }

        /// <summary>
        /// A null point clears the selection; otherwise the element bound to the point is selected,
        /// and nothing changes when no element matches.
        /// </summary>
        public void SelectPoint(IPoint point)
        {
            if (mIgnoreSelect) return;

            if (point == null)
            {
                mPageDesigner.SelectUIElement(null);
                mPageDesigner.Invalidate();
            }
            else
            {

                // This first call runs before the selection changes, so the source panel is judged
                // against the previous selection count.
                ViewSelectedPoint(point);

                foreach (IPointElement pe in mPageDesigner.UIElements)
                {
                    if (pe.AssociatedPoint == point)
                    {
                        mPageDesigner.SelectUIElement(pe as UIElement);
                        mPageDesigner.Invalidate();
                        break;
                    }
                }

                // Called again after the new element is selected so the source panel reflects the
                // selection just made.
                ViewSelectedPoint(point);
            }
        }

        /// <summary>
        /// Only an element that is both bound to the point and currently selected has its point
        /// association refreshed; otherwise nothing happens.
        /// </summary>
        public void ReplacePoint(IPoint point)
        {
            UIElement selectedElement;

            foreach (IPointElement pe in mPageDesigner.UIElements)
            {
                if (pe.AssociatedPoint == point)
                {
                    selectedElement = pe as UIElement;
                    if (selectedElement.IsSelected)
                    {
                        pe.UpdatePointAssociation();
                        mPageDesigner.Invalidate();
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same rebuild as the Page setter, followed by an explicit repaint.
        /// </summary>
        public void RedrawFullPage()
        {
            mPageDesigner.UIElements.Clear();
            if (Page != null)
                CreatePointElements();

            mPageDesigner.Invalidate();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Segment displays get a segment element, laid out horizontally only for the LCD family;
        /// all other categories use the plain container element.
        /// </summary>
        private UIElement CreateContainerPointElement(IPoint point)
        {
            if (mApplication.Display.Category == DisplayCategoryEnum.Segment)
            {
                bool isHorizontal = (mApplication.Display.Family == DisplayFamily.LCD);
                return new ContainerSegmentPointElement(point, isHorizontal, false);
            }
            else
            {
                return new ContainerPointElement(point);
            }
        }

        private void AddPointInternal(IPoint point)
        {
            // Numeric, enum, system, preference, time and date points become container elements
            // and text points become label elements; any other type id adds nothing.
            switch (point.Type.Id)
            {
                case PointTypeEnum.N1:
                case PointTypeEnum.N2:
                case PointTypeEnum.N4:
                case PointTypeEnum.Float:
                case PointTypeEnum.Enum:
                case PointTypeEnum.System:
                case PointTypeEnum.Preference:
                case PointTypeEnum.Time:
                case PointTypeEnum.Date:
                    mPageDesigner.UIElements.Add(CreateContainerPointElement(point));
                    break;
                case PointTypeEnum.Text:
                    mPageDesigner.UIElements.Add(CreatePointElement(point));
                    break;
            }
        }

        /// <summary>
        /// New points and paste targets are placed at the surface's last mouse click location.
        /// </summary>
        private Location GetPointLocation()
        {
            return new Location(mPageDesigner.MouseClickLocation.X, mPageDesigner.MouseClickLocation.Y);
        }

        private UIElement CreatePointElement(IPoint point)
        {
            return new PointElement(point, point.PointLabel);
        }

        #region Context menu

        /// <summary>
        /// Asks the host whether an Add is allowed, with no point attached. Without a
        /// PreviewUserCommand subscriber the answer is false.
        /// </summary>
        private bool CheckCapability()
        {
            if (PreviewUserCommand != null)
            {
                PageDesignerEventArgs e = new PageDesignerEventArgs(CommandType.Add, (IPoint)null);
                PreviewUserCommand(this, e);
                return e.CanExecute;
            }
            else
                return false;
        }

        private void InitializeContextMenu()
        {
            // The Application Points entry needs room in both the point manager and the surface
            // plus a page selection mode other than None; Text needs room in both.
            PointPageSelectionModes pageSelectionMode = PointPageSelector.GetSelectionMode(mApplication, WorkMode.FoldersAndPages);

            mnuAddControl.Enabled = mPointManager.CanAdd(PointTypes.Control) && 
                                    mPageDesigner.CanAdd(PointTypes.Control) &&
                                    (pageSelectionMode != PointPageSelectionModes.None);

            mnuAddText.Enabled = mPointManager.CanAdd(PointTypes.Text) && mPageDesigner.CanAdd(PointTypes.Text);

            // Paste is previewed with the stored selection bounds; with no subscriber its enabled
            // state is left as it was.
            if (PreviewUserCommand != null)
            {
                PageDesignerEventArgs e = new PageDesignerEventArgs(CommandType.Paste, GetPointLocation(), mSelectionRectangle, mPageDesigner.PasteableArea, mSelectionOrigin);
                PreviewUserCommand(this, e);
                mnuPaste.Enabled = e.CanExecute;
            }
        }

        /// <summary>
        /// Recomputes the add menu on every opening, so the dynamic submenu and enabled states
        /// track the current page and selection. When the host refuses, the whole menu is disabled
        /// and nothing is rebuilt.
        /// </summary>
        private void ctxAddMenu_Opening(object sender, CancelEventArgs e)
        {
            bool canDo = CheckCapability();

            ctxAddMenu.Enabled = canDo;

            if (!canDo) return;

            PrepareDynamicMenus();
            InitializeContextMenu();
        }

        /// <summary>
        /// Rebuilds the System Point submenu from the categorized items. A separator goes in before
        /// each run of a new category, so categories A, A, B give separator, A, A, separator, B.
        /// The submenu is enabled only if at least one entry came out enabled.
        /// </summary>
        private void PrepareDynamicMenus()
        {
            bool canAdd = false;
            DisplayItemCategory lastCategory = DisplayItemCategory.NoCategory;
            mnuAddSystemPoint.DropDownItems.Clear();

            foreach (IDisplayItem item in mPointManager.GetCategorizedPoints())
            {
                if (item.CategoryId != lastCategory)
                {
                    mnuAddSystemPoint.DropDownItems.Add(new ToolStripSeparator());
                    lastCategory = item.CategoryId;
                }

                ToolStripPointMenuItem m = new ToolStripPointMenuItem(item, mPointManager, mPageDesigner);
                if (m.Enabled)
                    canAdd = true;

                m.Click += new EventHandler(AddPointToDisplay);
                mnuAddSystemPoint.DropDownItems.Add(m);
            }

            mnuAddSystemPoint.Enabled = canAdd;
        }

        /// <summary>
        /// Creates a point matching the kind of the clicked entry's item: preferences and systems
        /// pass the item itself, while date and time points are created with no source. The checks
        /// run in turn, so an item matching more than one kind keeps the last match. An item of no
        /// known kind throws ArgumentException.
        /// </summary>
        private void AddPointToDisplay(object sender, EventArgs e)
        {
            IPoint point = null;

            ToolStripPointMenuItem i = sender as ToolStripPointMenuItem;
            IDisplayItem associatedItem = i.AssociatedItem;

            IPreference pref = associatedItem as IPreference;
            if (pref != null)
                point = mPointManager.CreatePoint(PointTypes.Preference, pref);

            ISystem sys = associatedItem as ISystem;
            if (sys != null)
                point = mPointManager.CreatePoint(PointTypes.System, sys);

            IDateTimePointType dtp = associatedItem as IDateTimePointType;
            if (dtp != null)
            {
                if (dtp.Id == PointTypeEnum.Date)
                    point = mPointManager.CreatePoint(PointTypes.Date, null);
                else
                    point = mPointManager.CreatePoint(PointTypes.Time, null);
            }


            if (point == null)
                throw new ArgumentException("Item associated with selected menu entry not supported.");

            // The new point is placed and raised as Add only if the user confirms the edit dialog;
            // otherwise it is dropped.
            DialogResult dr = mPointManager.EditPoint(point);

            if (dr == DialogResult.OK)
            {
                Location pointLocation = GetPointLocation();
                point.MoveTo(pointLocation);

                OnRaiseCommand(point, Page, CommandType.Add);
            }
        }

        /// <summary>
        /// Text points have no source item; they follow the same edit, place and raise sequence.
        /// </summary>
        private void mnuAddText_Click(object sender, EventArgs e)
        {
            IPoint point = mPointManager.CreatePoint(PointTypes.Text, null);
            DialogResult dr = mPointManager.EditPoint(point);

            if (dr == DialogResult.OK)
            {
                Location pointLocation = GetPointLocation();
                point.MoveTo(pointLocation);

                OnRaiseCommand(point, Page, CommandType.Add);
            }
        }

        /// <summary>
        /// Does nothing when no UserCommand handler is attached.
        /// </summary>
        protected void OnRaiseCommand(IPoint point, IPage hostingPage, CommandType commandType)
        {
            if (UserCommand != null)
            {
                UserCommand(this, new PageDesignerEventArgs(commandType, point, hostingPage));
            }
        }

        /// <summary>
        /// Lets the user pick application items in the page selector dialog and creates control
        /// points for them at the click location. The dialog selection is read and then cleared
        /// before points are created.
        /// </summary>
        private void mnuAddControl_Click(object sender, EventArgs e)
        {
            bool pageRemoved = false;
            IPointPageSelector dpsDialog = PointPageSelector.GetDialog();
            PointPageSelectionModes pageSelectionMode = PointPageSelector.GetSelectionMode(mApplication, WorkMode.FoldersAndPages);

            dpsDialog.SetContent(mApplication, pageSelectionMode, WorkMode.FoldersAndPages, null, true);

            DialogResult r = dpsDialog.ShowDialog();
            if (r == DialogResult.OK)
            {
                IList<IApplicationItem> selectedItems = dpsDialog.GetApplicationItems();
                bool autoFitting = dpsDialog.AutomaticFitting;
                dpsDialog.ClearSelection();

                Location pointLocation = GetPointLocation();
                PointCreationErrors errors;
                IList<IApplicationItem> errorItems;
                IList<IPoint> points = 
                    mPointManager.CreateControlPoints(pointLocation, autoFitting, selectedItems, mPage, out errors, out errorItems);

                // When creation reports problems, ShowCreationErrors decides whether to go on;
                // answering No aborts before any command is raised.
                if (errors != PointCreationErrors.None)
                {
                    bool b = ShowCreationErrors(errors, errorItems);
                    if (!b)
                        return;
                }

                PointAddingErrors adderrors = new PointAddingErrors();

                foreach (IPoint point in points)
                {
                    // CheckAdding reports what adding the point would displace. When the row is in
                    // use or a point comes back, a Remove is raised for that returned point before
                    // the Add.
                    IPoint associatedPointRemoved = mPage.CheckAdding(point, out adderrors);
                    if (adderrors == PointAddingErrors.TheRowIsInUse || associatedPointRemoved != null)
                    {
                        pageRemoved = true;
                        OnRaiseCommand(associatedPointRemoved, Page, CommandType.Remove);
                    }

                    OnRaiseCommand(point, Page, CommandType.Add);
                }

                // After any removal a Select with no point is raised so the host can clear its
                // selection.
                if (pageRemoved)
                    OnRaiseCommand(null, Page, CommandType.Select);
            }
        }

        /// <summary>
        /// Builds one line per flag set in the adding error bitmask and asks with Yes/No whether to
        /// continue with the next point, captioned with the failing point's label. The unsupported
        /// type line reads the error item's Type, so that item must be supplied when that flag is
        /// set.
        /// </summary>
        private DialogResult ShowAddErrors(IPoint point, PointAddingErrors errors, IApplicationItem errorItem)
        {
            StringBuilder additional = new StringBuilder();

            if ((errors & PointAddingErrors.PointOutOfPage) > 0) additional.Append("Point location is out of page bounds.\n");
            if ((errors & PointAddingErrors.PointOverlapped) > 0) additional.Append("Point overlaps an existing one.\n");
            if ((errors & PointAddingErrors.TheRowIsInUse) > 0) additional.Append("Point row is in use.\n");

            if ((errors & PointAddingErrors.TooManyFloatPoint) > 0) additional.Append("Too many floating points on page.\n");
            if ((errors & PointAddingErrors.TooManyLogicPoint) > 0) additional.Append("Too many logic points on page.\n");
            if ((errors & PointAddingErrors.TooManyN1Point) > 0) additional.Append("Too many N1 points on page.\n");
            if ((errors & PointAddingErrors.TooManyN2Point) > 0) additional.Append("Too many N2 points on page.\n");
            if ((errors & PointAddingErrors.TooManyN4Point) > 0) additional.Append("Too many logic points on page.\n");
            if ((errors & PointAddingErrors.UnsupportedSNVT) > 0) additional.Append("SNVT type (" + errorItem.Type.ToString() + ") not supported.\n");

            string msg = string.Format("{0} \nDo you wish to continue with next point?",
                additional.ToString());
            string caption = string.Format("Can't add point {0}", point.PointLabel.Value);

            if (msg.Length > 0)
                return MessageBox.Show(msg, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
            else
                return DialogResult.OK;
        }

        /// <summary>
        /// Returns true to go on with creation. Each flag set in the bitmask adds one message line.
        /// </summary>
        private bool ShowCreationErrors(PointCreationErrors errors, IList<IApplicationItem> errorItems)
        {
            MessageBoxButtons type = MessageBoxButtons.OK;
            StringBuilder additional = new StringBuilder();

            if ((errors & PointCreationErrors.ExceedingFloatLimits) > 0) additional.Append("Number of floating points exceeded.\n");
            if ((errors & PointCreationErrors.ExceedingLogicLimits) > 0) additional.Append("Number of logic points exceeded.\n");
            if ((errors & PointCreationErrors.ExceedingN1Limits) > 0) additional.Append("Number of N1 points exceeded.\n");
            if ((errors & PointCreationErrors.ExceedingN2Limits) > 0) additional.Append("Number of N2 points exceeded.\n");
            if ((errors & PointCreationErrors.ExceedingN4Limits) > 0) additional.Append("Number of N4 points exceeded.\n");
            if ((errors & PointCreationErrors.ExceedingNumberOfPointsOnPage) > 0) additional.Append("Number of points on a row exceeded.\n");
            if ((errors & PointCreationErrors.ExceedingPageRowLimits) > 0) additional.Append("Page row limits exceeded.\n");

            // Lists the unsupported types comma separated and pluralizes when there are several
            // items, so two items of types T1 and T2 give "SNVT types (T1,T2) not supported: the
            // corresponding points will not be created."
            if ((errors & PointCreationErrors.UnsupportedSNVT) > 0)
            {
                string s = errorItems.Count > 1 ? "s" : "";
                additional.Append("SNVT type" + s + " (");
                string sep = "";
                foreach (IApplicationItem item in errorItems)
                {
                    additional.Append(sep + item.Type.ToString());
                    if (sep.Length == 0) sep = ",";
                }
                additional.Append(") not supported: the corresponding point" + s + " will not be created.\n");
            }

            // Overlapping points are the only case that switches the dialog to Yes/No; with OK
            // alone the answer is always OK, so the other errors are informational and only
            // answering No to overlaps cancels.
            if ((errors & PointCreationErrors.OvelappingPoints) > 0)
            {
                if (additional.ToString().Length > 0)
                    additional.Append("\n");

                type = MessageBoxButtons.YesNo;
                additional.Append("There are some overlapping points, those point will be replaced by selected ones.\nTo proceed click YES, to cancel whole operation select NO.");
            }


            string msg = additional.ToString();

            // With no flag matched, no dialog is shown and creation proceeds.
            if (msg.Length > 0)
            {
                DialogResult dr = MessageBox.Show(msg, "Add multiple control points", type);
                return (dr == DialogResult.OK || dr == DialogResult.Yes);
            }
            else
                return true;
        }

        /// <summary>
        /// Same create, edit, place and raise sequence as the text entry, for a time point with no
        /// source.
        /// </summary>
        private void mnuAddTime_Click(object sender, EventArgs e)
        {
            IPoint point = mPointManager.CreatePoint(PointTypes.Time, null);
            DialogResult dr = mPointManager.EditPoint(point);

            if (dr == DialogResult.OK)
            {
                Location pointLocation = GetPointLocation();
                point.MoveTo(pointLocation);

                OnRaiseCommand(point, Page, CommandType.Add);
            }
        }
        #endregion

        #region Layout Menu

        /// <summary>
        /// Align needs several selected elements and Edit exactly one. Segment displays hide Fit,
        /// Align and the separator above them.
        /// </summary>
        private void InitializeLayoutMenu(SurfaceMouseEventArgs e)
        {
            mnuAlign.Enabled = e.MultipleSelection;
            mnuEdit.Enabled = !e.MultipleSelection;
            mnuFit.Visible = !(mApplication.Display.Category == DisplayCategoryEnum.Segment);
            mnuAlign.Visible = !(mApplication.Display.Category == DisplayCategoryEnum.Segment);
            if (mApplication.Display.Category == DisplayCategoryEnum.Segment)
            {
                toolStripSeparator2.Visible = false;
            }
        }
        #endregion

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
        }

        /// <summary>
        /// A double click raises Edit for the clicked element's point; the element is expected to
        /// be a point element.
        /// </summary>
        void mPageDesigner_UIElementDoubleClick(object sender, UIElementEventArgs e)
        {
            IPoint point = (e.UIElement as IPointElement).AssociatedPoint;
            OnRaiseCommand(point, Page, CommandType.Edit);
        }

        void mPageDesigner_CellMouseMove(object sender, CellMouseEventArgs e)
        {
            // Surface cells are zero based and the readout is one based, so cell (0, 4) shows "X:
            // 1 Y:5".
            string t = string.Format("X: {0} Y:{1}", e.X + 1, e.Y + 1);
            lblLocation.Text = t;
        }

        void mPageDesigner_MouseLeave(object sender, EventArgs e)
        {
            lblLocation.Text = "X: - Y: -";
        }

        /// <summary>
        /// A click on empty space opens the add menu only when the host allows adding; a click on
        /// an element opens the layout menu after its items are adjusted to the current selection.
        /// </summary>
        void mPageDesigner_MouseRightClick(object sender, SurfaceMouseEventArgs e)
        {
            Control surface = mPageDesigner as Control;
            Point p = new Point(e.X, e.Y);
            if (e.ClickedElement == null)
            {
                if (CheckCapability())
                    ctxAddMenu.Show(surface, p);
            }
            else
            {
                InitializeLayoutMenu(e);
                ctxLayout.Show(surface, p);
            }
        }

        /// <summary>
        /// Clicking empty space hides the point source panel.
        /// </summary>
        void mPageDesigner_MouseLeftClick(object sender, SurfaceMouseEventArgs e)
        {
            if (e.ClickedElement == null)
                ViewSelectedPoint(null);
        }

        /// <summary>
        /// The panel is updated first, then Select is raised with mIgnoreSelect set so the host's
        /// SelectPoint call back is ignored; finally clears the flag even if a handler throws.
        /// </summary>
        void mPageDesigner_UIElementSelected(object sender, UIElementEventArgs e)
        {
            IPoint point = (e.UIElement as IPointElement).AssociatedPoint;

            try
            {
                ViewSelectedPoint(point);
                mIgnoreSelect = true;
                OnRaiseCommand(point, Page, CommandType.Select);
            }
            finally
            {
                mIgnoreSelect = false;
            }
        }

        /// <summary>
        /// The source panel appears only for a point backed by a control application item while
        /// exactly one element is selected, and shows that item's name; every other case hides all
        /// three controls.
        /// </summary>
        private void ViewSelectedPoint(IPoint point)
        {
            if ((point != null) &&
                (point.DataPoint is IControlApplicationItem) &&
                (mPageDesigner.SelectedElements.Count == 1))
            {
                lblSource.Text = (point.DataPoint as IControlApplicationItem).Name;
                lblSource.Visible = true;
                lblPointSource.Visible = true;
                btnBrowse.Visible = true;
            }
            else
            {
                lblSource.Visible = false;
                lblPointSource.Visible = false;
                btnBrowse.Visible = false;
            }
        }

        void mPageDesigner_UIElementEnterKeyPressed(object sender, UIElementKeyPressEventArgs e)
        {
            // Only the Return key raises Edit for the focused element's point.
            if (e.KeyCode == Keys.Return)
            {
                IPoint point = (e.UIElement as IPointElement).AssociatedPoint;
                OnRaiseCommand(point, Page, CommandType.Edit);
            }
        }

        /// <summary>
        /// The Delete key goes through the same confirmation as the Delete menu entry.
        /// </summary>
        void mPageDesigner_UIElementDeleteKeyPressed(object sender, EventArgs e)
        {
            DeleteSelectedElements();
        }

        /// <summary>
        /// Builds a closed path of four edges joined by quarter arcs, going clockwise from the top
        /// edge; each arc is a square of side 2 × radius, so radius 5 gives 10 × 10 corners. The
        /// path is disposed after drawing.
        /// </summary>
        private void DrawRoundRect(Graphics g, Pen p, float X, float Y, float width, float height, float radius)
        {
            GraphicsPath gp = new GraphicsPath();

            gp.AddLine(X + radius, Y, X + width - (radius * 2), Y);
            gp.AddArc(X + width - (radius * 2), Y, radius * 2, radius * 2, 270, 90);
            gp.AddLine(X + width, Y + radius, X + width, Y + height - (radius * 2));
            gp.AddArc(X + width - (radius * 2), Y + height - (radius * 2), radius * 2, radius * 2, 0, 90);
            gp.AddLine(X + width - (radius * 2), Y + height, X + radius, Y + height);
            gp.AddArc(X, Y + height - (radius * 2), radius * 2, radius * 2, 90, 90);
            gp.AddLine(X, Y + height - (radius * 2), X, Y + radius);
            gp.AddArc(X, Y, radius * 2, radius * 2, 180, 90);
            gp.CloseFigure();

            g.DrawPath(p, gp);
            gp.Dispose();
        }

        #endregion

        /// <summary>
        /// The layout menu entries share this handler and are told apart by sender identity. Edit
        /// uses the first selected element only, and does nothing when the selection is empty.
        /// </summary>
        private void HandleLayoutMenu(object sender, EventArgs e)
        {
            ToolStripMenuItem item = sender as ToolStripMenuItem;

            if (item == mnuAlignLeft) mPageDesigner.Align(Alignment.Left);
            if (item == mnuAlignRight) mPageDesigner.Align(Alignment.Right);
            if (item == mnuFit) mPageDesigner.Fit();
            if (item == mnuEdit)
            {
                if (mPageDesigner.SelectedElements.Count > 0)
                {
                    IPoint point = (mPageDesigner.SelectedElements[0] as IPointElement).AssociatedPoint;
                    OnRaiseCommand(point, Page, CommandType.Edit);
                }
            }
            if (item == mnuDelete) DeleteSelectedElements();
        }

        /// <summary>
        /// Asks for confirmation with No as the default. The selected point elements are copied to
        /// a list first so that Remove handlers that change the surface do not alter the collection
        /// being iterated; a Select with no point follows to clear the host's selection.
        /// </summary>
        private void DeleteSelectedElements()
        {
            if (mPageDesigner.SelectedElements.Count > 0)
            {
                string s = string.Format("Do you really want to delete {0} selected point?",
                    mPageDesigner.SelectedElements.Count);

                DialogResult dr = MessageBox.Show(
                    s, "Delete points",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                    MessageBoxDefaultButton.Button2
                    );

                if (dr == DialogResult.Yes)
                {
                    List<IPointElement> l = new List<IPointElement>();
                    IPointElement currentPoint;

                    foreach (UIElement uie in mPageDesigner.SelectedElements)
                    {
                        currentPoint = (IPointElement)uie;
                        l.Add(currentPoint);
                    }
                    foreach (IPointElement pe in l)
                    {
                        currentPoint = pe;
                        OnRaiseCommand(currentPoint.AssociatedPoint, Page, CommandType.Remove);
                    }

                    OnRaiseCommand(null, Page, CommandType.Select);
                }
            }
        }

        /// <summary>
        /// Only a surface that can scroll vertically shows the trackbar, whose range, step sizes
        /// and ticks come from the surface. It starts at Maximum, which matches offset 0 under the
        /// formula in mPageDesigner_VerticalScrolled, and the previous value is set first so that
        /// assigning Value does not scroll.
        /// </summary>
        private void SetupScroll()
        {
            if (mPageDesigner.CanScrollVertically)
            {
                tbScroll.Visible = true;
                
                tbScroll.Minimum = 0;
                tbScroll.Maximum = mPageDesigner.VerticalMaxScrollValue;
                tbScroll.LargeChange = mPageDesigner.VerticalLargeChange;
                tbScroll.SmallChange = mPageDesigner.VerticalSmallChange;
                tbScroll.TickFrequency = tbScroll.LargeChange;

                mPreviousScrollvalue = tbScroll.Maximum;
                tbScroll.Value = tbScroll.Maximum;
            }
        }

        /// <summary>
        /// Click fires after the check box has toggled itself, so Checked already holds the new
        /// state.
        /// </summary>
        private void chkGrid_Click(object sender, EventArgs e)
        {
            mPageDesigner.Grid = chkGrid.Checked;
        }

        /// <summary>
        /// Scrolls the surface by the size of the change since the last applied value: going from
        /// 80 to 70 gives a step of 10 and MoveUp(10), going from 70 to 80 gives MoveDown(10).
        /// </summary>
        private void tbScroll_ValueChanged(object sender, EventArgs e)
        {
            int step = tbScroll.Value - mPreviousScrollvalue;
            if (step == 0) return;
            bool isUp = tbScroll.Value < mPreviousScrollvalue;

            step = Math.Abs(step);

            if (isUp)
                mPageDesigner.MoveUp(step);
            else
                mPageDesigner.MoveDown(step);

            mPreviousScrollvalue = tbScroll.Value;
        }

        /// <summary>
        /// Menu entries and keyboard requests both end here. Copy and Cut store the selection
        /// bounds and origin for a later Paste and send the selected elements; Paste sends the
        /// click location together with those stored bounds.
        /// </summary>
        private void HandleCopyPaste(object sender, EventArgs e)
        {
            if (UserCommand == null)
                return;

            if (sender == mnuCopy || sender == mnuCut)
            {
                mSelectionRectangle = mPageDesigner.SelectedElements.GetSelectionRectangle();
                mSelectionOrigin = mPageDesigner.SelectedElements.GetSelectionOrigin();

                CommandType ct = sender == mnuCopy ? CommandType.Copy : CommandType.Cut;
                PageDesignerEventArgs pdea = new PageDesignerEventArgs(ct, Page, mPageDesigner.SelectedElements, mPageDesigner.PasteableArea);

                UserCommand(this, pdea);
            }
            
            if (sender == mnuPaste)
            {
                PageDesignerEventArgs pdea = new PageDesignerEventArgs(
                    CommandType.Paste, GetPointLocation(), mSelectionRectangle, mPageDesigner.PasteableArea, mSelectionOrigin);
                
                UserCommand(this, pdea);
            }
        }

        /// <summary>
        /// One args object is reused for the three previews by changing only its CommandType, so
        /// each result is read right after its own call. Replace controls visibility rather than
        /// the enabled state.
        /// </summary>
        private void ctxLayout_Opening(object sender, CancelEventArgs e)
        {
            if (PreviewUserCommand == null)
                return;

            PageDesignerEventArgs pdea = new PageDesignerEventArgs(CommandType.Copy, Page, mPageDesigner.SelectedElements, mPageDesigner.PasteableArea);
            PreviewUserCommand(this, pdea);
            mnuCopy.Enabled = pdea.CanExecute;

            pdea.CommandType = CommandType.Cut;
            PreviewUserCommand(this, pdea);
            mnuCut.Enabled = pdea.CanExecute;

            pdea.CommandType = CommandType.Replace;
            PreviewUserCommand(this, pdea);
            mnuReplacePoint.Visible = pdea.CanExecute;
        }

        /// <summary>
        /// Keyboard copy from the surface is previewed and then routed through HandleCopyPaste with
        /// the Copy menu item as sender, so it behaves exactly like the menu entry.
        /// </summary>
        private void mPageDesigner_RequestCopy(object sender, EventArgs e)
        {
            if (PreviewUserCommand == null) return;

            PageDesignerEventArgs pdea = new PageDesignerEventArgs(CommandType.Copy, Page, mPageDesigner.SelectedElements, mPageDesigner.PasteableArea);

            PreviewUserCommand(this, pdea);
            if (pdea.CanExecute)
                HandleCopyPaste(mnuCopy, EventArgs.Empty);
        }

        /// <summary>
        /// Keyboard cut follows the same preview then route path, using the Cut menu item as
        /// sender.
        /// </summary>
        private void mPageDesigner_RequestCut(object sender, EventArgs e)
        {
            if (PreviewUserCommand == null) return;

            PageDesignerEventArgs pdea = new PageDesignerEventArgs(CommandType.Cut, Page, mPageDesigner.SelectedElements, mPageDesigner.PasteableArea);

            PreviewUserCommand(this, pdea);
            if (pdea.CanExecute)
                HandleCopyPaste(mnuCut, EventArgs.Empty);
        }

        /// <summary>
        /// Keyboard paste previews with the same location and stored selection data that the Paste
        /// entry later sends.
        /// </summary>
        private void mPageDesigner_RequestPaste(object sender, EventArgs e)
        {
            if (PreviewUserCommand == null) return;

            PageDesignerEventArgs pdea = new PageDesignerEventArgs(
                    CommandType.Paste, GetPointLocation(), mSelectionRectangle, mPageDesigner.PasteableArea, mSelectionOrigin);
                
            PreviewUserCommand(this, pdea);
            if (pdea.CanExecute)
                HandleCopyPaste(mnuPaste, EventArgs.Empty);
        }

        /// <summary>
        /// Replaces the point of the first selected element; the menu is only shown after right
        /// clicking an element.
        /// </summary>
        private void mnuReplacePoint_Click(object sender, EventArgs e)
        {
            if (UserCommand == null) return;

            IPoint pt = (mPageDesigner.SelectedElements[0] as IPointElement).AssociatedPoint;
            PageDesignerEventArgs pdea = new PageDesignerEventArgs(CommandType.Replace, pt, Page);
            UserCommand(this, pdea);
        }

        /// <summary>
        /// Same Replace request as the menu entry, guarded against an empty selection, after which
        /// the source panel is refreshed for that point.
        /// </summary>
        private void btnBrowse_Click(object sender, EventArgs e)
        {
            if (UserCommand == null || mPageDesigner.SelectedElements.Count==0) return;

            IPoint pt = (mPageDesigner.SelectedElements[0] as IPointElement).AssociatedPoint;
            PageDesignerEventArgs pdea = new PageDesignerEventArgs(CommandType.Replace, pt, Page);
            UserCommand(this, pdea);
            
            ViewSelectedPoint(pt);
        }

        /// <summary>
        /// Submenu entry that keeps the display item it was built from, so AddPointToDisplay can
        /// tell which point to create.
        /// </summary>
        class ToolStripPointMenuItem : ToolStripMenuItem
        {
            IDisplayItem mItem;

            /// <summary>
            /// Text and enabled state depend on the item's kind: preferences and systems are
            /// disabled while in use, and date or time entries are enabled only when both the point
            /// manager and the surface can add that type. An item of no known kind gets no text and
            /// stays enabled.
            /// </summary>
            public ToolStripPointMenuItem(IDisplayItem item, PointManager pointManager, IPageSurface pageSurface)
            {
                mItem = item;
                string text = null;
                bool enabled = true;

                if (item is IPreference)
                {
                    IPreference pref = item as IPreference;
                    text = pref.Name;
                    enabled = !pref.InUse;
                }

                if (item is ISystem)
                {
                    ISystem system = item as ISystem;
                    text = system.Name;
                    enabled = !system.InUse;
                }

                if (item is IDateTimePointType)
                {
                    IDateTimePointType dateTim = item as IDateTimePointType;
                    text = dateTim.Name;
                    if (dateTim.Id == PointTypeEnum.Date) 
                        enabled = pointManager.CanAdd(PointTypes.Date) && pageSurface.CanAdd(PointTypes.Date);
                    else
                        enabled = pointManager.CanAdd(PointTypes.Time) && pageSurface.CanAdd(PointTypes.Time);
                }

                Enabled = enabled;
                Text = text;
            }

            public IDisplayItem AssociatedItem
            {
                get { return mItem; }
            }
        }
    }
}
