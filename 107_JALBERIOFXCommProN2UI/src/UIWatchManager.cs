/*
 * Builds and runs the two-tab watch window: a standard grid with one row per watched point, and a
 * template grid whose rows are devices holding point cells. The constructor creates both grids
 * inside one tab control, docks that control through the LayoutManager, and only then creates the
 * UIWatchTemplateManager over the same tab control. The public methods add, remove, refresh,
 * validate and look up watched points by scanning grid rows. The grid event handlers keep the
 * shared lists _selPoints and _selDevs up to date, and the context-menu operations hand those
 * lists out through PerformOperationEvent. Selecting a single row starts a short-delayed worker
 * thread that raises SelectedItemEvent, and nested comparers sort either grid.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Resources;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Rendering;
using JALBERIO.CommPro.UI;
using JALBERIO.CommPro.UI.Layout;
using JALBERIO.UI.Controls;
using JALBERIO.FXCommProN2.Skin;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;
using System.ComponentModel;
using System.Threading;
using System.ComponentModel.Design;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// This class is designed to handle all elements that will be shown on Watch Window of N2 Client. 
    /// Notes: By now we are addressing the tab for N2 Watch.
    /// Is the UI Watch item-view.
    /// </summary>
    internal class UIWatchManager
    {
        #region Constants

        /// <summary>
        /// Constant value for Tab for present N2Points
        /// </summary>
		
        private const string KEY_TAB_NAME_N2_POINTS = "KEY_TABS_NAME_N2_POINTS";

        /// <summary>
        /// Key of the template tab. CreateTabControl passes it to AddTabPage as both the page name
        /// and the page text.
        /// </summary>
        public const string KEY_TAB_NAME_CUSTOM_TEMPLATE = "KEY_TABS_NAME_CUSTOM_TEMPLATE";


        #endregion

        #region Fields

        /// <summary>
        /// Header keys for the standard grid. _createColumns turns each name into a string with
        /// ToString() and looks it up through Utils.GetTextFromKey to get the column title, so the
        /// order of the values matches the order in which the columns are added.
        /// </summary>
        private enum eN2PointsColumnHeader {
            KEY_COLUMN_ICON,
            KEY_COLUMN_DEVADDRESS,
            KEY_COLUMN_LONGNAME,
            KEY_COLUMN_VALUE,
            KEY_COLUMN_OBJNUM,
            KEY_COLUMN_REGION,
            KEY_COLUMN_SNVT,
            KEY_COLUMN_POLL_RATE
           
        }


        /// <summary>
        /// Created last in the constructor, after the tab control exists. Until then it is null,
        /// which is why gridView_ClientSizeChanged checks it before use.
        /// </summary>
        private UIWatchTemplateManager _uiTemplateMngr;

        /// <summary>
        /// Builds the tab pages. CreateTabControl creates it before adding any page, because
        /// AddTabPageWithGridView calls it.
        /// </summary>
        private TabCreatorHepler _tabCreator;

        /// <summary>
        /// Obtained from _tabCreator after both pages are added. Tab 0 holds the standard grid and
        /// tab 1 the template grid; SelectedTab and SelectTab rely on these positions.
        /// </summary>
        private DevComponents.DotNetBar.TabControl _tabWatchView;

        /// <summary>
        /// Data Grid View of Watch Points is located in this view.
        /// </summary>
        private DoubleBufferDataGridView _dgvWatchView;

        /// <summary>
        /// Template grid. Its rows are cast to DeviceWatchTemplateDataRow and its cells may be
        /// WatchedPointDataCell. _InitDataGridView creates no columns for it, and its column widths
        /// are updated by the template manager.
        /// </summary>
        private DoubleBufferDataGridView _dgvDeviceView;

        /// <summary>
        /// The grid whose VisibleChanged event fired last. It stays null until the first such
        /// event. The Delete-key handlers and the read, write, override and release operations
        /// compare against it or read its selection.
        /// </summary>
        private DoubleBufferDataGridView _currentDgv;

        /// <summary>
        /// Resource manager used for localized column titles. It is also passed to the tab helper,
        /// the rows, the template manager and the context menus.
        /// </summary>
        private ResourceManager _rsm;

        /// <summary>
        /// Points currently selected in either grid. The mouse, key and selection handlers rebuild
        /// it. This same list object is returned by SelectedPoints and handed to the operation
        /// event args and to the standard-watch context menu.
        /// </summary>
        private List<ICommProN2Point> _selPoints = new List<ICommProN2Point>();

        /// <summary>
        /// Devices of the selected template rows. RemoveWatchedDevice and the Delete path on the
        /// template grid consume it.
        /// </summary>
        private List<IN2Device> _selDevs = new List<IN2Device>();

        /// <summary>
        /// Last value given to SetMeasurementSystem. Every new standard row copies it in
        /// _createWatchedPoint. Until the first call it holds the enum's default value.
        /// </summary>
        private eMeasureSystem _measureSystem;

        /// <summary>
        /// Replaced with a new menu each time one of the two context-menu builders runs.
        /// </summary>
        private WatchCommProContextMenu _ctxMenu;

        /// <summary>
        /// Sort direction of the icon column in the standard grid. Its default is
        /// ListSortDirection.Ascending (0), so the first header click switches it to Descending.
        /// </summary>
        private ListSortDirection direction;


        /// <summary>
        /// Supplies the image list that matches a point's type when a standard row is created.
        /// </summary>
        private ImageListBuilder _ilBuilder;

        /// <summary>
        /// Static, so every instance shares it. FirePollingEvent sets it on the worker thread to
        /// the row that thread was started with.
        /// </summary>
        private static DataGridViewRow _previousRow = null;

        /// <summary>
        /// Static and shared across instances. gridView_SelectionChanged sets it on the UI thread
        /// to the latest single selected row; FirePollingEvent compares against it after its delay.
        /// </summary>
        private static DataGridViewRow _currentRow = null;

        /// <summary>
        /// Holds only the most recently started click thread. Earlier threads keep running on their
        /// own and are not tracked.
        /// </summary>
        private Thread t;

        /// <summary>
        /// Result slot for _ContainsWatch and _checkPoint. Contains reads it right after each scan,
        /// because the next scan resets it.
        /// </summary>
        private bool _res = false;

        /// <summary>
        /// Is the event associated to select item.
        /// </summary>
        public event SelectedItemHandler SelectedItemEvent;


        /// <summary>
        /// Is the event associated to perform operation in UI
        /// </summary>
        public event UIOperationHandler PerformOperationEvent;


        private string _regionName = String.Empty;

        #endregion

        #region Constructors

        /// <summary>
        /// The order of the steps matters. CreateTabControl must run first because AddWindow docks
        /// _tabWatchView at the bottom. The template manager is given that same tab control, so it
        /// is created only after the window is added.
        /// </summary>
        public UIWatchManager(Size actualScreenSize, LayoutManager layMan, ResourceManager rsm, ImageListBuilder ilBuilder)
        {
            _rsm = rsm;
            _ilBuilder = ilBuilder;
            _regionName = "";
            CreateTabControl();
            layMan.AddWindow(eWindowIDs.KEY_WIN_WATCH_VIEW.ToString(), (int)eDockWindowLocations.DOCKED_BOTTOM, _tabWatchView, 1,
                             eWindowOrientation.Horizontal, eDimension.Percentage_75, eDimension.Percentage_75);
            _uiTemplateMngr = new UIWatchTemplateManager(_tabWatchView, rsm);
        }

        #endregion

        #region Methods

        private void CreateTabControl()
        {
            _tabCreator = new TabCreatorHepler(_rsm);
            // Both grid fields are still null here, so each call creates its grid and writes it
            // back through the ref parameter.
            AddTabPageWithGridView(KEY_TAB_NAME_N2_POINTS, ref _dgvWatchView, Properties.Resources.N2Point, true, true);
            AddTabPageWithGridView(KEY_TAB_NAME_CUSTOM_TEMPLATE, ref _dgvDeviceView, Properties.Resources.WatchTemplate, true, true);
            _tabWatchView = _tabCreator.GetDotNetBarTabControl();

        }/* end: CreateTabControl */


        /// <summary>
        /// The ref parameter writes a newly created grid straight into the caller's field. When the
        /// grid already exists, its rows are cleared and the setup and event registration run
        /// again, so each call adds one more subscription of every handler.
        /// EnableProfileContextMenu is not read.
        /// </summary>
        private void AddTabPageWithGridView(string TabPageName, ref DoubleBufferDataGridView gridViewInsidePage, Icon TabIcon, bool EnableProfileContextMenu, bool Visible)
        {
            if (gridViewInsidePage == null)
            {
                gridViewInsidePage = new DoubleBufferDataGridView();
            }
            else
            {
                gridViewInsidePage.Rows.Clear();
            }

            _InitDataGridView(gridViewInsidePage);
            _RegisterEvents(gridViewInsidePage);
            _tabCreator.AddTabPage(TabPageName, TabPageName, TabIcon, gridViewInsidePage, Visible);
        }


        /// <summary>
        /// Applies the shared look: read-only, full-row and multi-row selection, drop enabled, no
        /// row headers. The comparison with _dgvWatchView works during the first creation because
        /// the ref parameter in AddTabPageWithGridView has already stored the new grid in that
        /// field.
        /// </summary>
        private void _InitDataGridView(DoubleBufferDataGridView gridViewInsidePage) {

            gridViewInsidePage.Name = "WatchDataGridView";

            DataGridViewCellStyle columnHeaderStyle = gridViewInsidePage.ColumnHeadersDefaultCellStyle;

            
            // Needed for gridView_DragEnter and gridView_DragDrop to receive drops of tree nodes.
            gridViewInsidePage.AllowDrop = true;
            gridViewInsidePage.AllowUserToAddRows = false;
            gridViewInsidePage.AllowUserToOrderColumns = true;
            gridViewInsidePage.AllowUserToResizeRows = false;
            gridViewInsidePage.BackgroundColor = Color.White;
            gridViewInsidePage.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            gridViewInsidePage.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised;
            gridViewInsidePage.CellBorderStyle = DataGridViewCellBorderStyle.Single;
            gridViewInsidePage.Dock = DockStyle.Fill;
            gridViewInsidePage.EnableHeadersVisualStyles = true;
            gridViewInsidePage.GridColor = System.Drawing.SystemColors.ActiveBorder;
            gridViewInsidePage.MultiSelect = true;
            gridViewInsidePage.ReadOnly = true;
            gridViewInsidePage.RowHeadersVisible = false;
            gridViewInsidePage.SelectionMode = DataGridViewSelectionMode.FullRowSelect;


            if (gridViewInsidePage == _dgvWatchView)
            {
                // Only the standard grid fills its width. The fill weights set in _createColumns
                // then divide the free width among the columns.
                gridViewInsidePage.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
                _createColumns(gridViewInsidePage);
            }

        }/* end: _InitDataGridView */


        /// <summary>
        /// Both grids share one set of handlers. Each handler tells the grids apart by comparing
        /// sender with _dgvWatchView or _dgvDeviceView.
        /// </summary>
        private void _RegisterEvents(DoubleBufferDataGridView gridViewInsidePage)
        {
            gridViewInsidePage.DragEnter += new DragEventHandler(gridView_DragEnter);
            gridViewInsidePage.DragDrop += new DragEventHandler(gridView_DragDrop);
            gridViewInsidePage.SelectionChanged += new EventHandler(gridView_SelectionChanged);
            gridViewInsidePage.LostFocus += new EventHandler(gridView_LostFocus);
            gridViewInsidePage.VisibleChanged += new EventHandler(gridView_VisibleChanged);
            gridViewInsidePage.KeyUp += new KeyEventHandler(gridView_KeyUp);
            gridViewInsidePage.KeyDown += new KeyEventHandler(gridView_KeyDown);
            gridViewInsidePage.MouseDown += new MouseEventHandler(gridView_MouseDown);

            gridViewInsidePage.CellMouseUp += new DataGridViewCellMouseEventHandler(gridView_CellMouseUp);
            gridViewInsidePage.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(gridView_ColumnHeaderMouseClick);
            
            // Resizing triggers row auto-sizing on the standard grid and a column-width update on
            // the template grid.
            gridViewInsidePage.ClientSizeChanged += new EventHandler(gridView_ClientSizeChanged);
            
        }/* end: _RegisterEvents */


        /// <summary>
        /// Adds eight columns in the order of eN2PointsColumnHeader, and each one is then fetched
        /// back by position, so indices 0 to 7 must follow the add order. The icon column sizes to
        /// its displayed cells, while the text columns share the rest by fill weight (1+2+2+1+1+1+1
        /// = 9). With 900 pixels left, long name and value get 200 each and every other text column
        /// 100.
        /// </summary>
        private void _createColumns(DoubleBufferDataGridView gridViewInsidePage)
        {
            DataGridViewColumn column = null;
            String columnTitle = String.Empty;

            /*Column 1 for Icon*/
            DataGridViewImageColumn dataGridImageColumn = new DataGridViewImageColumn();
            dataGridImageColumn.Name = Utils.GetTextFromKey(_rsm, eN2PointsColumnHeader.KEY_COLUMN_ICON.ToString());
            dataGridImageColumn.HeaderText = "";
            dataGridImageColumn.Resizable = DataGridViewTriState.False;
            // Programmatic sorting means a click on this header does not sort by itself.
            // gridView_ColumnHeaderMouseClick handles it with StandardWatchRowComparer.
            dataGridImageColumn.SortMode = DataGridViewColumnSortMode.Programmatic;
            dataGridImageColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells;
            gridViewInsidePage.Columns.Add(dataGridImageColumn);


            /*Column 2 for Device Address*/
            gridViewInsidePage.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            // Index 1 assumes the icon column sits at index 0. The same offset holds for every
            // column that follows.
            column = gridViewInsidePage.Columns[1];
            columnTitle = Utils.GetTextFromKey(_rsm, eN2PointsColumnHeader.KEY_COLUMN_DEVADDRESS.ToString());
            ConfigureColumn(column, columnTitle, columnTitle, 1.0F, false, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewColumnSortMode.Automatic);


            /*Column 3 for Long Name*/
            gridViewInsidePage.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            column = gridViewInsidePage.Columns[2];
            columnTitle = Utils.GetTextFromKey(_rsm, eN2PointsColumnHeader.KEY_COLUMN_LONGNAME.ToString());
            ConfigureColumn(column, columnTitle, columnTitle, 2.0F, false, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft, DataGridViewColumnSortMode.Automatic);
           

            /*Column 4 for Value*/
            gridViewInsidePage.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            column = gridViewInsidePage.Columns[3];
            columnTitle = Utils.GetTextFromKey(_rsm, eN2PointsColumnHeader.KEY_COLUMN_VALUE.ToString());
            ConfigureColumn(column, columnTitle, columnTitle, 2.0F, false, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewColumnSortMode.Automatic);
           

            /*Columns 5 for Object Number*/
            gridViewInsidePage.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            column = gridViewInsidePage.Columns[4];
            columnTitle = Utils.GetTextFromKey(_rsm, eN2PointsColumnHeader.KEY_COLUMN_OBJNUM.ToString());
            ConfigureColumn(column, columnTitle, columnTitle, 1.0F, false, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewColumnSortMode.Automatic);


            /*Columns 6 for Region*/
            gridViewInsidePage.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            column = gridViewInsidePage.Columns[5];
            columnTitle = Utils.GetTextFromKey(_rsm, eN2PointsColumnHeader.KEY_COLUMN_REGION.ToString());
            ConfigureColumn(column, columnTitle, columnTitle, 1.0F, false, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewColumnSortMode.Automatic);


            /*Column 7 for SNVT*/
            gridViewInsidePage.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            column = gridViewInsidePage.Columns[6];
            columnTitle = Utils.GetTextFromKey(_rsm, eN2PointsColumnHeader.KEY_COLUMN_SNVT.ToString());
            ConfigureColumn(column, columnTitle, columnTitle, 1.0F, false, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewColumnSortMode.Automatic);


            /*Column 8 for Poll Time*/
            gridViewInsidePage.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            column = gridViewInsidePage.Columns[7];
            columnTitle = Utils.GetTextFromKey(_rsm, eN2PointsColumnHeader.KEY_COLUMN_POLL_RATE.ToString());
            ConfigureColumn(column, columnTitle, columnTitle, 1.0F, false, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewColumnSortMode.Automatic);


        } /* end: _createColumns */


        /// <summary>
        /// Every caller passes the same localized string as both name and header text, and false
        /// for frozen. The columns can therefore be found by their displayed title.
        /// </summary>
        private void ConfigureColumn(DataGridViewColumn col, string name, string headerText, float fillWeight, bool frozen, DataGridViewContentAlignment headerAlignment, DataGridViewContentAlignment defaultCellAlignment, DataGridViewColumnSortMode sortMode){

            col.Name = name;
            col.HeaderText = headerText;
            col.FillWeight = fillWeight;
            col.Frozen = frozen;
            col.HeaderCell.Style.Alignment = headerAlignment;
            col.DefaultCellStyle.Alignment = defaultCellAlignment;
            col.SortMode = sortMode;

        }/* end: ConfigureColumn */


        /// <summary>
        /// Stores the system for rows created later, forwards it to the template manager, and
        /// pushes it into every existing standard row. The rows are cast with as, so every row is
        /// expected to be a WatchedPointDataRow.
        /// </summary>
        public void SetMeasurementSystem(eMeasureSystem MeasurementSystem) {

            _measureSystem = MeasurementSystem;
            _uiTemplateMngr.SetUoM(MeasurementSystem);
            for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
            {
                (_dgvWatchView.Rows[i] as WatchedPointDataRow).MeasurementSystem = MeasurementSystem;
            }

        }/* end: SetMeasurementSystem */


        /// <summary>
        /// Adds at most one row per point object. The duplicate check uses ==, which on
        /// interface-typed operands compares references, so a different object that describes the
        /// same point is still added. RemoveWatchFromStandardView and RefreshWatch match with
        /// Equals instead.
        /// </summary>
        public void AddWatchToStandardView(ICommProN2Point point)
        {   
            bool addToWatch = true;
            if (_dgvWatchView.Rows.Count > 0)
            {
                for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
                {
                    if (((WatchedPointDataRow)_dgvWatchView.Rows[i]).Point == point)
                    {   
                        addToWatch = false;
						break;
                    }
                }
            }

            if (addToWatch)
            {
                // The row receives its type-specific image list and the current measurement system
                // from _createWatchedPoint. It is refreshed only after it has been added to the
                // grid.
                WatchedPointDataRow wp = _createWatchedPoint(point);
                _dgvWatchView.Rows.Add(wp);
                wp.Refresh();
                
                /* The following instruction has to use the _dgvWatchView's SelectedRows layer in order
                 * to properly deselect the selected rows.
                 */
                foreach (DataGridViewRow row in _dgvWatchView.SelectedRows){
                    row.Selected = false;
                }
            }

        }/* end: AddWatchToStandardView */


        /// <summary>
        /// The point is added only when its device already has a row on the template and the
        /// template allows changes. Otherwise the call does nothing and reports nothing.
        /// </summary>
        public void AddWatchToTemplateView(ICommProN2Point point)
        {
            if (_uiTemplateMngr.IsDeviceAppliedOnTemplate(point.DeviceAddress))
            {
                if (_uiTemplateMngr.IsTemplateModifiable)
                {
                    _uiTemplateMngr.AddPointToTemplate(point);
                }
            }
        }/* end: AddWatchToTemplateView */


        /// <summary>
        /// Forwards to the template manager without the device and modifiable checks that
        /// AddWatchToTemplateView makes.
        /// </summary>
        public void RemoveWatchFromTemplateView(ICommProN2Point point)
        {
            _uiTemplateMngr.RemovePointToTemplate(point);
        }/* end: RemoveWatchFromTemplateView */


        /// <summary>
        /// Compares each row's point with Equals, then disposes the matching row before removing it
        /// from the grid.
        /// </summary>
        public void RemoveWatchFromStandardView(ICommProN2Point point)
        {
            for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
            {
                WatchedPointDataRow row = (WatchedPointDataRow)_dgvWatchView.Rows[i];

                if ((row.Point).Equals(point))
                {
                    row.Dispose();
                    _dgvWatchView.Rows.Remove(row);
                }
            }
        }/* end: RemoveWatchFromStandardView */


        /// <summary>
        /// Clears the rows of both grids. _selPoints and _selDevs keep their contents.
        /// </summary>
        public void ClearWatchList()
        {
            _dgvWatchView.Rows.Clear();
            _dgvDeviceView.Rows.Clear();
        }/* end: ClearWatchList */


        /// <summary>
        /// Overload taking a device, which looks up the device's N2Address and scans the standard
        /// grid.
        /// </summary>
        public List<ICommProN2Point> GetStandardPointsByDevice(IN2Device device)
        {
            return _retriveStandardPointsByDevice(device.N2Address);
        }/* end: GetStandardPointsByDevice */


        /// <summary>
        /// Overload taking an address string directly. Matching is by string equality on
        /// DeviceAddress.
        /// </summary>
        public List<ICommProN2Point> GetStandardPointsByDevice(String devAddress)
        {
            return _retriveStandardPointsByDevice(devAddress);
        }/* end: GetStandardPointsByDevice */


        /// <summary>
        /// Returns the non-empty point cells of the template rows whose device address matches.
        /// </summary>
        public List<ICommProN2Point> GetTemplatePointsByDevice(String devAddress)
        {
            return _retriveTemplatePointsByDevice(devAddress);
        }/* end: GetTemplatePointsByDevice */


        /// <summary>
        /// Combines the standard and template points of one device without duplicates; see
        /// _retriveAllPointsByDevice.
        /// </summary>
        public List<ICommProN2Point> GetAllPointsByDevice(String devAddress)
        {
            return _retriveAllPointsByDevice(devAddress);
        }/* end: GetAllPointsByDevice */


        /// <summary>
        /// Standard rows are matched by address string and validated. Template rows are matched by
        /// device reference, and only their cells that hold a point are refreshed.
        /// InvalidateWatchesByDevice is the counterpart.
        /// </summary>
        public void ValidateWatchesByDevice(IN2Device device)
        {
            for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
            {
                WatchedPointDataRow watchRow = (WatchedPointDataRow)_dgvWatchView.Rows[i];

                if (watchRow.Point.DeviceAddress == device.N2Address)
                {
                    watchRow.Validate();
                }
            }
            for (int i = 0; i < _dgvDeviceView.Rows.Count; i++)
            {
                DeviceWatchTemplateDataRow devWatchRow = (DeviceWatchTemplateDataRow)_dgvDeviceView.Rows[i];

                if ((IN2Device)devWatchRow.Device == device)
                {
                    foreach (DataGridViewCell cell in devWatchRow.Cells)
                    {
                        WatchedPointDataCell watchCell = cell as WatchedPointDataCell;
                        if (watchCell != null)
                        {
                            if (watchCell.Point != null)
                            {
                                watchCell.Refresh();
                            }
                        }
                    }
                }
            }


        }/* end: ValidateWatchesByDevice */


        /// <summary>
        /// Marks the device's points as invalid in both grids. Unlike ValidateWatchesByDevice,
        /// every WatchedPointDataCell in a matching template row is invalidated, even one with no
        /// point.
        /// </summary>
        public void InvalidateWatchesByDevice(IN2Device device)
        {
            for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
            {
                WatchedPointDataRow watchRow = (WatchedPointDataRow)_dgvWatchView.Rows[i];

                if (watchRow.Point.DeviceAddress == device.N2Address)
                {
                    watchRow.Invalidate();
                }
            }
            for (int i = 0; i < _dgvDeviceView.Rows.Count; i++)
            {
                DeviceWatchTemplateDataRow devWatchRow = (DeviceWatchTemplateDataRow)_dgvDeviceView.Rows[i];

                if ((IN2Device)devWatchRow.Device == device)
                {
                    foreach (DataGridViewCell cell in devWatchRow.Cells)
                    {
                        WatchedPointDataCell watchCell = cell as WatchedPointDataCell;
                        if (watchCell != null)
                        {
                            watchCell.Invalidate();
                        }
                    }
                }
            }
        }/* end: InvalidateWatchesByDevice */


        /// <summary>
        /// May be called from a non-UI thread. In that case it re-invokes itself on the grid's
        /// thread through Invoke, which blocks until that call finishes. Highlighting is separate
        /// from grid selection: only rows matched with Equals become highlighted, and every other
        /// row is cleared.
        /// </summary>
        private void _SelectPoint(ICommProN2Point point)
        {
            if (_dgvWatchView.InvokeRequired)
            {
                SelectPointCallback cb = new SelectPointCallback(_SelectPoint);
                _dgvWatchView.Invoke(cb, new Object[] { point });
            }
            else
            {
                // Layout is suspended while many rows may change their highlight, and
                // PerformLayout applies it once afterwards.
                _dgvWatchView.SuspendLayout();
                
                foreach (WatchedPointDataRow row in _dgvWatchView.Rows)
                {
                    if (row.Point.Equals(point))
                    {
                        if (!row.Highlighted)
                        {
                            row.Highlighted = true;
                            // Scrolls only when the row was not already highlighted, so selecting
                            // the same point again does not move the view.
                            row.DataGridView.FirstDisplayedScrollingRowIndex = row.Index;
                        }
                    }
                    else
                    {
                        if (row.Highlighted)
                        {
                            row.Highlighted = false;
                        }
                    }
                }
                _dgvWatchView.PerformLayout();
            }
        }


        /// <summary>
        /// Public entry point. The thread marshaling happens inside _SelectPoint.
        /// </summary>
        public void SelectPoint(ICommProN2Point point) {
            _SelectPoint(point);
        }/* edn: SelectPoint */


        /// <summary>
        /// Returns the live list, not a snapshot, so it changes as the handlers rebuild it.
        /// </summary>
        public List<ICommProN2Point> SelectedPoints {
            get {
                return _selPoints;
            }
        }/* end: SelectedPoints */


        /// <summary>
        /// Searches both grids by device address, region index and object number rather than by
        /// identity. Because _res is overwritten on each scan, the first result is saved before the
        /// second scan. For example, a point only on the template gives false after the first scan,
        /// then true after the second, and the method returns true.
        /// </summary>
        public bool Contains(ICommProN2Point point)
        {
            bool res = false;
            
            _ContainsWatch(_dgvWatchView, point);
            res = _res;
            _ContainsWatch(_dgvDeviceView, point);
            res = _res || res;

            return res;

        }/* end: Contains */


        /// <summary>
        /// Clears the grid selection of the standard grid only. Highlight flags are not touched.
        /// </summary>
        public void SetWhiteBkgd() {
            
            if (_dgvWatchView.Rows.Count > 0) {
                
                foreach (WatchedPointDataRow row in _dgvWatchView.SelectedRows) {
                    row.Selected = false;
                }
            }

        }/* end: SetWhiteBkgd */


        /// <summary>
        /// Exposes the standard grid's live row collection, not a copy.
        /// </summary>
        public DataGridViewRowCollection Rows {
            get {
                return _dgvWatchView.Rows;
            }
        }/* end: Rows */


        /// <summary>
        /// Refreshes every standard row whose point is Equal to the given one.
        /// </summary>
        public void RefreshWatch(ICommProN2Point point)
        {
            for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
            {
                WatchedPointDataRow row = (WatchedPointDataRow)_dgvWatchView.Rows[i];

                if ((row.Point).Equals(point))
                {
                    row.Refresh();
                }
            }
        }/* end: RefreshWatch */


        /// <summary>
        /// Exposes the template manager through its interface.
        /// </summary>
        internal IUIWatchTemplateManager UIWatchTemplateMngr
        {
            get { return _uiTemplateMngr; }
        }/* end: UIWatchTemplateMngr */


        /// <summary>
        /// This and the following template methods forward unchanged to the template manager.
        /// </summary>
        internal void DefineWatchTemplate(IFxDevice device)
        {
            _uiTemplateMngr.DefineWatchTemplate(device);
        }/* end: DefineWatchTemplate */


        internal void ApplyWatchTemplate(IFxDevice device)
        {
            _uiTemplateMngr.ApplyWatchTemplate(device);
        }/* end: ApplyWatchTemplate */


        internal void RemoveWatchTemplate(IFxDevice device)
        {
            _uiTemplateMngr.RemoveWatchTemplate(device);
        }/* end: RemoveWatchTemplate */


        /// <summary>
        /// Forwards the clear request. The template grid's rows are handled by the manager, not
        /// here.
        /// </summary>
        internal void ClearWatchTemplate() {
            _uiTemplateMngr.ClearWatchTemplate();
        }/* end: ClearWatchTemplate */


        internal void LoadWatchTemplate()
        {
            _uiTemplateMngr.LoadWatchTemplate();
        }/* end: LoadWatchTemplate */


        internal void SaveWatchTemplate()
        {
            _uiTemplateMngr.SaveWatchTemplate();
        }/* end: SaveWatchTemplate */


        /// <summary>
        /// Re-sorts the template grid in the direction shown by the header glyph, without toggling
        /// it. SortOrder None, Ascending and Descending are 0, 1 and 2; subtracting 1 gives -1, 0
        /// and 1. So Ascending maps to ListSortDirection.Ascending (0) and Descending to Descending
        /// (1). None gives -1, which Enum.Parse accepts, and RowComparer then keeps its previous
        /// modifier.
        /// </summary>
        internal void SortWatchTemplate()
        {
            int tempCount = (int)_dgvDeviceView.Columns[1].HeaderCell.SortGlyphDirection - 1;
            ListSortDirection direction = (ListSortDirection)Enum.Parse(typeof(ListSortDirection), tempCount.ToString());
            _dgvDeviceView.Sort(new TemplateWatchRowComparer(direction));
        }/* end: SortWatchTemplate */


        internal void ExportWatchData()
        {
            _uiTemplateMngr.ExportWatchData();
        }/* end: ExportWatchData */


        /// <summary>
        /// Returns the position of the selected tab cast to eWatchTabs. If no tab matches, it
        /// returns -1 cast to the enum.
        /// </summary>
        internal eWatchTabs SelectedTab
        {
            get
            {
                int tabIndx = -1;
                for (int i = 0; i < _tabWatchView.Tabs.Count; i++)
                {
                    if (_tabWatchView.Tabs[i] == _tabWatchView.SelectedTab)
                    {
                        tabIndx = i;
                        break;
                    }
                }

                return (eWatchTabs)tabIndx;
            }
        }/* end: SelectedTab */


        /// <summary>
        /// No range check is made here; the index goes straight to the Tabs collection.
        /// </summary>
        internal void SelectTab(int tabIndx) {
            _tabWatchView.SelectedTab = _tabWatchView.Tabs[tabIndx];
        }/* end: SelectTab */


        /// <summary>
        /// Recomputes each point's WatchVisualization from the grids. It starts at None, becomes
        /// Standard when the same object is in a standard row, and then becomes Template (if it was
        /// still None) or Both when a template cell holds it. For example, a point in both grids
        /// goes None, then Standard, then Both. Matching is by reference.
        /// </summary>
        internal void SetWatchesVisualization(List<ICommProN2Point> points)
        {
            foreach (ICommProN2Point point in points)
            {
                point.WatchVisualization = eWatchVisualization.None;

                // Si esta en la ventana general
                for (int index = 0; index < _dgvWatchView.Rows.Count; index++)
                {
                    WatchedPointDataRow row = (WatchedPointDataRow)_dgvWatchView.Rows[index];
                    if (point == row.Point)
                    {
                        point.WatchVisualization = eWatchVisualization.Standard;
                        break;
                    }
                }

                // Si esta en la template
                for (int index = 0; index < _dgvDeviceView.Rows.Count; index++)
                {
                    DeviceWatchTemplateDataRow row = (DeviceWatchTemplateDataRow)_dgvDeviceView.Rows[index];
                    foreach (DataGridViewCell cell in row.Cells) {
                        WatchedPointDataCell watchCell = cell as WatchedPointDataCell;
                        if (watchCell != null && watchCell.Point != null)
                        {
                            if (point == watchCell.Point)
                            {
                                // Esta en ventana general?
                                if (watchCell.Point.WatchVisualization == eWatchVisualization.None)
                                {
                                    watchCell.Point.WatchVisualization = eWatchVisualization.Template;
                                    break;
                                }
                                else
                                {
                                    watchCell.Point.WatchVisualization = eWatchVisualization.Both;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }/* end: SetWatchesVisualization */

        #endregion

        #region Events


        /// <summary>
        /// Runs before KeyUp. On Delete in the template grid, it suppresses the key press when a
        /// modifiable template exists, and gathers the selected devices and their template points.
        /// _selDevs is rebuilt, but _selPoints is only appended to, not cleared.
        /// </summary>
        private void gridView_KeyDown(System.Object sender, KeyEventArgs e)
        {
            if (e.KeyValue == (int)Keys.Delete)
            {
                if (_currentDgv == _dgvDeviceView)
                {
                    if (_uiTemplateMngr.ExistTemplate &&
                        _uiTemplateMngr.IsTemplateModifiable)
                    {
                        // Avoid warning message when device templates is selected
                        e.SuppressKeyPress = true;
                    }

                    _selDevs.Clear();
                    foreach (DeviceWatchTemplateDataRow row in _dgvDeviceView.SelectedRows)
                    {
                        _selDevs.Add((IN2Device)row.Device);

                        foreach (ICommProN2Point point in GetTemplatePointsByDevice(((IN2Device)row.Device).N2Address))
                        {
                            _selPoints.Add(point);
                        }
                    }
                }
            }
        }/* end: gridView_KeyDown */


        /// <summary>
        /// Delete on a modifiable template clears _selDevs and stops, so nothing is removed. Any
        /// other Delete sends the gathered selection to _RemoveFromWatchSelectedPoint. Ctrl+A in
        /// the standard grid selects every row and fills _selPoints without duplicates.
        /// </summary>
        private void gridView_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyValue == (int)Keys.Delete)
            {
                if (_currentDgv == _dgvDeviceView)
                {
                    if (_uiTemplateMngr.ExistTemplate &&
                        _uiTemplateMngr.IsTemplateModifiable)
                    {
                        _selDevs.Clear();
                        // Avoid warning message when device templates is selected
                        e.SuppressKeyPress = true;

                        return;
                    }
                }

                _RemoveFromWatchSelectedPoint();
            }
            else if ((e.Control) && (e.KeyCode == Keys.A))
            {
                _selPoints.Clear();
                if (_currentDgv == _dgvWatchView)
                {
                    for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
                    {
                        _dgvWatchView.Rows[i].Selected = true;

                        WatchedPointDataRow row = (WatchedPointDataRow)_dgvWatchView.Rows[i];
                        if (!_selPoints.Contains(row.Point))
                        {
                            _selPoints.Add(row.Point);
                        }
                    }
                }
            }
            else
            {
                // Any other key rebuilds _selDevs from the template grid's selection. _selPoints
                // is cleared only when the key came from the template grid, so a key in the
                // standard grid appends template points to the existing list.
                _selDevs.Clear();
                if (sender == _dgvDeviceView)
                {
                    _selPoints.Clear();
                }
                foreach (DeviceWatchTemplateDataRow row in _dgvDeviceView.SelectedRows)
                {
                    _selDevs.Add((IN2Device)row.Device);

                    foreach (ICommProN2Point point in GetTemplatePointsByDevice(((IN2Device)row.Device).N2Address))
                    {
                        _selPoints.Add(point);
                    }
                }
            }
        }/* end: gridView_KeyUp */


        /// <summary>
        /// Exactly one selected row starts the delayed click thread. Any other count in the
        /// standard grid, including zero, rebuilds _selPoints from the selected rows; in the
        /// template grid it changes nothing.
        /// </summary>
        private void gridView_SelectionChanged(System.Object sender, EventArgs e)
        {
            DataGridViewSelectedRowCollection selRows = ((DoubleBufferDataGridView)sender).SelectedRows;

            if (selRows.Count == 1)
            {
                _currentRow = selRows[0];
                // A new thread is started for every single-row change and is never joined.
                // FirePollingEvent runs on it, so SelectedItemEvent is raised off the UI thread.
                t = new Thread(new ParameterizedThreadStart(FirePollingEvent));
                t.Start(_currentRow);
            }
            else
            {
                // On multi-row selection, the selection list is rebuilt from the watch-view
                // rows that are currently selected.
                if (sender == _dgvWatchView)
                {
                    _selPoints.Clear();
                    for (int i = 0; i < _dgvWatchView.SelectedRows.Count; i++)
                    {
                        WatchedPointDataRow row = (WatchedPointDataRow)_dgvWatchView.SelectedRows[i];
                        if (!_selPoints.Contains(row.Point))
                        {
                            _selPoints.Add(row.Point);
                        }
                    }
                }
                else
                {
                    return;
                }
            }
        }/* end: gridView_SelectionChanged */


        /// <summary>
        /// Acts only on the template grid. A right-click that hits no displayed row clears the
        /// selection and opens the template menu. Any other button raises SelectedItemEvent for the
        /// point cell under the cursor; all rows are scanned without stopping at the first hit.
        /// </summary>
        private void gridView_MouseDown(object sender, MouseEventArgs e)
        {
            if (sender == _dgvDeviceView)
            {
                if (e.Button == MouseButtons.Right)
                {
                    bool hitTestRes = false;
                    for (int i = 0; i < _dgvDeviceView.Rows.Count; i++)
                    {
                        // With cutOverflow set to true, a row scrolled out of view yields an empty
                        // rectangle, so only visible rows count as hits.
                        System.Drawing.Rectangle rowDisplayRect = _dgvDeviceView.GetRowDisplayRectangle(i, true);

                        if (rowDisplayRect.Contains(e.X, e.Y))
                        {
                            hitTestRes = true;
                        }
                    }

                    if (!hitTestRes)
                    {
                        foreach (DataGridViewRow row in _dgvDeviceView.SelectedRows)
                        {
                            row.Selected = false;
                        }

                        _createContextMenuForCustomTemplate();
                    }
                }
                else
                {
                    foreach (DataGridViewRow row in _dgvDeviceView.Rows)
                    {
                        foreach (DataGridViewCell cell in row.Cells)
                        {
                            WatchedPointDataCell watchCell = cell as WatchedPointDataCell;
                            if (watchCell != null)
                            {
                                if (watchCell.Point != null)
                                {
                                    Rectangle cellDisplayRect = _dgvDeviceView.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, true);

                                    if (cellDisplayRect.Contains(e.X, e.Y))
                                    {
                                        if (SelectedItemEvent != null)
                                        {
                                            List<ICommProN2Item> items = new List<ICommProN2Item>();
                                            items.Add((ICommProN2Item)watchCell.Point);
                                            SelectedItemEventArgs selArgs = new SelectedItemEventArgs(items);
                                            SelectedItemEvent(this, selArgs);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }/* end: gridView_MouseDown */


        /// <summary>
        /// Ignores clicks on the header row (RowIndex -1). Both selection lists are cleared and
        /// then rebuilt from the grid that was clicked. editableResult starts true and becomes
        /// false as soon as any gathered row or cell is not editable, and it decides what the point
        /// menu allows.
        /// </summary>
        private void gridView_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            bool editableResult = false;

            if (e.RowIndex != -1)
            {
                if (_selPoints.Count > 0)
                {
                    _selPoints.Clear();
                }
                if (_selDevs.Count > 0)
                {
                    _selDevs.Clear();
                }

                editableResult = true;
                
                if (sender == _dgvWatchView)
                {
                    // Clears the highlights set by SelectPoint, so the standard grid shows only
                    // the real selection.
                    _DeselectAll();

                    // Standard View
                    for (int i = 0; i < _dgvWatchView.SelectedRows.Count; i++)
                    {
                        WatchedPointDataRow row = (WatchedPointDataRow)_dgvWatchView.SelectedRows[i];
                        if (!row.IsEditable)
                        {
                            editableResult = false;
                        }
                        if (!_selPoints.Contains(row.Point))
                        {
                            _selPoints.Add(row.Point);
                        }
                    }

                    if (e.Button == MouseButtons.Right)
                    {
                        // A right-click on a row outside the current selection replaces the
                        // selection with that row alone. Its editability then comes from that row
                        // and is turned off when the point is attached.
                        WatchedPointDataRow selectRow = (WatchedPointDataRow)_dgvWatchView.Rows[e.RowIndex];

                        if (!(_dgvWatchView.SelectedRows).Contains(selectRow))
                        {
                            //The SelectedRows collection has to be unselected
                            //instead of the _dgvWatchView rows
                            foreach (DataGridViewRow row in _dgvWatchView.SelectedRows)
                            {
                                row.Selected = false;
                            }
                            if (_selPoints.Count > 0)
                            {
                                _selPoints.Clear();
                            }

                            selectRow.Selected = true;
                            editableResult = selectRow.IsEditable;

                            if (selectRow.Point.IsAttached)
                            {
                                editableResult = false;
                            }

                            _selPoints.Add(selectRow.Point);
                        }


                        // The point menu is shown only when at least one point was gathered.
                        if (_selPoints.Count != 0)
                        {
                            _createContextMenuForStandardWatch(editableResult);
                        }
                    }
                }
                else
                {   // Custom Template
                    // Set when the clicked column holds a WatchedPointDataCell in any selected
                    // row. It decides between the point menu and the template menu.
                    bool pointsSelected = false;

                    for (int i = 0; i < _dgvDeviceView.SelectedRows.Count; i++)
                    {
                        DeviceWatchTemplateDataRow row = (DeviceWatchTemplateDataRow)_dgvDeviceView.SelectedRows[i];

                        if (!_selDevs.Contains((IN2Device)row.Device)) {
                            _selDevs.Add((IN2Device)row.Device);
                        }

                        // Only the cell in the clicked column of each selected row is considered,
                        // so each device row contributes at most one point.
                        WatchedPointDataCell pointCell = row.Cells[e.ColumnIndex] as WatchedPointDataCell;
                        if (pointCell != null)
                        {
                            if (!pointCell.IsEditable)
                            {
                                editableResult = false;
                            }
                            
                            if(pointCell.Point != null){
                                if(!_selPoints.Contains(pointCell.Point)){
                                    _selPoints.Add(pointCell.Point);
                                }
                            }

                            pointsSelected = true;
                        }
                    }

                    if (e.Button == MouseButtons.Right)
                    {
                        // Right-clicking an unselected template row reselects only that row and
                        // its device. _selPoints keeps the points gathered from the selection
                        // before it.
                        DataGridViewRow selectRow = _dgvDeviceView.Rows[e.RowIndex];

                        if (!(_dgvDeviceView.SelectedRows).Contains(selectRow))
                        {
                            foreach (DataGridViewRow row in _dgvDeviceView.SelectedRows)
                            {
                                row.Selected = false;
                            }
                            if (_selDevs.Count > 0)
                            {
                                _selDevs.Clear();
                            }

                            selectRow.Selected = true;
                            _selDevs.Add((IN2Device)((DeviceWatchTemplateDataRow)selectRow).Device);
                        }

                        if (pointsSelected)
                        {
                            if (_selPoints.Count != 0)
                            {
                                _createContextMenuForStandardWatch(editableResult);
                            }
                        }
                        else
                        {
                            _createContextMenuForCustomTemplate();
                        }
                    }
                }
            }
        }
        /* end: gridView_CellMouseUp */


        private void gridView_LostFocus(System.Object sender, System.EventArgs e) {
            // Clears the grid selection and the standard-grid highlights. _selPoints and _selDevs
            // are left as they are.
            DataGridView dgv = (DoubleBufferDataGridView)sender;

            foreach (DataGridViewRow row in dgv.Rows) {
                if (row.Selected == true) {
                    row.Selected = false;
                }
            }

            _DeselectAll();
        }/* end: gridView_LostFocus */


        /// <summary>
        /// Fires on both the grid being shown and the one being hidden, so _currentDgv ends up as
        /// the last of the two to fire. Select() then activates that grid.
        /// </summary>
        private void gridView_VisibleChanged(System.Object sender, EventArgs e)
        {
            _currentDgv = (DoubleBufferDataGridView)sender;
            _currentDgv.Select();
        }/* end: gridView_VisibleChanged */


        /// <summary>
        /// Expects the dragged data to be an N2TreeNodeItem. No row is added here; a WatchAdd
        /// operation with that single point is raised for the subscriber of PerformOperationEvent.
        /// </summary>
        private void gridView_DragDrop(System.Object sender, DragEventArgs e) {

            N2TreeNodeItem n2NodeItem = (N2TreeNodeItem)e.Data.GetData(typeof(N2TreeNodeItem));
            List<ICommProN2Point> points = new List<ICommProN2Point>();
            points.Add(n2NodeItem.N2Point);
            UIPointOperationEventArgs stdArgs = new UIPointOperationEventArgs(points, eUIOperationType.WatchAdd);
            PerformOperationEvent(this, stdArgs);

        }/* end: gridView_DragDrop */


        private void gridView_DragEnter(System.Object sender, DragEventArgs e)
        {
            // Accepts whatever effect the source allows, without checking the data type; the type
            // is only checked on drop.
            e.Effect = e.AllowedEffect;
        }/* end: gridView_DragEnter */


        /// <summary>
        /// In the standard grid, only the icon column sorts: it toggles the direction field and
        /// sorts by type, then address. In the template grid, only column 1 sorts: it reads the
        /// current glyph, flips it and sorts by numeric address. For example, a glyph of None (0)
        /// gives -1, which is not Ascending, so the result is Ascending.
        /// </summary>
        private void gridView_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (sender == _dgvWatchView)
            {
                if (e.ColumnIndex == 0)
                {
                    if (!(direction == ListSortDirection.Descending))
                    {
                        _dgvWatchView.Columns[0].HeaderCell.SortGlyphDirection = SortOrder.Descending;
                        direction = ListSortDirection.Descending;
                    }
                    else
                    {
                        _dgvWatchView.Columns[0].HeaderCell.SortGlyphDirection = SortOrder.Ascending;
                        direction = ListSortDirection.Ascending;
                    }
                    _dgvWatchView.Sort(new StandardWatchRowComparer(direction));
                }
            }
            else
            {
                if (e.ColumnIndex == 1)
                {
                    int tempCount = (int)_dgvDeviceView.Columns[1].HeaderCell.SortGlyphDirection - 1;
                    // This local shadows the direction field, so template sorting never changes
                    // the standard grid's stored direction.
                    ListSortDirection direction = (ListSortDirection)Enum.Parse(typeof(ListSortDirection), tempCount.ToString());

                    if (direction == ListSortDirection.Ascending)
                    {
                        _dgvDeviceView.Columns[1].HeaderCell.SortGlyphDirection = SortOrder.Descending;
                        direction = ListSortDirection.Descending;
                    }
                    else
                    {
                        _dgvDeviceView.Columns[1].HeaderCell.SortGlyphDirection = SortOrder.Ascending;
                        direction = ListSortDirection.Ascending;
                    }
                    _dgvDeviceView.Sort(new TemplateWatchRowComparer(direction));
                }
            }
        }/* end: gridView_ColumnHeaderMouseClick */


        /// <summary>
        /// Any exception thrown while resizing is swallowed. The null check covers size changes
        /// that happen before the template manager is created in the constructor.
        /// </summary>
        private void gridView_ClientSizeChanged(object sender, EventArgs e)
        {

            DataGridView dgv = (DoubleBufferDataGridView)sender;

            try
            {
                if (dgv == _dgvWatchView)
                {
                    _dgvWatchView.AutoResizeRows();    
                }
                else
                {
                    if (_uiTemplateMngr != null){
                        _uiTemplateMngr.UpdateColumnsWidth();
                    }
                }
            }
            catch
            {
                return;
            }

        }/* end: gridView_ClientSizeChanged */

        #endregion

        #region Context Menu

        /// <summary>
        /// Callback handed to each context menu. It maps the chosen operation to a helper; template
        /// operations share _performTemplateOperation, and any other value is ignored.
        /// </summary>
        private void HandleCtxMenuSelectedOperation(eUIOperationType Operation)
        {
            switch (Operation)
            {
                case eUIOperationType.PointRead:
                    _ReadSelectedPoint();
                    break;
                case eUIOperationType.PointWrite:
                    _WriteSelectedPoint();
                    break;

                case eUIOperationType.PointOverride:
                    _OverrideSelectedPoint();
                    break;

                case eUIOperationType.PointRelease:
                    _ReleaseSelectedPoint();
                    break;

                case eUIOperationType.WatchRemove:
                    _RemoveFromWatchSelectedPoint();
                    break;

                case eUIOperationType.ShowDetailsView:
                    _ShowPointDetails();
                    break;

                case eUIOperationType.WatchChangePointPoll:
                    _changePointPollToSelectedPoint();
                    break;

                case eUIOperationType.LoadWatchTemplate:
                    _performTemplateOperation(eUIOperationType.LoadWatchTemplate);
                    break;

                case eUIOperationType.SaveWatchTemplate:
                    _performTemplateOperation(eUIOperationType.SaveWatchTemplate);
                    break;

                case eUIOperationType.ClearWatchTemplate:
                    _performTemplateOperation(eUIOperationType.ClearWatchTemplate);
                    break;

                case eUIOperationType.RemoveWatchedDevice:
                    _performTemplateOperation(eUIOperationType.RemoveWatchedDevice);
                    break;

                case eUIOperationType.ExportDeviceWatchData:
                    _performTemplateOperation(eUIOperationType.ExportDeviceWatchData);
                    break;

                default:
                    break;
            }
        }/* end: HandleCtxMenuSelectedOperation */


        /// <summary>
        /// Raised only when the current grid has a selection. The args carry the operation type but
        /// no point list.
        /// </summary>
        private void _ReadSelectedPoint()
        {
            if (_currentDgv.SelectedRows.Count != 0)
            {
                if (PerformOperationEvent != null)
                {
                    UIOperationEventArgs stdArgs = new UIOperationEventArgs(eUIOperationType.PointRead);
                    PerformOperationEvent(this, stdArgs);
                }
            }
        }/* end: _ReadSelectedPoint */


        /// <summary>
        /// Passes _selPoints with the write request, but only when the current grid has a
        /// selection.
        /// </summary>
        private void _WriteSelectedPoint()
        {
            if (_currentDgv.SelectedRows.Count != 0)
            {
                if (PerformOperationEvent != null)
                {
                    UIPointOperationEventArgs stdArgs = new UIPointOperationEventArgs(_selPoints, eUIOperationType.PointWrite);
                    PerformOperationEvent(this, stdArgs);
                }
            }
        }/* end: _WriteSelectedPoint */


        /// <summary>
        /// Same pattern as write: checks the current grid's selection and passes _selPoints.
        /// </summary>
        private void _OverrideSelectedPoint()
        {
            if (_currentDgv.SelectedRows.Count != 0)
            {
                if (PerformOperationEvent != null)
                {
                    UIPointOperationEventArgs stdArgs = new UIPointOperationEventArgs(_selPoints, eUIOperationType.PointOverride);
                    PerformOperationEvent(this, stdArgs);
                }
            }
        }/* end: _OverrideSelectedPoint */


        /// <summary>
        /// Same pattern as write: checks the current grid's selection and passes _selPoints.
        /// </summary>
        private void _ReleaseSelectedPoint()
        {
            if (_currentDgv.SelectedRows.Count != 0)
            {
                if (PerformOperationEvent != null)
                {
                    UIPointOperationEventArgs stdArgs = new UIPointOperationEventArgs(_selPoints, eUIOperationType.PointRelease);
                    PerformOperationEvent(this, stdArgs);
                }
            }
        }/* end: _ReleaseSelectedPoint */


        /// <summary>
        /// Raises WatchRemove with _selPoints and then clears the list. On the template grid it
        /// also removes each selected device's template and clears _selDevs. Nothing happens when
        /// there is no subscriber.
        /// </summary>
        private void _RemoveFromWatchSelectedPoint()
        {
            if (PerformOperationEvent != null)
            {
                UIPointOperationEventArgs stdArgs = new UIPointOperationEventArgs(_selPoints, eUIOperationType.WatchRemove);
                PerformOperationEvent(this, stdArgs);
                _selPoints.Clear();

                if (_currentDgv == _dgvDeviceView)
                {
                    foreach (IN2Device device in _selDevs)
                    {
                        RemoveWatchTemplate(device as IFxDevice);
                    }
                    _selDevs.Clear();
                }
            }
        }/* end: _RemoveFromWatchSelectedPoint */


        /// <summary>
        /// Has no selection check, unlike the point operations above.
        /// </summary>
        private void _ShowPointDetails()
        {
            if (PerformOperationEvent != null)
            {
                UIOperationEventArgs stdArgs = new UIOperationEventArgs(eUIOperationType.ShowDetailsView);
                PerformOperationEvent(this, stdArgs);
            }
        }/* end: _ShowPointDetails */


        /// <summary>
        /// Checks the standard grid's selection rather than _currentDgv before raising the poll
        /// change.
        /// </summary>
        private void _changePointPollToSelectedPoint()
        {
            if (_dgvWatchView.SelectedRows.Count != 0)
            {
                if (PerformOperationEvent != null)
                {
                    UIPointOperationEventArgs stdArgs = new UIPointOperationEventArgs(_selPoints, eUIOperationType.WatchChangePointPoll);
                    PerformOperationEvent(this, stdArgs);
                }
            }
        }/* end: _changePointPollToSelectedPoint */



        /// <summary>
        /// RemoveWatchedDevice carries _selDevs. ClearWatchTemplate carries every device listed in
        /// the template grid, as gathered by the template manager. Every other operation carries
        /// only its type, and nothing is raised without a subscriber.
        /// </summary>
        private void _performTemplateOperation(eUIOperationType opType)
        {
            UIOperationEventArgs stdArgs;
            if (opType == eUIOperationType.RemoveWatchedDevice)
            {
                stdArgs = new UIDeviceOperationEventArgs(_selDevs, opType);
            }
            else if (opType == eUIOperationType.ClearWatchTemplate)
            {
                stdArgs = new UIDeviceOperationEventArgs(_uiTemplateMngr.GetDevicesList(_dgvDeviceView.Rows), opType);
            }
            else
            {
                stdArgs = new UIOperationEventArgs(opType);
            }

            if (PerformOperationEvent != null)
            {
                PerformOperationEvent(this, stdArgs);
            }
        }/* end: _performTemplateOperation */


        /// <summary>
        /// Address match uses string equality, so "5" and "05" count as different addresses.
        /// </summary>
        private List<ICommProN2Point> _retriveStandardPointsByDevice(String devAddress)
        {
            List<ICommProN2Point> pointsList = new List<ICommProN2Point>();

            for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
            {
                WatchedPointDataRow row = (WatchedPointDataRow)_dgvWatchView.Rows[i];

                if (row.Point.DeviceAddress == devAddress)
                {
                    pointsList.Add(row.Point);
                }
            }

            return pointsList;
        }/* end: _retriveStandardPointsByDevice */


        /// <summary>
        /// Points are taken in cell order from every matching device row. No duplicates are
        /// removed.
        /// </summary>
        private List<ICommProN2Point> _retriveTemplatePointsByDevice(String devAddress)
        {
            List<ICommProN2Point> pointsList = new List<ICommProN2Point>();
            for (int i = 0; i < _dgvDeviceView.Rows.Count; i++)
            {
                DeviceWatchTemplateDataRow devRow = (DeviceWatchTemplateDataRow)_dgvDeviceView.Rows[i];

                if (((IN2Device)devRow.Device).N2Address == devAddress)
                {
                    foreach (DataGridViewCell cell in devRow.Cells)
                    {
                        WatchedPointDataCell pointCell = cell as WatchedPointDataCell;
                        if (pointCell != null)
                        {
                            if (pointCell.Point != null)
                            {
                                pointsList.Add(pointCell.Point);
                            }
                        }
                    }
                }
            }

            return pointsList;
        }/* end: _retriveTemplatePointsByDevice */


        /// <summary>
        /// Standard points come first. Template points are appended only when not already present,
        /// so standard A plus template A and B gives [A, B].
        /// </summary>
        private List<ICommProN2Point> _retriveAllPointsByDevice(String devAddress)
        {
            List<ICommProN2Point> pointsList = new List<ICommProN2Point>();
            for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
            {
                WatchedPointDataRow row = (WatchedPointDataRow)_dgvWatchView.Rows[i];

                if (row.Point.DeviceAddress == devAddress)
                {
                    pointsList.Add(row.Point);
                }
            }
            for (int i = 0; i < _dgvDeviceView.Rows.Count; i++)
            {
                DeviceWatchTemplateDataRow devRow = (DeviceWatchTemplateDataRow)_dgvDeviceView.Rows[i];

                if (((IN2Device)devRow.Device).N2Address == devAddress)
                {
                    foreach (DataGridViewCell cell in devRow.Cells)
                    {
                        WatchedPointDataCell pointCell = cell as WatchedPointDataCell;
                        if (pointCell != null)
                        {
                            if (pointCell.Point != null)
                            {
                                if (!pointsList.Contains(pointCell.Point))
                                {
                                    pointsList.Add(pointCell.Point);
                                }
                            }
                        }
                    }
                }
            }

            return pointsList;
        }/* end: _retriveAllPointsByDevice */

        #endregion

        #region ContextMenus

        /// <summary>
        /// The flag tells the menu whether any template rows are selected.
        /// </summary>
        private void _createContextMenuForCustomTemplate()
        {
            _ctxMenu = new WatchCommProContextMenu(_rsm,
                                          new CommProContextMenu.SelectedOperationCallBack(HandleCtxMenuSelectedOperation),
                                          _uiTemplateMngr,
                                          (_dgvDeviceView.SelectedRows.Count > 0));
            _ctxMenu.Show();
        }/* end: _createContextMenuForCustomTemplate */


        /// <summary>
        /// The menu receives the live _selPoints list and the editability computed by the caller.
        /// </summary>
        private void _createContextMenuForStandardWatch(bool canEdit)
        {
                _ctxMenu = new WatchCommProContextMenu(_rsm,
                                              new CommProContextMenu.SelectedOperationCallBack(HandleCtxMenuSelectedOperation),
                                              _uiTemplateMngr,
                                              _selPoints,
                                              canEdit);
                _ctxMenu.Show();
            
        }/* end:  _createContextMenuForStandardWatch */
        #endregion


        /// <summary>
        /// Delegate used to re-invoke _ContainsWatch on the grid's own thread.
        /// </summary>
        private delegate void ContainsWatchCallback(DataGridView dgv, ICommProN2Point point);
        /// <summary>
        /// Result is left in _res rather than returned. Off the UI thread it re-invokes itself
        /// through Invoke and waits for completion. _checkPoint only ever sets _res to true, so a
        /// later row cannot reset it after a match; in the template branch, break leaves only the
        /// cell loop.
        /// </summary>
        private void _ContainsWatch(DataGridView dgv, ICommProN2Point point)
        {
            if (dgv.InvokeRequired)
            {
                ContainsWatchCallback cb = new ContainsWatchCallback(_ContainsWatch);
                dgv.Invoke(cb, new Object[] { dgv, point });
            }
            else
            {
                // Reset before scanning so a previous result does not leak into this one.
                _res = false;
                for (int i = 0; i < dgv.Rows.Count; i++)
                {

                    DataGridViewRow currRow = dgv.Rows[i];

                    if (dgv == _dgvWatchView)
                    {
                        // Buscamos en standard watch view
                        WatchedPointDataRow row = (WatchedPointDataRow)currRow;
                        _checkPoint(point, row.Point);
                        if (_res)
                        {
                            break;
                        }
                    }
                    else
                    {   // Buscamos en Custom Template view
                        foreach (DataGridViewCell cell in currRow.Cells)
                        {
                            WatchedPointDataCell pointCell = cell as WatchedPointDataCell;
                            if (pointCell != null)
                            {
                                if (pointCell.Point != null)
                                {
                                    _checkPoint(point, pointCell.Point);
                                    if (_res)
                                    {
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }/* end:  _ContainsWatch */


        /// <summary>
        /// A match needs equal device address, region index and object number. On a match it sets
        /// _res to true, and it never sets _res to false.
        /// </summary>
        private void _checkPoint(ICommProN2Point pointToSearch, ICommProN2Point currentPoint){
            if (pointToSearch.DeviceAddress == currentPoint.DeviceAddress &&
                    pointToSearch.RegionIndex == currentPoint.RegionIndex &&
                    pointToSearch.ObjectNumber == currentPoint.ObjectNumber ){
                
                        _res = true;
                
            }
        } /* end: _checkPoint */


        /// <summary>
        /// Permanent points get the attribute images; others get the input images when their
        /// direction is Input, and the output images in every other case. The row also takes the
        /// current measurement system.
        /// </summary>
        private WatchedPointDataRow _createWatchedPoint(ICommProN2Point point)
        {
            WatchedPointDataRow wp = null;

            if (point.Permanence == ePermanence.Permanent)
            {
                wp = new WatchedPointDataRow(_ilBuilder.GetWatchPointImageList(eType.Attribute), _rsm, point);
            }
            else
            {
                if (point.Direction == eDirection.Input)
                {
                    wp = new WatchedPointDataRow(_ilBuilder.GetWatchPointImageList(eType.Input), _rsm, point);
                }
                else
                {
                    wp = new WatchedPointDataRow(_ilBuilder.GetWatchPointImageList(eType.Output), _rsm, point);
                }
            }

            wp.MeasurementSystem = _measureSystem;

            return wp;
        }/* end: _createWatchedPoint */


        private ImageList _BuildImageList(eType type)
        {

            // Holds one image for the type; a type outside the three cases gives an empty list.
            ImageList il = new ImageList();

            switch (type)
            {
                // inputs/outputs
                case eType.Input:
                    il.Images.Add(Properties.Resources.Input);
                    break;
                case eType.Output:
                    il.Images.Add(Properties.Resources.Output);
                    break;
                case eType.Attribute:
                    il.Images.Add(Properties.Resources.Attribute);
                    break;
            };

            return il;
        }/* end: _BuildImageList */


        /// <summary>
        /// Runs on the worker thread started by SelectionChanged. After the delay, the event is
        /// raised only if no other single row was selected meanwhile. For example, selecting row 3
        /// and then row 5 within 50 ms: the first thread sees row 5 as current, differs from its
        /// row 3 and exits, while the second raises for row 5.
        /// </summary>
        private void FirePollingEvent(object obj)
        {
            System.Threading.Thread.Sleep(50);     //double click or simple click?

            _previousRow = (DataGridViewRow)obj;
            
            if (_currentRow == _previousRow)
            {
                // simple click
                
                if (SelectedItemEvent != null)
                {
                    List<ICommProN2Item> items = new List<ICommProN2Item>();
                    // A standard row yields its one point. A template row yields every non-empty
                    // point cell it holds.
                    if (_previousRow is WatchedPointDataRow)
                    {
                        // From standard watch
                        items.Add((ICommProN2Item)((WatchedPointDataRow)_previousRow).Point);
                    }
                    else
                    {
                        // From Custom Template
                        WatchedPointDataCell pointCell = null;
                        foreach(DataGridViewCell cell in _previousRow.Cells){
                            pointCell = cell as WatchedPointDataCell;
                            if (pointCell != null)
                            {
                                if (pointCell.Point != null)
                                {
                                    items.Add((ICommProN2Item)pointCell.Point);
                                }
                            }
                        }
                    }

                    if (items.Count != 0)
                    {
                        SelectedItemEventArgs selArgs = new SelectedItemEventArgs(items);
                        // Raised on this worker thread, so subscribers run off the UI thread.
                        SelectedItemEvent(this, selArgs);
                    }
                }
            }

        }/* end: FirePollingEvent */


        /// <summary>
        /// Maps region indices 1 to 7 to short labels and any other value to an empty string; for
        /// example, 3 gives "AO". It returns the label without storing it.
        /// </summary>
        private string _setRegionName(ICommProN2Point point)
        {
            string regionName;

            switch (Convert.ToInt32(point.RegionIndex))
            {
                case 1:
                    regionName = "AI";
                    break;
                case 2:
                    regionName = "BI";
                    break;
                case 3:
                    regionName = "AO";
                    break;
                case 4:
                    regionName = "BO";
                    break;
                case 5:
                    regionName = "ADF";
                    break;
                case 6:
                    regionName = "ADI";
                    break;
                case 7:
                    regionName = "BD";
                    break;
                default:
                    regionName = "";
                    break;
            }

            return regionName;
        }/* end: _setRegionName */


        /// <summary>
        /// Clears only the Highlighted flag set by SelectPoint; grid selection stays.
        /// </summary>
        private void _DeselectAll()
        {
            foreach (WatchedPointDataRow row in _dgvWatchView.Rows)
            {
                row.Highlighted = false;
            }
        }/* end: _DeselectAll */

        #region Nested Classes

        /// <summary>
        /// IComparer base for DataGridView.Sort. sortOrderModifier is static, so building any
        /// comparer sets the sign used by all of them. A direction that is neither Ascending nor
        /// Descending leaves the previous sign in place.
        /// </summary>
        abstract private class RowComparer : System.Collections.IComparer
        {
            protected static int sortOrderModifier = 1;

            public RowComparer(ListSortDirection sortOrder)
            {
                if (sortOrder == ListSortDirection.Descending)
                {
                    sortOrderModifier = -1;
                }
                else if (sortOrder == ListSortDirection.Ascending)
                {
                    sortOrderModifier = 1;
                }
            }

            abstract public int Compare(object x, object y);

        }/* end: RowComparer */


        /// <summary>
        /// Sorts by the row type's text, then by device address text, both with culture-sensitive
        /// string comparison. Addresses therefore sort as text, not numbers: "10" comes before "9"
        /// in ascending order.
        /// </summary>
        private class StandardWatchRowComparer : RowComparer
        {
            public StandardWatchRowComparer(ListSortDirection sortOrder) : base(sortOrder) { }

            public override int Compare(object x, object y)
            {

                WatchedPointDataRow wp1 = (WatchedPointDataRow)x;
                WatchedPointDataRow wp2 = (WatchedPointDataRow)y;

                // Rows of the same type fall through to the address comparison.
                int compareResult = String.Compare(wp1.Type.ToString(), wp2.Type.ToString());
                if (compareResult == 0)
                {
                    compareResult = String.Compare(wp1.Point.DeviceAddress, wp2.Point.DeviceAddress);
                }

                return compareResult * RowComparer.sortOrderModifier;
            }
        }


        /// <summary>
        /// Compares device addresses as integers through Convert.ToInt32, so "12" vs "7" gives 1
        /// and ascending puts 7 first. Equal addresses give -1, never 0, and the result is then
        /// multiplied by the shared sign.
        /// </summary>
        private class TemplateWatchRowComparer : RowComparer
        {
            public TemplateWatchRowComparer(ListSortDirection sortOrder) : base(sortOrder) { }

            public override int Compare(object x, object y)
            {

                DeviceWatchTemplateDataRow dev1 = (DeviceWatchTemplateDataRow)x;
                DeviceWatchTemplateDataRow dev2 = (DeviceWatchTemplateDataRow)y;

                int compareResult = 0;
                if (Convert.ToInt32(((IN2Device)dev1.Device).N2Address) > Convert.ToInt32(((IN2Device)dev2.Device).N2Address))
                {
                    compareResult = 1;
                }
                else
                {
                    compareResult = -1;
                }

                return compareResult * RowComparer.sortOrderModifier;
            }
        }
        #endregion

        #region CallBacks
        /// <summary>
        /// Delegate used by _SelectPoint to re-invoke itself on the grid's thread.
        /// </summary>
        private delegate void SelectPointCallback(ICommProN2Point point);
        #endregion
    }
}
