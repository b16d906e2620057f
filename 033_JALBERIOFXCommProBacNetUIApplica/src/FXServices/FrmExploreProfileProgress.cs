/*
 * Runs a profile exploration over the online controllers passed in and shows each one's progress
 * in a grid. Init filters the controller list, builds one grid row per remaining controller and
 * subscribes to the services manager's ExploreProfileEvent. The Start click hands the whole list
 * to ExploreControllerProfile. Progress callbacks and completion events both find their row
 * through _DeviceIdxInExploring, which the completion handler advances once per event, so row i,
 * _controllerList[i] and _ExploreOkFlags[i] must stay aligned and events must arrive in list
 * order. The same OK button first starts the run and later closes the dialog, chosen by its Tag
 * string; closing unsubscribes from the event.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.UI.DataGridViewCells;
using JALBERIO.UI.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.Network;

namespace JALBERIO.FXCommProBacNet.UI.Application.FXServices
{
    public partial class FrmExploreProfileProgress : Form
    {
        #region enum

        /// <summary>
        /// Values follow the grid's column order 0 to 4, though the grid code indexes columns by
        /// literal numbers.
        /// </summary>
        private enum eKeyColumnHeader
        {
            KEY_PROGRESS_DEVICE_CHK = 0,
            KEY_PROGRESS_DEVICE_NAME,
            KEY_PROGRESS_DEVICE_ADDRESS,
            KEY_PROGRESS_PROGRESS,
            KEY_PROGRESS_NOTES
        }

        /// <summary>
        /// Names are stored as strings in btOk.Tag, and HandleOkButton compares the Tag against
        /// them to decide whether a click starts the run or closes the dialog.
        /// </summary>
        private enum eKeyBtText
        {
            KEY_PROGRESS_BT_START,
            KEY_PROGRESS_BT_OK,
            KEY_PROGRESS_BT_ABORT,
            KEY_PROGRESS_BT_FINALIZE
        }

        /// <summary>
        /// Names are turned into strings with ToString and used as keys into the resource manager
        /// for the texts shown in progress cells.
        /// </summary>
        private enum eKeyProgressState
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
        }
        #endregion enum

        #region const
        private const int FORM_HEADER_IMAGE_HEIGHT = 75;
        private const int DATA_GRID_BORDER_DIST = 15;
        private const int CMD_BUTTON_AREA_HEIGHT = 75;
        #endregion const

        /// <summary>
        /// Pixel widths for the fixed-width grid columns; the notes column fills whatever width is
        /// left.
        /// </summary>
        private int DWN_PRG_DEVICE_NAME_COL_LEN = 130;
        private int DWN_PRG_DEVICE_ADDRESS_COL_LEN = 100;
        private int DWN_PRG_PROGRESS_COL_LEN = 210;

        private IList<IController> _controllerList = null;
        private UINetworkManager _uiNetworkManager = null;
        
        private int _numDevs = 0;
        private BACnetResourcesManager _rsM = null;
        /// <summary>
        /// One flag per grid row, set true only when that device's completion event reports
        /// eSuccess.
        /// </summary>
        private bool[] _ExploreOkFlags = null;
        /// <summary>
        /// Index of the device whose completion event is expected next; it is also the row that
        /// progress updates write to.
        /// </summary>
        private int _DeviceIdxInExploring = 0;
        /// <summary>
        /// Decides what the Stop button does: ask to abort a running exploration, or cancel and
        /// close before one has started.
        /// </summary>
        private bool _bExploreStarted = false;
        private IServicesManager _serviceManager;
        private IObjectManager _objectManager;
        /// <summary>
        /// Set after a confirmed abort; the completion handler checks it after the next event and
        /// then ends the run.
        /// </summary>
        private bool _ExploreStopped = false;


        #region constructor
        public FrmExploreProfileProgress(UINetworkManager uiMngr, IEngineManager engineManager, IList<IController> controllerList)
        {
            _uiNetworkManager = uiMngr;
            _controllerList = controllerList;
            _serviceManager = engineManager.ServicesManager;
            _objectManager = engineManager.ObjectManager;
            // Init needs the managers assigned above, since it subscribes to _serviceManager's
            // event.
            Init();
        }
        #endregion

        #region initialize
        private void Init()
        {
            InitializeComponent();

            _rsM = BACnetResourcesManager.Instance();

            _bExploreStarted = false;
            if (_controllerList != null)
            {
                // Only non-null online controllers get a row, so the explore list is kept to the same set.
                _controllerList = _controllerList.Where(c => c != null && c.NetworkStatus == NetworkStatus.Online).ToList();
                // The row count, flag array size and end-of-run test in _serviceCompletedEvent all
                // use this filtered count.
                _numDevs = _controllerList.Count;
                _ExploreOkFlags = new bool[_numDevs];
                _DeviceIdxInExploring = 0;
                for (int i = 0; i < _ExploreOkFlags.Length; i++)
                {
                    _ExploreOkFlags[i] = false;
                }
            }
            else
            {
                // A null list leaves _numDevs at zero, and Close is requested before the form is
                // shown.
                MessageBox.Show("ERROR : No Device selected inside FrmExploreProfileProgress constructor");
                this.Close();
            }

            //Form misc features
            this.Text = BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_EXPLORE_CONTROLLERS_PROFILE_HEADER);
            this.Icon = System.Drawing.Icon.FromHandle(JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.network_find.GetHicon());

            //DATAGRID
            DataGridInitialize();

            //BUTTONS
            btOk.Text = _rsM.GetTextFromKey(eLocalization.KEY_START);
            // The Tag, not the localized text, marks this as the Start state for HandleOkButton.
            btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_START.ToString();
            btOk.ForeColor = System.Drawing.Color.Green;
            btOk.Click += new EventHandler(btOk_Click);
            // With every listed controller offline there is nothing to start, and no completion would end the run.
            btOk.Enabled = _numDevs > 0;

            btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_CANCEL);

            PopulateDataGrid();

            // FOCUS
            btOk.Focus();

            // Removing before adding keeps the handler subscribed once, even if this runs again on
            // the same instance.
            _serviceManager.ExploreProfileEvent -= new EventHandler<ExploreProfileArgs>(_serviceCompletedEvent);
            _serviceManager.ExploreProfileEvent += new EventHandler<ExploreProfileArgs>(_serviceCompletedEvent);

        }

        /// <summary>
        /// Builds five columns in the order checkbox, name, address, progress, notes; other methods
        /// reach cells by these indexes.
        /// </summary>
        private void DataGridInitialize()
        {
            dgDeviceList.RowHeadersVisible = false;
            dgDeviceList.ReadOnly = false;
            dgDeviceList.EnableHeadersVisualStyles = true;
            dgDeviceList.SelectionMode = DataGridViewSelectionMode.CellSelect;
            dgDeviceList.AllowUserToAddRows = false;
            dgDeviceList.AllowUserToResizeRows = false;
            
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewCheckBoxCell()));
            dgDeviceList.Columns[0].HeaderText = "";            
            dgDeviceList.Columns[0].Width = 25;
            // The checkbox column is hidden, so every device in the list is explored.
            dgDeviceList.Columns[0].Visible = false;

            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[1].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_DEVICE_NAME);
            dgDeviceList.Columns[1].Width = this.DWN_PRG_DEVICE_NAME_COL_LEN;
            dgDeviceList.Columns[1].ReadOnly = true;

            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[2].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_DEVICE_ADDRESS);
            dgDeviceList.Columns[2].Width = this.DWN_PRG_DEVICE_ADDRESS_COL_LEN;
            dgDeviceList.Columns[2].ReadOnly = true;

            // The progress column uses a custom cell whose Value can be an int (drawn as a bar) or
            // a string (drawn as text in StringColor).
            DataGridViewProgressBarCell cell = new DataGridViewProgressBarCell();
            DataGridViewColumn col = new DataGridViewColumn(cell);
            dgDeviceList.Columns.Add(col);
            dgDeviceList.Columns[3].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_PROGRESS);
            dgDeviceList.Columns[3].Width = this.DWN_PRG_PROGRESS_COL_LEN;
            dgDeviceList.Columns[3].ReadOnly = true;

            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[4].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_NOTES);
            dgDeviceList.Columns[4].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dgDeviceList.Columns[4].ReadOnly = true;
        }

        /// <summary>
        /// Appends a row and fills it by index; the progress cell is left unset until the run
        /// starts.
        /// </summary>
        private void _dataGridAddRow(IController controller)
        {
            dgDeviceList.Rows.Add();
            // Rows.Add() appends at the end, so the new row is the last one.
            int nRow = dgDeviceList.Rows.Count - 1;

            dgDeviceList.Rows[nRow].Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dgDeviceList.Rows[nRow].Cells[0].ReadOnly = true;
            ((DataGridViewCheckBoxCell)(dgDeviceList.Rows[nRow].Cells[0])).ThreeState = true;
            ((DataGridViewCheckBoxCell)(dgDeviceList.Rows[nRow].Cells[0])).IndeterminateValue = (int)CheckState.Indeterminate;
            ((DataGridViewCheckBoxCell)(dgDeviceList.Rows[nRow].Cells[0])).Value = (int)CheckState.Indeterminate;

            dgDeviceList.Rows[nRow].Cells[1].Value = controller.Name;
            dgDeviceList.Rows[nRow].Cells[1].ReadOnly = true;

            dgDeviceList.Rows[nRow].Cells[2].Value = controller.MacAddress;
            dgDeviceList.Rows[nRow].Cells[2].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dgDeviceList.Rows[nRow].Cells[2].ReadOnly = true;

            dgDeviceList.Rows[nRow].Cells[4].Value = string.Empty;
            dgDeviceList.Rows[nRow].Cells[4].ReadOnly = true;
        }

        /// <summary>
        /// The row written is the one at _DeviceIdxInExploring; the controller argument is not used
        /// to find it.
        /// </summary>
        private void DataGridRowSetProgress(IController controller, ProcedureProgressState State, int ProgressValue)
        {
            int rowIndex = _DeviceIdxInExploring;
            DataGridViewProgressBarCell progressCell = (DataGridViewProgressBarCell) dgDeviceList.Rows[rowIndex].Cells[3];

            switch (State)
            {
                case ProcedureProgressState.eNoState:
                    // Writes only when the value changes, so repeated callbacks with, say, 40 then
                    // 40 leave the cell alone on the second call and avoid a repaint.
                    if (!(progressCell.Value is int) ||
                        ((progressCell.Value is int) && (int) progressCell.Value != ProgressValue))
                    {
                        progressCell.Value = ProgressValue; //prevent refresh for each call
                    }
                    break;
                case ProcedureProgressState.eStopped:
                    progressCell.StringColor = System.Drawing.Color.Red;
                    progressCell.Value = _rsM.GetTextFromKey(eKeyProgressState.KEY_STOPPED_BY_USER.ToString());
                    break;
                case ProcedureProgressState.eError:
                    progressCell.StringColor = System.Drawing.Color.Red;
                    progressCell.Value = "Error";
                    break;
                case ProcedureProgressState.eDownloadOK:
                    progressCell.StringColor = System.Drawing.Color.Green;
                    progressCell.Value = _rsM.GetTextFromKey(eKeyProgressState.KEY_DOWNLOAD_COMPLETED.ToString());
                    break;
                // Any other state, eWaiting included, blanks the cell and resets the text color to
                // black.
                default:
                    progressCell.StringColor = System.Drawing.Color.Black;
                    progressCell.Value = "";
                    break;
            }
        }

        /// <summary>
        /// This overload always writes to the first row.
        /// </summary>
        private void DataGridRowSetNotes(string Message, System.Drawing.Color MessageColor)
        {
            int rowIndex = 0;
            System.Windows.Forms.DataGridViewCell cell = dgDeviceList.Rows[rowIndex].Cells[4];
            cell.Style.ForeColor = MessageColor;
            cell.Value = Message;
        }
        /// <summary>
        /// Writes the notes column of the given row in the given color.
        /// </summary>
        private void DataGridRowSetNotes(string Message, int index, System.Drawing.Color MessageColor)
        {
            System.Windows.Forms.DataGridViewCell cell = dgDeviceList.Rows[index].Cells[4];
            cell.Style.ForeColor = MessageColor;
            cell.Value = Message;
        }

        #endregion initialize

        #region utilities - flashing
        // datagrid
        private void PopulateDataGrid()
        {
            // The list is already filtered in Init, so every entry gets a row and row i matches
            // _controllerList[i].
            foreach (IController controller in _controllerList)
            {
                if (controller != null && controller.NetworkStatus == NetworkStatus.Online)
                {
                    _dataGridAddRow(controller);
                }
            }
        }
        /// <summary>
        /// Only empties the grid, between layout suspend and resume.
        /// </summary>
        private void PopulateDataGridExcludingUncheckedDevice()
        {
            this.SuspendLayout();

            dgDeviceList.Rows.Clear();

            this.ResumeLayout();
        }
        #endregion utilities

        #region download app process

        /// <summary>
        /// Resets the progress cells, locks the window's close button, turns the OK button into its
        /// closing state, then starts the exploration of the whole list.
        /// </summary>
        private void _startDownload()
        {
            //init progress bars
            foreach (IController controller in _controllerList)
            {
                // eWaiting falls into the default branch, which blanks the cell.
                DataGridRowSetProgress(controller, ProcedureProgressState.eWaiting, 0);
            }
            dgDeviceList.Refresh();
            // progress bars...

            CloseButtonUtility.Disable(this);

            // With the OK tag set, the next enabled click of btOk closes the dialog with
            // DialogResult.OK.
            btOk.Text = _rsM.GetTextFromKey(eLocalization.KEY_OK);
            btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_OK.ToString();
            btOk.ForeColor = System.Drawing.SystemColors.ControlText;

            // Progress arrives through the callback; each device's end arrives through
            // ExploreProfileEvent.
            _serviceManager.ExploreControllerProfile(_controllerList, _OperationServiceProgressCallBack);
        }

        /// <summary>
        /// Reads the current device's success flag; once the index has run past the array, the
        /// caught exception makes the result false.
        /// </summary>
        private bool _isDownloadTerminated()
        {
            bool result = false;
            try
            {
                result = _ExploreOkFlags[_DeviceIdxInExploring];
            }
            catch (System.IndexOutOfRangeException)
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Runs on FormClosing, so no more completion events reach this form after it closes.
        /// </summary>
        private void CloseForm()
        {
            ReleaseAllResources();
        }

        /// <summary>
        /// Delegates compare equal by target and method, so a new delegate for the same handler
        /// removes the subscribed one.
        /// </summary>
        private void ReleaseAllResources()
        {
            // this '-' operator simply removes the delegate
            _serviceManager.ExploreProfileEvent -= new EventHandler<ExploreProfileArgs>(_serviceCompletedEvent);
        }

        // error message processing..
        private string GetErrorDescription()
        {
            return "";
        }

        /// <summary>
        /// Writes the localized completed text into the notes column of the given row.
        /// </summary>
        private void ShowFinalizeStatus(int DevIdx)
        {
            dgDeviceList.Rows[DevIdx].Cells[4].Value = _rsM.GetTextFromKey(eKeyProgressState.KEY_DOWNLOAD_COMPLETED.ToString());
        }

        private void _setErrorNotes(int DevIdx, string errorReport)
        {
            dgDeviceList.Rows[DevIdx].Cells[4].Value = errorReport;
        }
        /// <summary>
        /// Marks every row from DevIdx to the end as not updated and stopped, e.g. with 3 devices
        /// and DevIdx 1, rows 1 and 2; with DevIdx equal to the count, nothing changes.
        /// </summary>
        private void ShowStopStatusFromIndex(int DevIdx)
        {
            // DataGridRowSetProgress finds its row through _DeviceIdxInExploring, so the index is
            // moved for each row and restored after the loop.
            int devIdxInExploring = _DeviceIdxInExploring;
            for (int i = DevIdx; i < _controllerList.Count; i++)
            {
                _setErrorNotes(i, _rsM.GetTextFromKey(eLocalization.KEY_NOT_UPDATE));
                _DeviceIdxInExploring = i;
                DataGridRowSetProgress(_controllerList[i], ProcedureProgressState.eStopped, 0);
            }
            _DeviceIdxInExploring = devIdxInExploring;
        }
        #endregion download app process

        /// <summary>
        /// After a confirmed abort, the run ends at the next completion event, not here.
        /// </summary>
        private void _abortOperation()
        {
            if (_bExploreStarted == true)
            {
                MessageBoxButtons button = MessageBoxButtons.YesNo;
                MessageBoxIcon icon = MessageBoxIcon.Question;

                DialogResult result = MessageBox.Show(_rsM.GetTextFromKey(eLocalization.KEY_EXPLORE_STOP_QUESTION),
                    _rsM.GetTextFromKey(eLocalization.KEY_ABORT_QUESTION), button, icon);

                if (result == DialogResult.Yes)
                {
                    // Stop is disabled after the request so a second abort cannot be asked for.
                    _serviceManager.AbortEnqueuedService();
                    _ExploreStopped = true;

                    btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_CANCEL);
                    btStop.Enabled = false;
                }
            }
            else
            {
                // Before Start nothing is running, so Stop simply cancels the dialog.
                this.DialogResult = DialogResult.Cancel;
                this.Close();
            }
        }

        /// <summary>
        /// The Tag picks the action: Start begins the exploration; any other Tag closes with OK.
        /// </summary>
        private void HandleOkButton(Button bt)
        {
            if ((string)bt.Tag == eKeyBtText.KEY_PROGRESS_BT_START.ToString())
            {
                _bExploreStarted = true;

                bt.ForeColor = System.Drawing.SystemColors.ControlText;
                bt.Enabled = false;
                btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_STOP);
                // With one device, Stop stays disabled for the whole run, so a single-device
                // exploration cannot be aborted.
                if (_numDevs == 1)
                    btStop.Enabled = false;
                _startDownload();
            }
            else
            {
                this.DialogResult = System.Windows.Forms.DialogResult.OK;
                this.Close();
            }
        }

        #region event =====================
        /// <summary>
        /// Wired in Init rather than in the designer; the sender check guards the cast.
        /// </summary>
        private void btOk_Click(object sender, EventArgs e)
        {
            if (sender is Button)
            {
                HandleOkButton((Button)sender);
            }
        }

        /// <summary>
        /// Wired to btStop's Click in the designer.
        /// </summary>
        private void btAbort_Click(object sender, EventArgs e)
        {
            _abortOperation();
        }

        /// <summary>
        /// Handles one completion per device, taken to be for the device at _DeviceIdxInExploring.
        /// Statuses other than eSuccess and eError only clear the flag and advance.
        /// </summary>
        private void _serviceCompletedEvent(object sender, ExploreProfileArgs e)
        {
            if (e.OperationStatus == OperationStatus.eSuccess)
            {
                // The flag also tells _isDownloadTerminated to ignore later progress callbacks for
                // this device.
                _ExploreOkFlags[_DeviceIdxInExploring] = true;

                IController controller = _controllerList[_DeviceIdxInExploring];
                DataGridRowSetProgress(controller, ProcedureProgressState.eDownloadOK, 0);
            }
            else
            {
                _ExploreOkFlags[_DeviceIdxInExploring] = false;

                if (e.OperationStatus == OperationStatus.eError)
                {
                    string errorReport = string.Empty;
                    try
                    {
                        // Any exception from the report is replaced by the localized unknown-error
                        // text.
                        errorReport = e.ExploreProfileReport.ToString();
                    }
                    catch (Exception)
                    {
                        // just in case, block possible exception error.
                        errorReport = _rsM.GetTextFromKey(eLocalization.KEY_UNKNOWN_ERROR);
                    }

                    IController controller = _controllerList[_DeviceIdxInExploring];
                    DataGridRowSetProgress(controller, ProcedureProgressState.eError, 0);
                    _setErrorNotes(_DeviceIdxInExploring, errorReport);
                }
            }

            // Advancing here is what moves progress callbacks on to the next row.
            _DeviceIdxInExploring++;

            // The run ends when every device has reported, e.g. the second event of 2 devices
            // makes the index 2, or at the first event after an abort.
            if (_numDevs == _DeviceIdxInExploring || _ExploreStopped == true)
            {
                // Rows from the current index onward never got a result and are marked stopped.
                ShowStopStatusFromIndex(_DeviceIdxInExploring);
                CloseButtonUtility.Enable(this);

                // btOk now carries the OK tag, so enabling it lets the user close the dialog.
                btOk.Enabled = true;
                btStop.Enabled = false;
                btOk.Focus();
            }
        }

        /// <summary>
        /// Wired in the designer; it unsubscribes from the service event.
        /// </summary>
        private void FrmDownloadAppProgress_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.CloseForm();
        }

        #endregion event =========

        #region callback

        // callback (progress update)
        private void _OperationServiceProgressCallBack(ServiceProgressEventArgs pbea)
        {
            // Any exception while updating the grid is discarded, so a stray callback does not
            // reach the service caller.
            try
            {
                // Once the current device has succeeded, further progress values for it would
                // overwrite its completed text, so they are skipped.
                if (!_isDownloadTerminated())
                {
                    DataGridRowSetProgress(_controllerList[_DeviceIdxInExploring], pbea.ServiceProgressState, pbea.ProgressValue);
                }
            }
            catch
            {
            }
        }
        #endregion callback

        #region event
        /// <summary>
        /// Focus is set again here, since the Focus call in Init happens before the form is
        /// visible.
        /// </summary>
        private void FrmDownloadAppProgress_Shown(object sender, EventArgs e)
        {
            // FOCUS
            btOk.Focus();
        }
        #endregion event

    }
}
