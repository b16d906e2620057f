/*
 * Runs a dialog where the user picks a download file for online FX controllers, checks each file
 * against its controller, and then downloads one grid row after another through the services
 * manager. Each row keeps its controller in Row.Tag, its chosen path in the file cell's Tag and an
 * AppCompatibleState in the notes cell's Tag, and these tags decide which rows can be downloaded.
 * Progress callbacks and ServiceCompletedEvent both act on the row at _DeviceIdxInDownloading, and
 * only the completion handler advances it, so results must arrive in _DownloadDeviceRows order.
 */
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.UI.Application.Network;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.UI.DataGridViewCells;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Common.Utilities;
using JALBERIO.UI.Forms;
using JALBERIO.UI.Editors;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.CommPro.Compatibility;

namespace JALBERIO.FXCommProBacNet.UI.Application.FXServices
{
    public partial class FrmDownloadApps : Form
    {
        private const int FORM_HEADER_IMAGE_HEIGHT = 75;
        private const int DATA_GRID_BORDER_DIST = 15;
        private const int CMD_BUTTON_AREA_HEIGHT = 75;

        /// <summary>
        /// Members follow the order in which _dataGridInitialize adds the columns, so the (int)
        /// casts of these values are column indexes 0 to 5. Reordering or inserting a member shifts
        /// every cell lookup in the form.
        /// </summary>
        enum eKeyColumnHeader
        {
            KEY_PROGRESS_DEVICE_CHK,
            KEY_PROGRESS_DEVICE_NAME,
            KEY_PROGRESS_DEVICE_ADDRESS,
            KEY_PROGRESS_APP_FILENAME,
            KEY_PROGRESS_PROGRESS,
            KEY_PROGRESS_NOTES
        }

        /// <summary>
        /// Member names are passed through ToString() as resource keys to Utilities.GetTextFromKey,
        /// so renaming a member changes which localized progress text is found.
        /// </summary>
        enum eKeyProgressState
        {
            KEY_WAITING,
            KEY_INITIALIZING,
            KEY_DOWNLOAD_COMPLETED,
            KEY_STOPPED_BY_USER,
            KEY_WAIT_ERASING_FLASH,
            KEY_DOWNLOAD_STARTING,
            KEY_ARRANGING_FILE_SYSTEM,
            KEY_DOWNLOAD_ERROR,
            KEY_DOWNLOAD_FAMILYID_MISMATCH,
            KEY_DOWNLOAD_CUSTOMERID_MISMATCH,
            KEY_DOWNLOAD_NOT_EXECUTED,
        }

        /// <summary>
        /// Names are stored as strings in btOk.Tag. HandleOkButton compares the tag with
        /// KEY_PROGRESS_BT_START to choose between starting a download and closing the form, so any
        /// other tag value makes OK close the form.
        /// </summary>
        enum eKeyBtText
        {
            KEY_PROGRESS_BT_START,
            KEY_PROGRESS_BT_OK,
            KEY_PROGRESS_BT_ABORT,
            KEY_PROGRESS_BT_FINALIZE
        }

        /// <summary>
        /// Names double as resource keys for the context-menu captions. Their order matches menu
        /// item indexes 0 and 1 as used by _enableContextGridMenuItems.
        /// </summary>
        enum eGridCellCtxMenuOperation
        {
            KEY_CLEAR_APP_FILE,
            KEY_REMOVE_SELECTED_DEVICE
        }

        /// <summary>
        /// All controllers passed in by the caller. Only online FX ones get a grid row, so this
        /// count is an upper bound on the rows, and it sizes _DownloadOkFlags.
        /// </summary>
        private List<IController> _controllerList;
        private UINetworkManager _uiNetworkManager;
        /// <summary>
        /// Rebuilt by _setupDownloadAppsList before each run. It holds one entry per download row,
        /// in row order, and each entry has a single controller and its file path.
        /// </summary>
        private List<IControllerDownloadList> _DownloadAppsList = new List<IControllerDownloadList>();

        //List of rows selected for Download
        private List<DataGridViewRow> _DownloadDeviceRows = new List<DataGridViewRow>();

        private ContextMenuStrip _ctxGridMenu;
        /// <summary>
        /// Element names looked up by _checkApplicationBACnetNetworkProfile: NetworkProfiles
        /// directly under the document root, and BACnetProfile inside it.
        /// </summary>
        private const string XML_ELEM_NETWORK_PROFILES = "NetworkProfiles";
        private const string XML_ELEM_BACNET_PROFILE = "BACnetProfile";

        /// <summary>
        /// Source of the localized captions, column headers, progress texts and notes.
        /// </summary>
        private BACnetResourcesManager _rsM;

        /// <summary>
        /// Snapshot of the grid's selected rows, refreshed by the selection and mouse handlers.
        /// File assignment and the context-menu actions work on this list, not on
        /// dgDeviceList.SelectedRows.
        /// </summary>
        private List<DataGridViewRow> _selectedDeviceRows = new List<DataGridViewRow>();
        // this is for the column sorting
        private ListSortDirection direction;
        /// <summary>
        /// One success flag per controller, indexed by the row's position in _DownloadDeviceRows.
        /// Every flag is reset to false at each start, and _serviceCompletedEvent sets it; a true
        /// flag makes the progress callback ignore later reports for that index.
        /// </summary>
        private bool[] _DownloadOkFlags;
        /// <summary>
        /// Position in _DownloadDeviceRows of the row the service is currently working on. Only
        /// _serviceCompletedEvent increments it, once per finished device, and both progress and
        /// completion results are written to the row at this index.
        /// </summary>
        private int _DeviceIdxInDownloading;
        /// <summary>
        /// Number of rows in the current run, set by _setupDownloadAppsList. The run ends when
        /// _DeviceIdxInDownloading reaches this count, and a value of 1 keeps Stop disabled while
        /// downloading.
        /// </summary>
        private int _DeviceDownloadCount;
        /// <summary>
        /// Chooses the title, some progress texts and whether the BACnet profile check runs. The
        /// constructor sets it to Application before _Init reads it.
        /// </summary>
        private eJalberioFileTypeID _downloadFileType = eJalberioFileTypeID.Application;
        /// <summary>
        /// Starting widths in pixels for the name, address, progress and file columns. The notes
        /// column fills whatever width remains.
        /// </summary>
        private int DWN_PRG_DEVICE_NAME_COL_LEN = 130;
        private int DWN_PRG_DEVICE_ADDRESS_COL_LEN = 100;
        private int DWN_PRG_PROGRESS_COL_LEN = 210;
        private int DWN_PRG_APP_FILENAME_COL_LEN = 300;
        /// <summary>
        /// _bDownloading is true from the start of a run until the last completion or a confirmed
        /// abort. At that point _bDownloadComplete becomes true and stays true, which blocks
        /// further file selection and the context menu.
        /// </summary>
        private bool _bDownloading;
        private bool _bDownloadComplete;
        /// <summary>
        /// True while _setSelectedDeviceRows changes the selection itself. This keeps the
        /// SelectionChanged events it raises from overwriting _selectedDeviceRows with a half-built
        /// selection.
        /// </summary>
        private bool _settingSelectedDeviceRows;

        //Download Service
        private IServicesManager _serviceManager;
        private IObjectManager _objectManager;

        /// <summary>
        /// Set by a left press on the file button of a row that is already selected. The next
        /// SelectionChanged consumes it and restores the saved multi-row selection, so the file can
        /// be assigned to every selected row.
        /// </summary>
        private bool _fileSelectionCellMouseDown;

        /// <summary>
        /// The engine manager supplies both services used here: the services manager for
        /// compatibility checks and downloads, and the object manager for selecting a device after
        /// a successful download.
        /// </summary>
        public FrmDownloadApps(UINetworkManager uiMngr, IEngineManager engineManager, List<IController> controllerList)
        {
            _uiNetworkManager = uiMngr;
            _controllerList = controllerList;
            _serviceManager = engineManager.ServicesManager;
            _objectManager = engineManager.ObjectManager;
            _downloadFileType = eJalberioFileTypeID.Application;
            _Init();
        }

        /// <summary>
        /// Builds the form in a fixed order. Designer controls come first, then the grid columns,
        /// which must exist before _populateDataGrid adds rows and before the address sort; the
        /// completion handler is attached last.
        /// </summary>
        private void _Init()
        {
            InitializeComponent();

            _rsM = BACnetResourcesManager.Instance();

            _bDownloading = false;
            _bDownloadComplete = false;

            // The flags are sized to the caller's controller count, which is never less than the
            // number of grid rows, so every row position of a run has a flag.
            if (_controllerList != null)
            {

                _DownloadOkFlags = new bool[_controllerList.Count];
                _DeviceIdxInDownloading = 0;
                _DeviceDownloadCount = 0;

                //Init	
                for (int i = 0; i < _DownloadOkFlags.Length; i++)
                {
                    _DownloadOkFlags[i] = false;
                }
            }
            else
            {
                MessageBox.Show("ERROR : No Device selected inside FrmDownloadApps constructor");
                Close();
            }

            // The title depends on the file type. With the constructor's Application setting, the
            // application-specific title key is used.
            switch (_downloadFileType)
            {
                case eJalberioFileTypeID.Application:
                    Text = Utilities.GetTextFromKey(_rsM, "KEY_DWNFRMSTATUS_APP_HEADER");
                    break;
                default:
                    Text = Utilities.GetTextFromKey(_rsM, "KEY_DWNFRMSTATUS_HEADER");
                    break;
            }

            // The window icon is built from the Download bitmap resource through its icon handle,
            // replacing the Device icon set by the designer.
            Icon = Icon.FromHandle(Resources.Download.GetHicon());

            _dataGridInitialize();

            _contextGridMenuInitialize();

            //Command Button
            btOk.Text = _rsM.GetTextFromKey(eLocalization.KEY_START);
            // The Start tag puts OK in its first mode. _setDownloadingButtons replaces it with the
            // OK tag when a run begins, and after that the button closes the form.
            btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_START.ToString();
            btOk.ForeColor = Color.Green;
            btOk.Click += new EventHandler(_btOk_Click);

            // Before a run btStop works as Close, because _abortOperation closes the form whenever
            // no download is active.
            btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_CLOSE);

            _populateDataGrid();

            _defaultDataGridSort();

            // OK stays disabled until at least one row has a compatible file. _enableBtOK checks
            // this again after each file is assigned or cleared.
            _enableBtOK(false);

            // The service raises this event for each finished device. _releaseAllResources removes
            // the handler when the form closes.
            _serviceManager.ServiceCompletedEvent += new EventHandler<ServiceEventArgs>(_serviceCompletedEvent);
        }

        /// <summary>
        /// Item order matters: index 0 clears the file of the selected rows and index 1 removes
        /// those rows from the grid, which matches the indexes used in _enableContextGridMenuItems.
        /// </summary>
        private void _contextGridMenuInitialize()
        {
            _ctxGridMenu = new ContextMenuStrip();
            string s;

            s = Utilities.GetTextFromKey(_rsM, eGridCellCtxMenuOperation.KEY_CLEAR_APP_FILE.ToString());
            ToolStripMenuItem ctxMenuItem = new ToolStripMenuItem(s);
            ctxMenuItem.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.trash;
            ctxMenuItem.Enabled = true;
            ctxMenuItem.Click += new EventHandler(_gridActionClear);
            _ctxGridMenu.Items.Add(ctxMenuItem);

            s = Utilities.GetTextFromKey(_rsM, eGridCellCtxMenuOperation.KEY_REMOVE_SELECTED_DEVICE.ToString());
            ctxMenuItem = new ToolStripMenuItem(s);
            ctxMenuItem.Image = global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.remove;
            ctxMenuItem.Enabled = true;
            ctxMenuItem.Click += new EventHandler(_gridActionRemove);
            _ctxGridMenu.Items.Add(ctxMenuItem);
        }

        /// <summary>
        /// Changes only the name, address and file columns. _setDownloadingButtons turns sorting
        /// off while downloading and back on when the run ends.
        /// </summary>
        private void _enableDataGridSorting(bool enable)
        {
            if (enable)
            {
                dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_NAME].SortMode = DataGridViewColumnSortMode.Automatic;
                dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS].SortMode = DataGridViewColumnSortMode.Automatic;
                dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME].SortMode = DataGridViewColumnSortMode.Automatic;
            }
            else
            {
                dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_NAME].SortMode = DataGridViewColumnSortMode.NotSortable;
                dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS].SortMode = DataGridViewColumnSortMode.NotSortable;
                dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME].SortMode = DataGridViewColumnSortMode.NotSortable;
            }
        }

        /// <summary>
        /// Makes one pass over the snapshot. Clear is enabled if any selected row has a path in its
        /// file cell's Tag, and Remove if at least one row is selected; an empty selection leaves
        /// both disabled.
        /// </summary>
        private void _enableContextGridMenuItems()
        {
            bool bHasAppFileCell = false;
            bool bHasIncompatibleDevice = false;
            bool bHasDeviceCell = false;

            foreach (DataGridViewRow row in _selectedDeviceRows)
            {
                bHasDeviceCell = true;

                if (!bHasAppFileCell)
                {
                    DataGridViewCell appFilenameCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME];
                    if (appFilenameCell.Tag != null)
                        bHasAppFileCell = true;
                }

                if (!bHasIncompatibleDevice)
                {
                    DataGridViewCell notesCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];

                    if (notesCell.Tag != null)
                        bHasIncompatibleDevice = !_downLoadApproved((AppCompatibleState)notesCell.Tag);
                }
            }

            _ctxGridMenu.Items[0].Enabled = bHasAppFileCell;
            _ctxGridMenu.Items[1].Enabled = bHasDeviceCell;
        }
        /// <summary>
        /// Adds the columns in eKeyColumnHeader order: a hidden checkbox, name, address, the custom
        /// file-selection cell whose button opens the file dialog, a progress-bar cell, and an
        /// image-and-text notes cell.
        /// </summary>
        private void _dataGridInitialize()
        {
            //event signal
            dgDeviceList.SelectionChanged += new EventHandler(_dgDeviceList_SelectionChanged); //fix the selection problem
            // Mouse down, mouse up and SelectionChanged work together to keep a multi-row
            // selection when the file button of one selected row is pressed; the restore itself
            // happens in _dgDeviceList_SelectionChanged.
            dgDeviceList.CellMouseDown += new DataGridViewCellMouseEventHandler(_dgDeviceList_CellMouseDown); //fix the selection problem
            dgDeviceList.CellMouseUp += new DataGridViewCellMouseEventHandler(_dgDeviceList_CellMouseUp); //fix the selection problem
            dgDeviceList.CellMouseClick += new DataGridViewCellMouseEventHandler(_dgDeviceList_CellMouseClick);
            dgDeviceList.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(_dgDeviceList_ColumnHeaderMouseClick);

            //property set
            dgDeviceList.RowHeadersVisible = false;
            // The grid is editable as a whole, but every column is read-only. Files are set only
            // through the file button and code.
            dgDeviceList.ReadOnly = false;
            dgDeviceList.EnableHeadersVisualStyles = true;
            dgDeviceList.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dgDeviceList.MultiSelect = true;
            dgDeviceList.AllowUserToAddRows = false;
            dgDeviceList.AllowUserToResizeRows = false;

            //column property set list
            //column 0 is CheckBox for selecting
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewCheckBoxCell()));
            dgDeviceList.Columns[0].HeaderText = "";									//column 0 No hearder text
            dgDeviceList.Columns[0].Width = 25;
            dgDeviceList.Columns[0].Visible = false;

            //column 1	
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[1].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_DEVICE_NAME);
            dgDeviceList.Columns[1].Width = DWN_PRG_DEVICE_NAME_COL_LEN;
            dgDeviceList.Columns[1].ReadOnly = true;
            // Programmatic mode stops a header click from running the built-in sort, so the header
            // handler can sort this column with DeviceNameRowComparer.
            // _enableDataGridSorting(true) later switches it to Automatic.
            dgDeviceList.Columns[1].SortMode = DataGridViewColumnSortMode.Programmatic;

            //column 2	
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[2].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_DEVICE_ADDRESS);
            dgDeviceList.Columns[2].Width = DWN_PRG_DEVICE_ADDRESS_COL_LEN;
            dgDeviceList.Columns[2].ReadOnly = true;
            dgDeviceList.Columns[2].SortMode = DataGridViewColumnSortMode.Automatic;

            //column 3
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewFileSelectionCell()));
            dgDeviceList.Columns[3].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_DEVICE_FILENAME);
            dgDeviceList.Columns[3].Width = DWN_PRG_APP_FILENAME_COL_LEN;
            dgDeviceList.Columns[3].ReadOnly = true;
            dgDeviceList.Columns[3].SortMode = DataGridViewColumnSortMode.Automatic;

            //column 4
            DataGridViewProgressBarCell pgCell = new DataGridViewProgressBarCell();
            DataGridViewColumn col;
            col = new DataGridViewColumn(pgCell);
            dgDeviceList.Columns.Add(col);

            dgDeviceList.Columns[4].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_PROGRESS);
            dgDeviceList.Columns[4].Width = DWN_PRG_PROGRESS_COL_LEN;
            dgDeviceList.Columns[4].ReadOnly = true;

            //column 5
            DataGridViewImageTextBoxCell messageCell = new DataGridViewImageTextBoxCell();
            messageCell.ImageAlignment = ImageAlignment.Left;
            dgDeviceList.Columns.Add(new DataGridViewColumn(messageCell));

            dgDeviceList.Columns[5].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_NOTES);
            dgDeviceList.Columns[5].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dgDeviceList.Columns[5].ReadOnly = true;
        }

        /// <summary>
        /// The controller goes into the row's Tag, and every later step casts it back to
        /// IController. The file cell starts with an empty value and a null Tag, so a new row
        /// counts as having no file.
        /// </summary>
        private void _dataGridAddRow(IController controller)
        {
            dgDeviceList.Rows.Add();
            int r = dgDeviceList.Rows.Count - 1;
            dgDeviceList.Rows[r].Tag = controller;

            //Column0 Checkbox for selection
            dgDeviceList.Rows[r].Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dgDeviceList.Rows[r].Cells[0].ReadOnly = true;
            ((DataGridViewCheckBoxCell)dgDeviceList.Rows[r].Cells[0]).ThreeState = true;
            ((DataGridViewCheckBoxCell)dgDeviceList.Rows[r].Cells[0]).IndeterminateValue = 3;
            ((DataGridViewCheckBoxCell)dgDeviceList.Rows[r].Cells[0]).Value = 3;

            //Column1 Controler Name
            dgDeviceList.Rows[r].Cells[1].Value = controller.Name;
            dgDeviceList.Rows[r].Cells[1].ReadOnly = true;

            //Column2 Device Address
            dgDeviceList.Rows[r].Cells[2].Value = controller.MacAddress;
            dgDeviceList.Rows[r].Cells[2].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dgDeviceList.Rows[r].Cells[2].ReadOnly = true;

            //Column3 Application filename
            dgDeviceList.Rows[r].Cells[3].Value = string.Empty;
            dgDeviceList.Rows[r].Cells[3].ReadOnly = true;

            //Column5 Notes
            dgDeviceList.Rows[r].Cells[5].Value = string.Empty;
            dgDeviceList.Rows[r].Cells[5].ReadOnly = true;
        }


        /// <summary>
        /// Sorts ascending by the address column, which holds the controllers' MacAddress numbers.
        /// For example, addresses 12, 3 and 7 end up in the order 3, 7, 12.
        /// </summary>
        private void _defaultDataGridSort()
        {
            DataGridViewColumn sortColumn = dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS];
            dgDeviceList.Sort(sortColumn, ListSortDirection.Ascending);
        }

        /// <summary>
        /// Writes a raw value, usually text or empty, into the progress cell; the list overload
        /// applies it to each row. Errors are logged and rethrown.
        /// </summary>
        private void _dataGridRowSetProgress(DataGridViewRow row, string Value)
        {
            try
            {
                DataGridViewProgressBarCell progressCell = (DataGridViewProgressBarCell)row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_PROGRESS];

                progressCell.Value = Value;
            }
            catch (Exception ex)
            {
                LogTracer.WriteException("_dataGridRowSetProgress Error: ", ex);
                throw ex;
            }
        }

        private void _dataGridRowSetProgress(List<DataGridViewRow> rows, string Value)
        {
            foreach (DataGridViewRow row in rows)
            {
                _dataGridRowSetProgress(row, Value);
            }
        }

        /// <summary>
        /// Turns a service progress state into the progress cell's text and colour. Only
        /// eDownloading stores a number, which the progress-bar cell draws as a bar; every other
        /// state stores localized text.
        /// </summary>
        private void _dataGridRowSetProgress(DataGridViewRow row, ProcedureProgressState State, int ProgressValue)
        {
            DataGridViewProgressBarCell progressCell;
            string s;

            try
            {
                progressCell = (DataGridViewProgressBarCell)row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_PROGRESS];
            }
            catch (Exception ex)
            {
                LogTracer.WriteException("_dataGridRowSetProgress Error: ", ex);
                throw ex;
            }

            switch (State)
            {
                case ProcedureProgressState.eWaiting:
                    progressCell.StringColor = Color.Blue;
                    progressCell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_WAITING.ToString());
                    break;
                case ProcedureProgressState.eDownloading:
                    // Skips the assignment when the cell already holds the same integer, so
                    // repeated reports of 42 leave the cell as it is. Text such as the waiting
                    // message is always replaced by the first number.
                    if (!(progressCell.Value is Int32) || ((int)progressCell.Value != ProgressValue))
                        progressCell.Value = ProgressValue;

                    break;
                // A restart clears the row's notes text, image and compatibility Tag.
                // _dataGridRowClearNotes, by contrast, keeps the Tag.
                case ProcedureProgressState.eRestarting:
                    _clearDataGridRowNotes(row);
                    progressCell.StringColor = Color.Black;
                    progressCell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_INITIALIZING.ToString());
                    break;
                case ProcedureProgressState.eDownloadOK:
                    progressCell.StringColor = Color.Green;
                    progressCell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_COMPLETED.ToString());
                    break;
                // eNoState is shown as not executed. _showStopStatusFromIndex uses this state for
                // rows that never ran.
                case ProcedureProgressState.eNoState:
                    progressCell.StringColor = Color.Red;
                    progressCell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_NOT_EXECUTED.ToString());
                    break;
                case ProcedureProgressState.eError:
                    progressCell.StringColor = Color.Red;
                    progressCell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_ERROR.ToString());
                    break;
                case ProcedureProgressState.eCheckFamilyIDFailed:
                    progressCell.StringColor = Color.Red;
                    progressCell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_FAMILYID_MISMATCH.ToString());
                    break;
                case ProcedureProgressState.eCheckCustomerIDFailed:
                    progressCell.StringColor = Color.Red;
                    progressCell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_CUSTOMERID_MISMATCH.ToString());
                    break;
                // For applications this state means the flash is being erased; for other file
                // types the file-system text is shown instead.
                case ProcedureProgressState.eWaitErasingFlash:
                    progressCell.StringColor = Color.Black;
                    if (_downloadFileType == eJalberioFileTypeID.Application)
                    {
                        s = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_WAIT_ERASING_FLASH.ToString());
                    }
                    else
                    {
                        s = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_ARRANGING_FILE_SYSTEM.ToString());
                    }
                    progressCell.Value = s;
                    break;
                case ProcedureProgressState.eDownloadStarting:
                    progressCell.StringColor = Color.Black;
                    progressCell.Value = _rsM.GetTextFromKey(eLocalization.KEY_DOWNLOAD_STARTING);
                    break;
                // Applications show the file-system text here, and other file types show the
                // firmware-updating text, which is the reverse pairing of the erasing state above.
                case ProcedureProgressState.eWaitForFileSystem:
                    progressCell.StringColor = Color.Black;
                    if (_downloadFileType == eJalberioFileTypeID.Application)
                    {
                        progressCell.Value = _rsM.GetTextFromKey(eLocalization.KEY_ARRANGING_FILE_SYSTEM);
                    }
                    else
                    {
                        progressCell.Value = _rsM.GetTextFromKey(eLocalization.KEY_INTERNAL_FW_UPDATING);
                    }
                    break;
                default:
                    progressCell.StringColor = Color.Black;
                    progressCell.Value = "";
                    break;
            }
        }

        private void _dataGridRowSetProgress(List<DataGridViewRow> rows, ProcedureProgressState State, int ProgressValue)
        {
            foreach (DataGridViewRow row in rows)
            {
                _dataGridRowSetProgress(row, State, ProgressValue);
            }
        }

        /// <summary>
        /// Also sets the Tag to null. The row then fails _isDownloadable and no longer counts in
        /// _compatibleDownloadCount.
        /// </summary>
        private void _clearDataGridRowNotes(DataGridViewRow row)
        {
            DataGridViewImageTextBoxCell notesCell = (DataGridViewImageTextBoxCell)row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];

            notesCell.Value = string.Empty;
            notesCell.ResetImage();
            notesCell.Tag = null;
        }

        /// <summary>
        /// Only non-null, FX, online controllers get a row. Other entries are skipped without
        /// notice, so the grid may have fewer rows than _controllerList.
        /// </summary>
        private void _populateDataGrid()
        {
            foreach (IController controller in _controllerList)
            {
                if ((controller != null) && (controller.IsFx()) && (controller.NetworkStatus == NetworkStatus.Online))
                {
                    _dataGridAddRow(controller);
                }
            }
        }

        /// <summary>
        /// Order matters here. The download lists and _DeviceDownloadCount are built from the same
        /// rows that later receive progress, so list entry i and row i refer to the same
        /// controller; the flags, buttons and Waiting texts are all set before the service is
        /// called.
        /// </summary>
        private void _startDownload(List<DataGridViewRow> downloadRows)
        {
            _setupDownloadAppsList(downloadRows);

            _bDownloading = true;
            _bDownloadComplete = false;

            _DeviceIdxInDownloading = 0;

            //Init
            for (int i = 0; i < _DownloadOkFlags.Length; i++)
                _DownloadOkFlags[i] = false;

            _setDownloadingButtons();

            //Set progress Download Execute
            _dataGridRowSetProgress(downloadRows, ProcedureProgressState.eWaiting, 0);
            dgDeviceList.Refresh();

            //Execute Download
            bool ret = false;

            // If the service throws, no run stays active: the flag and buttons are reset before
            // the exception is logged and rethrown.
            try
            {
                ret = _serviceManager.DownloadApplication(_DownloadAppsList, new OperationServiceProgressCallBack(_OperationServiceProgressCallBack));
            }
            catch (Exception e)
            {
                LogTracer.WriteException("_startDownload Error: ", e);
                _bDownloading = false;
                _setDownloadingButtons();
                throw e;
            }

            // A false return means nothing was started. The user sees the failure, the buttons are
            // restored and the progress texts are cleared; OK already carries the OK tag, so
            // pressing it closes the form.
            if (!ret)
            {
                MessageBox.Show(_rsM.GetTextFromKey(eLocalization.KEY_DOWNLOAD_FAILED),
                                _rsM.GetTextFromKey(eLocalization.KEY_DOWNLOAD_APP_OPERATION_STATUS),
                                MessageBoxButtons.OK, MessageBoxIcon.Stop);

                _bDownloading = false;
                _setDownloadingButtons();
                _dataGridRowSetProgress(downloadRows, string.Empty);
            }
        }

        /// <summary>
        /// True once the current row's completion has been reported as a success.
        /// </summary>
        private bool _isDownloadTerminated()
        {
            return _DownloadOkFlags[_DeviceIdxInDownloading];
        }

        /// <summary>
        /// Called on every close through FormClosing.
        /// </summary>
        private void CloseForm()
        {
            _releaseAllResources();
        }

        private void _releaseAllResources()
        {
            // Removing a newly created delegate works because delegate equality compares the
            // target and the method. After this, the services manager no longer calls this form's
            // handler.
            _serviceManager.ServiceCompletedEvent -= new EventHandler<ServiceEventArgs>(_serviceCompletedEvent);
        }

        private string GetErrorDescription()
        {
            return ("");
        }

        /// <summary>
        /// Sets the notes cell's text colour, text and icon; a null icon removes the image. The
        /// compatibility state in the cell's Tag is left as it is.
        /// </summary>
        private void _dataGridRowSetNotes(DataGridViewRow row, Icon cellIcon, Color cellColor, string cellString)
        {
            try
            {
                DataGridViewImageTextBoxCell notesCell = (DataGridViewImageTextBoxCell)row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];

                notesCell.Style.ForeColor = cellColor;
                notesCell.Value = cellString;

                if (cellIcon != null)
                    notesCell.SetImage(cellIcon);
                else
                    notesCell.ResetImage();
            }
            catch (Exception ex)
            {
                LogTracer.WriteException("__dataGridRowSetNotes Error: ", ex);
                throw ex;
            }
        }

        /// <summary>
        /// Clears the text and image but keeps the Tag, so a row prepared for download still counts
        /// as compatible.
        /// </summary>
        private void _dataGridRowClearNotes(DataGridViewRow row)
        {
            try
            {
                DataGridViewImageTextBoxCell notesCell = (DataGridViewImageTextBoxCell)row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];

                notesCell.Value = string.Empty;
                notesCell.ResetImage();
            }
            catch (Exception ex)
            {
                LogTracer.WriteException("_dataGridRowClearNotes Error: ", ex);
                throw ex;
            }
        }

        /// <summary>
        /// Marks rows from DevIdx up to _DeviceDownloadCount - 1 as stopped by user and not
        /// executed. After a normal finish DevIdx equals the count and nothing changes; if a 4-row
        /// run ends after the second device, rows 2 and 3 are marked.
        /// </summary>
        private void _showStopStatusFromIndex(int DevIdx)
        {
            try
            {
                for (int i = DevIdx; i < _DeviceDownloadCount; i++)
                {
                    DataGridViewRow row = _DownloadDeviceRows[i];

                    Icon cellIcon = Resources.AppNotCompatible;
                    Color cellColor = Color.Red;
                    string cellString = _rsM.GetTextFromKey(eLocalization.KEY_STOPPED_BY_USER);

                    _dataGridRowSetNotes(row, cellIcon, cellColor, cellString);
                    _dataGridRowSetProgress(row, ProcedureProgressState.eNoState, 0);
                }
            }
            catch (Exception ex)
            {
                LogTracer.WriteException("ShowStopStatusFromIndex Error: ", ex);
                throw ex;
            }
        }

        /// <summary>
        /// Serves as both Stop and Close. During a run, answering Yes asks the service to abort
        /// queued work and clears _bDownloading, but the grid is finalized only when the next
        /// completion event arrives; outside a run the form closes with Cancel.
        /// </summary>
        private void _abortOperation()
        {
            if (_bDownloading)
            {
                MessageBoxButtons buttons = MessageBoxButtons.YesNo;
                MessageBoxIcon image = MessageBoxIcon.Question;

                DialogResult result = MessageBox.Show(
                  _rsM.GetTextFromKey(eLocalization.KEY_DOWNLOAD_STOP_QUESTION),
                  _rsM.GetTextFromKey(eLocalization.KEY_ABORT_QUESTION),
                  buttons, image);

                if (result == DialogResult.Yes)
                {
                    // The remaining devices are not marked here. _serviceCompletedEvent sees
                    // _bDownloading false after the current device finishes and marks the rest as
                    // stopped.
                    _serviceManager.AbortEnqueuedService();

                    _bDownloading = false;
                    _bDownloadComplete = true;
                    btStop.Enabled = false;
                }
            }
            else
            {
                this.DialogResult = DialogResult.Cancel;
                this.Close();
            }
        }

        /// <summary>
        /// Returns true when the application XML has a BACnetProfile element inside a
        /// NetworkProfiles element directly under the root. If it doesn't, or the lookup throws,
        /// the user is asked whether to go on, and that answer becomes the result; Load sits
        /// outside the try, so a file that fails to load throws to the caller.
        /// </summary>
        private bool _checkApplicationBACnetNetworkProfile(string fileNamePath)
        {
            bool rc = false;
            bool bContainsBACnetNetworkProfile = false;

            XmlDocument appXml = new XmlDocument();
            // With no resolver, external DTDs and entities referenced by the file are not fetched.
            appXml.XmlResolver = null;
            appXml.Load(fileNamePath);
            XmlElement root = appXml.DocumentElement;

            try
            {
                XmlNode node = root.SelectSingleNode(XML_ELEM_NETWORK_PROFILES);
                // A NetworkProfiles element without a BACnetProfile child also leaves both flags
                // false, so it leads to the same question below.
                if (node != null)
                {
                    node = node.SelectSingleNode(XML_ELEM_BACNET_PROFILE);

                    if (node != null)
                    {
                        bContainsBACnetNetworkProfile = true;
                        rc = true;
                    }
                }
                else
                {
                    bContainsBACnetNetworkProfile = false;
                    rc = false;
                }
            }
            catch
            {
                bContainsBACnetNetworkProfile = false;
                rc = false;
            }
            finally
            {
                appXml = null;
            }

            if (!bContainsBACnetNetworkProfile)
            {
                DialogResult dr = MessageBox.Show(_rsM.GetTextFromKey(eLocalization.KEY_BACNET_NETWORK_PROFILE_NO_DETECTED_QUESTION), _rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.YesNo, MessageBoxIcon.Warning);

                if (dr == DialogResult.Yes)
                {
                    rc = true;
                }
                else
                {
                    rc = false;
                }
            }

            return rc;
        }

        /// <summary>
        /// An exception from the service is shown and logged. The row then gets Unknown, which is
        /// not Compatible and so cannot be downloaded.
        /// </summary>
        private AppCompatibleState _checkAppCompatibility(IController controller, string appFilePath)
        {
            AppCompatibleState rc = AppCompatibleState.Unknown;

            try
            {
                rc = _serviceManager.CheckApplicationCompatibility(controller, appFilePath);
            }
            catch (System.Exception e)
            {
                MessageBox.Show("CheckNetworkCompatibility Error For: " + appFilePath + " : " + e.Message);

                LogTracer.WriteException("CheckNetworkCompatibility Error For: " + appFilePath, e);
            }

            return rc;
        }

        /// <summary>
        /// Each row gets its own download list holding exactly one controller and that row's file
        /// path; a row without a path Tag gets an empty path. For example, three rows give three
        /// lists and _DeviceDownloadCount = 3.
        /// </summary>
        private int _setupDownloadAppsList(List<DataGridViewRow> downloadRows)
        {
            _DownloadAppsList.Clear();
            int r = 0;

            foreach (DataGridViewRow row in downloadRows)
            {
                IController controller = (IController)row.Tag;
                string appfilePath;

                appfilePath = string.Empty;
                DataGridViewCell appfilePathPropertyCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME];
                if (appfilePathPropertyCell.Tag != null)
                    appfilePath = (string)appfilePathPropertyCell.Tag;

                List<IController> controllers = new List<IController>();

                IControllerDownloadList cdl = _serviceManager.CreateControllerDownloadList(controllers, appfilePath);

                cdl.Controllers.Add(controller);

                _DownloadAppsList.Add(cdl);
                r++;
            }

            _DeviceDownloadCount = r;
            return r;
        }

        /// <summary>
        /// A row can be downloaded only when its notes Tag is AppCompatibleState.Compatible and its
        /// file cell's Tag holds a path string. HandleOkButton uses this same test both for its
        /// confirmation and for removing rows.
        /// </summary>
        private bool _isDownloadable(DataGridViewRow row)
        {
            bool bFound = false;

            DataGridViewCell NotesCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];
            if ((NotesCell.Tag != null) && (NotesCell.Tag is AppCompatibleState) && ((AppCompatibleState)NotesCell.Tag == AppCompatibleState.Compatible))
            {
                NotesCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME];

                if ((NotesCell.Tag != null) && (NotesCell.Tag is string))
                    bFound = true;
            }

            return bFound;
        }

        /// <summary>
        /// Collects the downloadable rows in the current grid order. This order decides which row
        /// each completion is matched to through _DeviceIdxInDownloading.
        /// </summary>
        private void _loadDownloadDeviceRows()
        {
            _DownloadDeviceRows.Clear();

            foreach (DataGridViewRow row in dgDeviceList.Rows)
            {
                if (_isDownloadable(row))
                    _DownloadDeviceRows.Add(row);
            }
        }

        /// <summary>
        /// The index moves on only when a row stays, because RemoveAt shifts later rows down. With
        /// rows A ok, B not, C not, D ok: A is kept (r=1), B is removed, C moves to 1 and is
        /// removed, D is kept, leaving A and D.
        /// </summary>
        private void _removeNonDownloadDeviceRows()
        {
            int r = 0;

            while (r < dgDeviceList.Rows.Count)
            {
                if (!_isDownloadable(dgDeviceList.Rows[r]))
                    dgDeviceList.Rows.RemoveAt(r);
                else
                    r++;
            }
        }

        /// <summary>
        /// Hides the file button in every remaining row and clears its notes text and icon, but
        /// keeps the compatibility Tag.
        /// </summary>
        private void _setupDeviceRowsForDownload()
        {
            //Remove sel click
            foreach (DataGridViewRow row in dgDeviceList.Rows)
            {
                _dataGridRowClearNotes(row);
                DataGridViewFileSelectionCell fileCell = (DataGridViewFileSelectionCell)row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME];
                fileCell.ButtonVisible = false;
            }
        }

        /// <summary>
        /// Counts rows whose notes Tag is Compatible, without looking at the file Tag. _enableBtOK
        /// enables OK when the count is above zero.
        /// </summary>
        private int _compatibleDownloadCount()
        {
            int count = 0;

            foreach (DataGridViewRow row in dgDeviceList.Rows)
            {
                DataGridViewCell NotesCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];
                if ((NotesCell.Tag != null) && (NotesCell.Tag is AppCompatibleState) && ((AppCompatibleState)NotesCell.Tag == AppCompatibleState.Compatible))
                    count++;
            }

            return count;
        }

        /// <summary>
        /// Maps a state to its localized note. A state without a case gives an empty string.
        /// </summary>
        private string _getAppCompatibleState(AppCompatibleState status)
        {
            string downloadNotes = status.ToString();

            switch (status)
            {
                case AppCompatibleState.Unknown:
                    downloadNotes = _rsM.GetTextFromKey(eLocalization.KEY_APP_COMPATIBILITY_UNKNOWN);
                    break;
                case AppCompatibleState.Compatible:
                    downloadNotes = _rsM.GetTextFromKey(eLocalization.KEY_APP_COMPATIBILITY_COMPATIBLE);
                    break;
                case AppCompatibleState.FirmwareNotCompatible:
                    downloadNotes = _rsM.GetTextFromKey(eLocalization.KEY_APP_COMPATIBILITY_INCOMPATIBLEFIRMWARE);
                    break;
                case AppCompatibleState.DeviceMismatch:
                    downloadNotes = _rsM.GetTextFromKey(eLocalization.KEY_APP_COMPATIBILITY_DEVICEMISSMATCH);
                    break;
                case AppCompatibleState.CustomerMismatch:
                    downloadNotes = _rsM.GetTextFromKey(eLocalization.KEY_APP_COMPATIBILITY_CUSTOMERMISSMATCH);
                    break;
                case AppCompatibleState.ApplicationError:
                    downloadNotes = _rsM.GetTextFromKey(eLocalization.KEY_APP_COMPATIBILITY_APPLICATIONERROR);
                    break;
                case AppCompatibleState.DeviceError:
                    downloadNotes = _rsM.GetTextFromKey(eLocalization.KEY_APP_COMPATIBILITY_DEVICEERROR);
                    break;
                default:
                    downloadNotes = string.Empty;
                    break;
            }

            return downloadNotes;
        }

        /// <summary>
        /// Builds an open or save dialog with an application (.apd) or firmware (.a37) filter. The
        /// caller disposes it.
        /// </summary>
        private FileDialog _getFileDialog(eFileDialogType dialogType, string title, eFileDialogFilterType filterType)
        {
            string szAppFilter = eJalberioFileTypeID.Application.ToString() + " (*.apd)|*.apd";
            string szFWFilter = eJalberioFileTypeID.MotorolaFw.ToString() + " (*.a37)|*.a37";

            FileDialog fileDialog = null;

            switch (dialogType)
            {
                case eFileDialogType.Open:
                    fileDialog = new OpenFileDialog();
                    break;
                case eFileDialogType.Save:
                    fileDialog = new SaveFileDialog();
                    break;
            }

            switch (filterType)
            {
                case eFileDialogFilterType.Application:
                    fileDialog.Filter = szAppFilter;
                    break;
                case eFileDialogFilterType.Firmware:
                    fileDialog.Filter = szFWFilter;
                    break;
            }

            fileDialog.Title = title;
            fileDialog.RestoreDirectory = true;

            return fileDialog;
        }

        /// <summary>
        /// Returns the chosen path after OK and an empty string after cancel, which callers treat
        /// as no selection. The dialog is always built with the application filter.
        /// </summary>
        private string _getDownloadFileNamePath(eFileDialogFilterType filterType)
        {
            DialogResult dialogResult = DialogResult.Cancel;
            string fileNamePath = string.Empty;

            using (FileDialog fileDialog = _getFileDialog(eFileDialogType.Open, _rsM.GetTextFromKey(eLocalization.KEY_FILE_TITLE_DOWNLOAD), eFileDialogFilterType.Application))
            {
                dialogResult = fileDialog.ShowDialog();
                fileNamePath = fileDialog.FileName;
            }

            if (dialogResult == DialogResult.OK)
                return fileNamePath;

            return string.Empty;
        }

        /// <summary>
        /// Rebuilds the snapshot from row.Selected, in grid order.
        /// </summary>
        private void _loadSelectedDeviceRows()
        {
            _selectedDeviceRows.Clear();

            foreach (DataGridViewRow row in dgDeviceList.Rows)
            {
                if (row.Selected)
                    _selectedDeviceRows.Add(row);
            }
        }

        /// <summary>
        /// Puts the saved snapshot back on the grid, skipping rows that are no longer in it.
        /// ClearSelection and each Selected assignment raise SelectionChanged; the flag keeps those
        /// events from reloading the snapshot halfway, and finally resets it even if a step throws.
        /// </summary>
        private void _setSelectedDeviceRows()
        {
            _settingSelectedDeviceRows = true;

            try
            {
                dgDeviceList.ClearSelection();

                foreach (DataGridViewRow row in _selectedDeviceRows)
                {
                    if (dgDeviceList.Rows.Contains(row))
                        row.Selected = true;
                }
            }
            finally
            {
                _settingSelectedDeviceRows = false;
            }
        }

        /// <summary>
        /// Applies one file to every given row. It stores the path in the file cell's Value and
        /// Tag, decides a compatibility state, writes that state to the notes Tag and text, and
        /// clears the progress text; an empty path does nothing.
        /// </summary>
        private void _assignDownloadFile(string fileNamePath, List<DataGridViewRow> rows)
        {
            if (fileNamePath == string.Empty)
                return;

            bool isCompatibilityCheckable = false;

            // Firmware files skip the profile question. For applications, declining that question
            // leaves every row at ApplicationError, so none of them can be downloaded.
            if (_downloadFileType == eJalberioFileTypeID.MotorolaFw)
                isCompatibilityCheckable = true;
            else
                isCompatibilityCheckable = _checkApplicationBACnetNetworkProfile(fileNamePath);

            foreach (DataGridViewRow row in rows)
            {
                DataGridViewCell fileCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME];
                IController controller = (IController)row.Tag;

                fileCell.Value = fileNamePath;
                fileCell.Tag = fileNamePath;

                // ApplicationError with the red not-compatible icon is the default, and it stays
                // when the profile check failed.
                AppCompatibleState appState = AppCompatibleState.ApplicationError;

                Icon appStateIcon = Resources.AppNotCompatible;
                System.Drawing.Color appStateColor = System.Drawing.Color.Red;

                string downloadNotes = _getAppCompatibleState(appState);

                if (isCompatibilityCheckable)
                {
                    if (_serviceManager.EnableApplicationCompatibilityCheck)
                    {
                        appState = _checkAppCompatibility(controller, fileNamePath);

                        if (appState == AppCompatibleState.Compatible)
                        {
                            appStateIcon = Resources.AppCompatible;
                            appStateColor = Color.Green;
                        }

                        downloadNotes = _getAppCompatibleState(appState);
                    }
                    else
                    {
                        // With the service's compatibility check disabled, the row counts as
                        // Compatible and can be downloaded, though its note keeps the red icon and
                        // says the check is disabled.
                        appState = AppCompatibleState.Compatible;
                        downloadNotes = _rsM.GetTextFromKey(eLocalization.KEY_APP_COMPATIBILITY_CHECK_DISABLED);
                    }
                }

                DataGridViewImageTextBoxCell notesCell = (DataGridViewImageTextBoxCell)row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];
                notesCell.Tag = appState;

                _dataGridRowSetNotes(row, appStateIcon, appStateColor, downloadNotes);

                DataGridViewCell progressCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_PROGRESS];
                progressCell.Value = string.Empty;
            }
        }

        /// <summary>
        /// Adds each selected row whose notes Tag is set and not Compatible to the info form, and
        /// shows the form modally only if at least one row was added.
        /// </summary>
        private void _showCompatibilityInfo()
        {
            if (_selectedDeviceRows.Count > 0)
            {
                try
                {
                    using (FrmDownloadInfo frm = new FrmDownloadInfo(_serviceManager))
                    {
                        foreach (DataGridViewRow row in _selectedDeviceRows)
                        {
                            DataGridViewCell tempCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];

                            if ((tempCell.Tag != null) && (!_downLoadApproved((AppCompatibleState)tempCell.Tag)))
                            {
                                IController controller = (IController)row.Tag;
                                AppCompatibleState state = (AppCompatibleState)tempCell.Tag;

                                tempCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME];
                                string fileNamePath = string.Empty;

                                if (tempCell.Tag != null)
                                    fileNamePath = tempCell.Tag.ToString();

                                frm.AddCompatibilityInfo(controller, fileNamePath, state);
                            }
                        }

                        if (frm.InfoCount > 0)
                        {
                            frm.Owner = this;
                            frm.ShowDialog();
                        }
                    }
                }
                catch (Exception ex)
                {
                    LogTracer.WriteException("_showCompatibilityInfo Error: ", ex);
                    throw ex;
                }
            }
        }

        /// <summary>
        /// Deselects every row and empties the snapshot. It is called when the form is first shown
        /// and before a run starts.
        /// </summary>
        private void _deselectCells()
        {
            foreach (DataGridViewRow row in dgDeviceList.Rows)
            {
                row.Selected = false;
            }

            _selectedDeviceRows.Clear();
        }

        /// <summary>
        /// Passing false always disables OK. Passing true enables and focuses OK only when some row
        /// is compatible, so after the last compatible file is cleared, OK stays disabled.
        /// </summary>
        private void _enableBtOK(bool enable)
        {
            if (!enable)
                btOk.Enabled = false;
            else
            {
                if (_compatibleDownloadCount() > 0)
                {
                    btOk.Enabled = true;
                    btOk.Focus();
                }
                else
                    btOk.Enabled = false;
            }
        }

        /// <summary>
        /// Only Compatible approves a download; Unknown, the mismatch states and the error states
        /// all return false.
        /// </summary>
        private bool _downLoadApproved(AppCompatibleState state)
        {
            bool ret = false;

            if (state == AppCompatibleState.Compatible)
                ret = true;

            return ret;
        }

        /// <summary>
        /// While running, the window's close button and OK are disabled, OK is retagged so its next
        /// press closes the form, Stop is enabled unless exactly one device is downloading, and
        /// sorting is off. When idle, the close button and OK are enabled, Stop is disabled and
        /// sorting is on. Both states disable the context menu.
        /// </summary>
        private void _setDownloadingButtons()
        {
            if (_bDownloading)
            {
                CloseButtonUtility.Disable(this);
                btOk.Enabled = false;
                btOk.Text = _rsM.GetTextFromKey(eLocalization.KEY_OK);
                btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_OK.ToString();
                btOk.ForeColor = SystemColors.ControlText;
                btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_STOP);

                if (_DeviceDownloadCount == 1)
                    btStop.Enabled = false;
                else
                    btStop.Enabled = true;

                _ctxGridMenu.Enabled = false;
                _enableDataGridSorting(false);
            }
            else
            {
                CloseButtonUtility.Enable(this);
                btOk.Enabled = true;
                btStop.Enabled = false;

                _ctxGridMenu.Enabled = false;
                _enableDataGridSorting(true);
            }
        }

        /// <summary>
        /// In Start mode, it collects the downloadable rows and returns if there are none. Then it
        /// reduces the grid to those rows, clears the selection, hides the file buttons and starts
        /// the run. In any other mode the form closes with OK.
        /// </summary>
        private void HandleOkButton(Button bt)
        {
            if ((string)bt.Tag == eKeyBtText.KEY_PROGRESS_BT_START.ToString())
            {
                _loadDownloadDeviceRows();

                if (_DownloadDeviceRows.Count <= 0)
                    return;

                if (_serviceManager.EnableApplicationCompatibilityCheck)
                {
                    // With the compatibility check on, the user must confirm when some grid rows
                    // would be skipped. With the check off no question is asked, so rows without a
                    // file are removed silently.
                    if (_DownloadDeviceRows.Count != dgDeviceList.Rows.Count)
                    {
                        DialogResult dr = MessageBox.Show(_rsM.GetTextFromKey(eLocalization.KEY_DOWNLOAD_COMPATIBLE_FILES_ONLY),
                                                          _rsM.GetTextFromKey(eLocalization.KEY_DOWNLOAD_APP_OPERATION_STATUS),
                                                          MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
                        if (dr != DialogResult.OK)
                            return;
                    }
                }

                _removeNonDownloadDeviceRows();

                _deselectCells();

                _setupDeviceRowsForDownload();

                _startDownload(_DownloadDeviceRows);
            }
            else
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        #region Event Handler
        void _btOk_Click(object sender, EventArgs e)
        {
            if (sender is Button)
                HandleOkButton((Button)sender);
        }

        void _btAbort_Click(object sender, EventArgs e)
        {
            _abortOperation();
        }

        /// <summary>
        /// Applies one device's result to the row at _DeviceIdxInDownloading. The finally block
        /// always refreshes controller icons and advances the index, then ends the run when the
        /// index reaches _DeviceDownloadCount or after an abort has cleared _bDownloading.
        /// </summary>
        private void _serviceCompletedEvent(object sender, ServiceEventArgs e)
        {
            try
            {
                DataGridViewRow SelectedRow = _DownloadDeviceRows[_DeviceIdxInDownloading];

                // On success the flag stops further progress updates for this row, and the
                // finished controller's device object is selected in the object manager.
                if (e.OperationStatus == OperationStatus.eSuccess)
                {
                    _DownloadOkFlags[_DeviceIdxInDownloading] = true;

                    try
                    {
                        // A failure to show the completed text is only logged, so the object
                        // selection below still runs.
                        _dataGridRowSetProgress(SelectedRow, ProcedureProgressState.eDownloadOK, 0);
                    }
                    catch (Exception ex)
                    {
                        LogTracer.WriteException("_dataGridRowSetProgress Error: ", ex);
                    }
                    IController controller = e.Controller;

                    _objectManager.SelectObject(controller.DeviceObject());
                }
                else
                {
                    _DownloadOkFlags[_DeviceIdxInDownloading] = false;

                    Icon cellIcon = Resources.AppNotCompatible;
                    System.Drawing.Color cellColor = System.Drawing.Color.Red;
                    string cellString = String.Empty;

                    try
                    {
                        // The error code is shown as the name of its ReportBacNetStandardError
                        // value, and an undefined value shows as its number. If the conversion
                        // throws, a generic unknown-error text is used.
                        cellString = ((JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.ReportBacNetStandardError)e.ErrorCode).ToString();
                    }
                    catch
                    {
                        cellString = _rsM.GetTextFromKey(eLocalization.KEY_UNKNOWN_ERROR);
                    }

                    _dataGridRowSetNotes(SelectedRow, cellIcon, cellColor, cellString);
                }
            }
            finally
            {
                _uiNetworkManager.UpdateControllersIcon();
                _DeviceIdxInDownloading++;
                
                // With 3 rows, the third completion moves the index to 3 and ends the run. After
                // an abort during the first row, the next completion moves the index to 1, and
                // rows 1 and 2 are marked stopped.
                if ((_DeviceDownloadCount == _DeviceIdxInDownloading) || (!_bDownloading))
                {
                    //最後の行を処理
                    _bDownloading = false;
                    _bDownloadComplete = true;

                    _setDownloadingButtons();
                    _showStopStatusFromIndex(_DeviceIdxInDownloading);
                }
            }
        }

        /// <summary>
        /// Unsubscribes from ServiceCompletedEvent on every close, whichever button or path closed
        /// the form.
        /// </summary>
        private void FrmDownloadApps_FormClosing(object sender, FormClosingEventArgs e)
        {
            CloseForm();
        }

        /// <summary>
        /// Updates only the row that is currently downloading, and only until its success flag is
        /// set. Any exception is swallowed, including the out-of-range index from a report that
        /// arrives after the final completion.
        /// </summary>
        private void _OperationServiceProgressCallBack(ServiceProgressEventArgs pbea)
        {
            try
            {
                if (!_isDownloadTerminated())
                {
                    DataGridViewRow SelectedRow = _DownloadDeviceRows[_DeviceIdxInDownloading];

                    _dataGridRowSetProgress(SelectedRow, pbea.ServiceProgressState, pbea.ProgressValue);
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Clears any selection the grid makes when the form is first shown, so no row starts
        /// selected and the snapshot is empty.
        /// </summary>
        private void FrmDownloadApps_Shown(object sender, EventArgs e)
        {
            _deselectCells();
        }


        /// <summary>
        /// Removes the file path, compatibility state, notes and progress text from each selected
        /// row, so those rows can no longer be downloaded. It then checks again whether OK can stay
        /// enabled.
        /// </summary>
        void _gridActionClear(object sender, EventArgs e)
        {
            if (sender is ToolStripMenuItem)
            {
                try
                {
                    foreach (DataGridViewRow row in _selectedDeviceRows)
                    {
                        DataGridViewImageTextBoxCell notesCell = (DataGridViewImageTextBoxCell)row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];
                        notesCell.Tag = null;
                        notesCell.Value = null;
                        notesCell.ResetImage();

                        DataGridViewCell filenameCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME];
                        filenameCell.Tag = null;
                        filenameCell.Value = null;

                        DataGridViewCell progressCell = row.Cells[(int)eKeyColumnHeader.KEY_PROGRESS_PROGRESS];
                        progressCell.Tag = null;
                        progressCell.Value = string.Empty;
                    }

                    _enableBtOK(true);
                }
                catch (Exception ex)
                {
                    LogTracer.WriteException("_gridActionClear Error: ", ex);
                    throw ex;
                }
            }
        }

        /// <summary>
        /// Shows compatibility details for the selected rows that are not Compatible. Exceptions
        /// are logged and rethrown.
        /// </summary>
        void _gridActionInfo(object sender, EventArgs e)
        {
            if (sender is ToolStripMenuItem)
            {
                try
                {
                    if (_selectedDeviceRows.Count > 0)
                        _showCompatibilityInfo();
                }
                catch (Exception ex)
                {
                    LogTracer.WriteException("_gridActionInfo Error: ", ex);
                    throw ex;
                }
            }
        }

        /// <summary>
        /// Iterates over a copy because removing a selected row can raise SelectionChanged, whose
        /// handler rebuilds _selectedDeviceRows. When the grid becomes empty, OK is disabled and
        /// Stop, which closes the form outside a run, is enabled; exceptions are only logged.
        /// </summary>
        void _gridActionRemove(object sender, EventArgs e)
        {
            if (sender is ToolStripMenuItem)
            {
                try
                {
                    foreach (DataGridViewRow row in _selectedDeviceRows.ToArray())
                    {
                        dgDeviceList.Rows.Remove(row);
                    }

                    if (dgDeviceList.Rows.Count <= 0)
                    {
                        btOk.Enabled = false;
                        btStop.Enabled = true;
                    }
                }
                catch (Exception ex)
                {
                    LogTracer.WriteException("_gridActionRemove Error: ", ex);
                }
            }
        }

        /// <summary>
        /// Header clicks are ignored during a run. The name column is sorted with
        /// DeviceNameRowComparer and flips direction on each click; direction starts at its
        /// default, Ascending, so the first click sorts descending.
        /// </summary>
        void _dgDeviceList_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (_bDownloading)
                return;

            int iNameColInd = (int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_NAME;
            if (e.ColumnIndex == iNameColInd)
            {
                if (direction == ListSortDirection.Ascending)
                {
                    dgDeviceList.Columns[iNameColInd].HeaderCell.SortGlyphDirection = SortOrder.Descending;
                    direction = ListSortDirection.Descending;
                }
                else
                {
                    dgDeviceList.Columns[iNameColInd].HeaderCell.SortGlyphDirection = SortOrder.Ascending;
                    direction = ListSortDirection.Ascending;
                }
                dgDeviceList.Sort(new DeviceNameRowComparer(direction));
                return;
            }

            if (dgDeviceList.Columns[e.ColumnIndex].SortMode != DataGridViewColumnSortMode.NotSortable)
            {
                // A click on another sortable column clears the name column's sort glyph and
                // leaves the sorting to the grid.
                dgDeviceList.Columns[iNameColInd].HeaderCell.SortGlyphDirection = SortOrder.None;

            }
        }

        /// <summary>
        /// Acts only on clicks inside the file column's button, before any run has started. The
        /// chosen file goes to every row in the selection snapshot, not just the clicked row, and
        /// OK is checked again.
        /// </summary>
        void _dgDeviceList_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex != (int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME || _bDownloading || _bDownloadComplete)
                return;

            DataGridViewFileSelectionCell cell = (DataGridViewFileSelectionCell)dgDeviceList.Rows[e.RowIndex].Cells[e.ColumnIndex];

            if (cell.ButtonClicked(e.Location))
            {
                if (_selectedDeviceRows.Count > 0)
                {
                    string fileNamePath = _getDownloadFileNamePath(eFileDialogFilterType.Application);

                    if (fileNamePath != string.Empty)
                    {
                        _assignDownloadFile(fileNamePath, _selectedDeviceRows);
                        _enableBtOK(true);
                    }
                }
            }
        }

        /// <summary>
        /// A right press on a file cell reloads the selection and opens the context menu at the
        /// cursor, but not during or after a run. A left press on the file button of an already
        /// selected row sets the flag so the grid's next selection change can be undone.
        /// </summary>
        void _dgDeviceList_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                if (e.RowIndex >= 0 && e.ColumnIndex == (int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME && !_bDownloading && !_bDownloadComplete)
                {
                    _loadSelectedDeviceRows();

                    if (_selectedDeviceRows.Count > 0)
                    {
                        _enableContextGridMenuItems();
                        _ctxGridMenu.Show(Cursor.Position);
                    }
                }
            }
            else if (e.Button == MouseButtons.Left)
            {
                if (e.RowIndex >= 0 && e.ColumnIndex == (int)eKeyColumnHeader.KEY_PROGRESS_APP_FILENAME)
                {
                    DataGridViewFileSelectionCell cell = (DataGridViewFileSelectionCell)dgDeviceList.Rows[e.RowIndex].Cells[e.ColumnIndex];

                    if (cell.ButtonClicked(e.Location) && dgDeviceList.Rows[e.RowIndex].Selected)
                    {
                        _fileSelectionCellMouseDown = true;
                    }
                }
            }
        }

        /// <summary>
        /// Any release clears the flag, so it lasts only from a press to its release. A left
        /// release also refreshes the snapshot from the grid.
        /// </summary>
        void _dgDeviceList_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            _fileSelectionCellMouseDown = false;

            if (e.Button == MouseButtons.Left)
            {
                _loadSelectedDeviceRows();
            }
        }

        /// <summary>
        /// When the flag is set, the selection change that follows a press on a selected row's file
        /// button is undone by restoring the saved snapshot. The flag is cleared first so this
        /// happens only once; otherwise, unless _setSelectedDeviceRows is running, the snapshot
        /// follows the grid.
        /// </summary>
        void _dgDeviceList_SelectionChanged(object sender, EventArgs e)
        {
            if (_fileSelectionCellMouseDown)
            {
                _fileSelectionCellMouseDown = false;
                _setSelectedDeviceRows();
            }
            else if (!_settingSelectedDeviceRows)
            {
                _loadSelectedDeviceRows();
            }
        }
        #endregion

        #region IComparer Class
        /// <summary>
        /// Orders rows by the FamilyID of FxController tags and then by MacAddress; a controller of
        /// any other type counts as family 0. The sort direction flips only the family comparison.
        /// </summary>
        class DeviceNameRowComparer : System.Collections.IComparer
        {
            /// <summary>
            /// The field is static, so each new comparer sets the modifier shared by all instances,
            /// and Compare uses the value from the most recent construction.
            /// </summary>
            static int sortOrderModifier = 1;

            public DeviceNameRowComparer(ListSortDirection sortOrder)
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
            
            /// <summary>
            /// In descending order, family 1 against 3 gives -1 * -1 = 1, so X goes after Y. The
            /// same family with MacAddress 10 against 5 gives 1 in either direction, so rows with
            /// equal families always sort ascending by address; equal family and address give 0.
            /// </summary>
            public int Compare(object x, object y)
            {
                DataGridViewRow DataGridViewRow1 = (DataGridViewRow)x;
                IController contollerX = (IController)DataGridViewRow1.Tag;
                ushort contollerXFamlyID = 0;
                if (contollerX is FxController)
                {
                  FxController contollerXFx = (FxController)contollerX;
                  contollerXFamlyID = contollerXFx.FamilyID;
                }

                int contollerXDevID = contollerX.MacAddress;

                DataGridViewRow DataGridViewRow2 = (DataGridViewRow)y;
                IController contollerY = (IController)DataGridViewRow2.Tag;
                ushort contollerYFamlyID = 0;
                if (contollerY is FxController)
                {
                  FxController contollerYFx = (FxController)contollerY;
                  contollerYFamlyID = contollerYFx.FamilyID;
                }

                int contollerYDevID = contollerY.MacAddress;

                int sortResult = 0;
                if (contollerXFamlyID < contollerYFamlyID)
                {
                    sortResult = -1 * sortOrderModifier;
                }
                else if (contollerXFamlyID > contollerYFamlyID)
                {
                    sortResult = sortOrderModifier;
                }
                else if (contollerXDevID < contollerYDevID)
                {
                    sortResult = (-1);
                }
                else if (contollerXDevID > contollerYDevID)
                {
                    sortResult = 1;
                }
                return sortResult;
            }
        }
        #endregion
    }
}
