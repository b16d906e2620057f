/*
 * Shows a dialog that retrieves peer-to-peer information from a list of controllers, one grid row
 * per online controller, with a progress cell and a notes cell per row. The Ok button acts first
 * as Start, which issues one retrieval request per controller through the services manager, and
 * later as the final OK that closes the dialog. Completion events are matched to rows by a shared
 * counter, _deviceIdxInExploring, that moves forward one row per completion, so rows are assumed
 * to finish in list order. The progress callback uses the same counter. When the last row
 * completes or the user confirms a stop, the remaining rows are marked stopped and the close
 * controls are re-enabled.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.UI.DataGridViewCells;
using JALBERIO.FXCommProBacNet.Engine.P2P;


namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    public partial class FrmMultipleProgress : Form
    {
        /// <summary>
        /// Lets EnableCloseButton re-invoke itself on the form's own thread through Control.Invoke.
        /// </summary>
        private delegate void EnableCloseButtonCallback();

        /// <summary>
        /// Names of these members are stored as strings in btOk.Tag; HandleOkButton compares the
        /// Tag against them to decide whether a click starts the run or closes the form.
        /// </summary>
        private enum eKeyBtText
        {
          KEY_PROGRESS_BT_START = 0,
          KEY_PROGRESS_BT_OK    = KEY_PROGRESS_BT_START + 1,
          KEY_PROGRESS_BT_ABORT = KEY_PROGRESS_BT_OK + 1,
          KEY_PROGRESS_BT_FINALIZE = KEY_PROGRESS_BT_ABORT + 1
        }

        /// <summary>
        /// Each value is used directly as a column index, so it must match the order in which
        /// _DataGridInitialize adds the columns.
        /// </summary>
        private enum eKeyColumnHeader
        {
            KEY_PROGRESS_DEVICE_CHK     = 0,
            KEY_PROGRESS_DEVICE_NAME    = KEY_PROGRESS_DEVICE_CHK + 1,
            KEY_PROGRESS_DEVICE_ADDRESS = KEY_PROGRESS_DEVICE_NAME + 1,
            KEY_PROGRESS_PROGRESS       = KEY_PROGRESS_DEVICE_ADDRESS + 1,
            KEY_PROGRESS_NOTES          = KEY_PROGRESS_PROGRESS + 1
        }

        private const int FORM_HEADER_IMAGE_HEIGHT = 75;
        private const int DATA_GRID_BORDER_DIST = 15;
        private const int CMD_BUTTON_AREA_HEIGHT = 75;

        private int    DWN_PRG_DEVICE_NAME_COL_LEN    = 130;
        private int DWN_PRG_DEVICE_ADDRESS_COL_LEN = 100;
        private int      DWN_PRG_PROGRESS_COL_LEN = 210;

        /// <summary>
        /// After Init this holds only the non-null online controllers, so index i here, row i of
        /// the grid and _exploreOkFlags[i] all refer to the same controller.
        /// </summary>
        private List<IP2PControllerInfo> _controllerInfos = null;
        private IServicesManager _serviceManager = null;
        private BACnetResourcesManager _rsM;

        /// <summary>
        /// Number of rows and requests; a completion that brings _deviceIdxInExploring up to this
        /// value ends the run.
        /// </summary>
        private int _numDevs = 0;
        /// <summary>
        /// One flag per row, set true on a successful completion; the progress callback stops
        /// updating a row once its flag is set.
        /// </summary>
        private bool[] _exploreOkFlags = null;
        /// <summary>
        /// Row that the next completion event and progress callback are applied to; incremented
        /// once per completion event.
        /// </summary>
        private int _deviceIdxInExploring = 0;
        /// <summary>
        /// Set when Start is pressed; decides whether the Stop button asks to abort or simply
        /// cancels the dialog.
        /// </summary>
        private bool _exploreStarted = false;
        /// <summary>
        /// Set after a confirmed abort and read by the next completion event to end the run early.
        /// </summary>
        private bool _downloadStopped = false;
        public FrmMultipleProgress(IServicesManager serviceManager, List<IP2PControllerInfo> controllerInfos)
        {
            _serviceManager = serviceManager;
            _controllerInfos      = controllerInfos;
            _rsM                 = BACnetResourcesManager.Instance();

            Init();
        }

        /// <summary>
        /// Builds the grid and button states before any request is sent; the filter must run before
        /// _numDevs and the flag array are sized, since both rely on the filtered count.
        /// </summary>
        private void Init()
        {
            this.InitializeComponent();

            _exploreStarted = false;

            if (_controllerInfos != null)
            {
                // Only non-null online controllers get a row, so the request list is kept to the same set.
                _controllerInfos = _controllerInfos.Where(c => c != null && c.NetworkStatus == NetworkStatus.Online).ToList();
                _numDevs = _controllerInfos.Count;
                _exploreOkFlags = new bool[_numDevs];
                _deviceIdxInExploring = 0;
                for (int i = 0; i < _exploreOkFlags.Length; i++)
                {
                    _exploreOkFlags[i] = false;
                }
            }
            else
            {
                // With a null list, _numDevs stays 0, so the Start button below ends up disabled.
                System.Windows.Forms.MessageBox.Show("ERROR : No Device selected inside FrmExploreProfileProgress constructor");
                this.Close();
            }

            Text = BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_WAIT_FRM_RETRIEVING);
            Icon = JALBERIO.FXCommProBACnet.UI.P2PPlugin.Properties.Resources.RetrieveInfo;

            _DataGridInitialize();

            btOk.Text = _rsM.GetTextFromKey(eLocalization.KEY_BTN_START);
            // The Tag, not the localized Text, is what HandleOkButton tests, so changing the
            // language does not affect the button logic.
            btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_START.ToString();
            btOk.ForeColor = Color.Green;
            btOk.Click += new EventHandler(btOk_Click);
            // With every listed controller offline there is nothing to start, and no completion would end the run.
            btOk.Enabled = _numDevs > 0;

            btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_BTN_CANCEL);

            _PopulateDataGrid();

            btOk.Focus();
        }

        /// <summary>
        /// Puts every row in the waiting state and disables the window close box so the form cannot
        /// be closed while requests run. The completion handler is subscribed before the requests
        /// are issued, so no completion can be missed; every request shares the same progress
        /// callback.
        /// </summary>
        private void _StartInfoRetrieving()
        {
            foreach (IP2PControllerInfo controllerInfo in _controllerInfos)
            {
                _SetWaitingState();
            }
            dgDeviceList.Refresh();

            JALBERIO.UI.Forms.CloseButtonUtility.Disable(this);

            // From here on btOk is labelled OK and tagged KEY_PROGRESS_BT_OK, so its next click
            // closes the dialog; it remains disabled until EnableCloseButton runs.
            btOk.Text = _rsM.GetTextFromKey(eLocalization.KEY_BTN_OK);
            btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_OK.ToString();
            btOk.ForeColor = SystemColors.ControlText;

            _serviceManager.ServiceCompletedEvent += new EventHandler<ServiceEventArgs>(_serviceCompletedEvent);
            foreach (IP2PControllerInfo controllerInfo in _controllerInfos)
            {
                _serviceManager.RetrieveControllerP2PInfo(controllerInfo, new OperationServiceProgressCallBack(_OperationServiceProgressCallBack));
            }
        }

        /// <summary>
        /// Adds the five columns in the order given by eKeyColumnHeader. The check column is
        /// hidden, the Notes column fills the remaining width, and the progress column uses
        /// DataGridViewProgressBarCell, which accepts either an int percentage or a status string
        /// as its value.
        /// </summary>
        private void _DataGridInitialize()
        {
            dgDeviceList.RowHeadersVisible = false;
            dgDeviceList.ReadOnly = false;
            dgDeviceList.EnableHeadersVisualStyles = true;
            dgDeviceList.SelectionMode = DataGridViewSelectionMode.CellSelect;
            dgDeviceList.AllowUserToAddRows = false;
            dgDeviceList.AllowUserToResizeRows = false;

            DataGridViewColumn columnDeviceChk = new DataGridViewColumn(new DataGridViewCheckBoxCell());
            dgDeviceList.Columns.Add(columnDeviceChk);
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_CHK].HeaderText = "";
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_CHK].Width = 25;
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_CHK].Visible = false;

            DataGridViewColumn columnDeviceName = new DataGridViewColumn(new DataGridViewTextBoxCell());
            dgDeviceList.Columns.Add(columnDeviceName);
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_NAME].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_DEVICE_NAME);
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_NAME].Width = DWN_PRG_DEVICE_NAME_COL_LEN;
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_NAME].ReadOnly = true;

            DataGridViewColumn columnMacAddress = new DataGridViewColumn(new DataGridViewTextBoxCell());
            dgDeviceList.Columns.Add(columnMacAddress);
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_DEVICE_ADDRESS);
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS].Width = DWN_PRG_DEVICE_ADDRESS_COL_LEN;
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS].ReadOnly = true;

            DataGridViewProgressBarCell dgvPbar = new DataGridViewProgressBarCell();
            DataGridViewColumn columnProgress = new DataGridViewColumn(dgvPbar);
            dgDeviceList.Columns.Add(columnProgress);
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_PROGRESS].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_PROGRESS); ;
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_PROGRESS].Width = DWN_PRG_PROGRESS_COL_LEN;
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_PROGRESS].ReadOnly = true;

            DataGridViewColumn columnNotes = new DataGridViewColumn(new DataGridViewTextBoxCell());
            dgDeviceList.Columns.Add(columnNotes);
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_NOTES);
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dgDeviceList.Columns[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES].ReadOnly = true;
        }

        /// <summary>
        /// AllowUserToAddRows is false, so there is no trailing new-row placeholder and the row
        /// just added is always at Count - 1.
        /// </summary>
        private void _DataGridAddRow(IP2PControllerInfo controller)
        {
            dgDeviceList.Rows.Add();
            int newlyAddedRowIdx = dgDeviceList.Rows.Count - 1;

            dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_CHK].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_CHK].ReadOnly = true;
            ((DataGridViewCheckBoxCell)dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_CHK]).ThreeState = true;
            ((DataGridViewCheckBoxCell)dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_CHK]).IndeterminateValue = 3;
            ((DataGridViewCheckBoxCell)dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_CHK]).Value = 3;

            dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_NAME].Value = controller.Name;
            dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_NAME].ReadOnly = true;

            dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS].Value = controller.MacAddress;
            dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS].ReadOnly = true;

            dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES].Value = "";
            dgDeviceList.Rows[newlyAddedRowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES].ReadOnly = true;
        }

        /// <summary>
        /// Sets every row's progress cell to the localized Waiting text, shown in blue.
        /// </summary>
        private void _SetWaitingState()
        {
            for (int DevIdx = 0; DevIdx < _controllerInfos.Count; DevIdx++)
            {
                DataGridViewProgressBarCell dgPbar = (DataGridViewProgressBarCell)dgDeviceList.Rows[DevIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_PROGRESS];
                dgPbar.StringColor = Color.Blue;
                dgPbar.Value = _rsM.GetTextFromKey(eLocalization.KEY_WAITING);
            }
        }

        /// <summary>
        /// The row is taken from _deviceIdxInExploring rather than from the controller argument, so
        /// callers that need a specific row must set that counter first, as
        /// _ShowStopStatusFromIndex does.
        /// </summary>
        private void _DataGridRowSetProgress(IP2PControllerInfo controller, ProcedureProgressState State, int ProgressValue)
        {
            int DevCtrlIdx = _deviceIdxInExploring;

            DataGridViewProgressBarCell dgPbar = (DataGridViewProgressBarCell)dgDeviceList.Rows[DevCtrlIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_PROGRESS];

            switch (State)
            {
                case ProcedureProgressState.eWaiting://Waiting
                    dgPbar.StringColor = Color.Blue;
                    dgPbar.Value = _rsM.GetTextFromKey(eLocalization.KEY_WAITING);
                    break;
                case ProcedureProgressState.Executing://show value
                    // The cell is written only if it does not already hold the same int. A status
                    // string such as Waiting is always replaced by the first numeric value, while
                    // a repeated percentage is skipped.
                    if ((!(dgPbar.Value is int)) || ((dgPbar.Value is int) && ((int)dgPbar.Value != ProgressValue)))
                        dgPbar.Value = ProgressValue;
                    break;
                case ProcedureProgressState.Completed://Finished
                    dgPbar.StringColor = Color.Green;
                    dgPbar.Value = _rsM.GetTextFromKey(eLocalization.KEY_COMPLETED);
                    break;
                case ProcedureProgressState.eStopped://Not Update
                    dgPbar.StringColor = Color.Red;
                    dgPbar.Value = _rsM.GetTextFromKey(eLocalization.KEY_STOPPED);
                    break;
                case ProcedureProgressState.eError://Error
                    dgPbar.StringColor = Color.Red;
                    dgPbar.Value = _rsM.GetTextFromKey(eLocalization.KEY_ERROR);
                    break;
                default:
                    dgPbar.StringColor = Color.Black;
                    dgPbar.Value = "";
                    break;
            }
        }

        private void _DataGridRowSetNotes(string Message, Color MessageColor)
        {
            int rowIdx = 0; 
            DataGridViewCell cell = dgDeviceList.Rows[rowIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES];
            cell.Style.ForeColor = MessageColor;
            cell.Value = Message;
        }

        /// <summary>
        /// Adds rows in the same order and with the same online test as the filtered
        /// _controllerInfos, which keeps row indexes aligned with list indexes.
        /// </summary>
        private void _PopulateDataGrid()
        {
            foreach (IP2PControllerInfo controller in _controllerInfos)
            {
                if (!(controller == null) && controller.NetworkStatus == NetworkStatus.Online)
                {
                    _DataGridAddRow(controller);
                }
            }
        }
        private void _PopulateDataGridExcludingUncheckedDevice()
        {
            this.SuspendLayout();

            dgDeviceList.Rows.Clear();

            this.ResumeLayout();
        }

        /// <summary>
        /// True once the current row has completed successfully, which stops late progress reports
        /// from overwriting the Completed text.
        /// </summary>
        private bool _IsDownloadTerminated()
        {
            return _exploreOkFlags[_deviceIdxInExploring];
        }


        private void _CloseForm()
        {
            _ReleaseAllResources();
        }

        /// <summary>
        /// Removing a freshly created delegate still detaches the handler added in
        /// _StartInfoRetrieving, because delegates compare equal when their target and method are
        /// the same.
        /// </summary>
        private void _ReleaseAllResources()
        {
            _serviceManager.ServiceCompletedEvent -= new EventHandler<ServiceEventArgs>(_serviceCompletedEvent);
        }

        private string _GetErrorDescription()
        {
            string errorMessage = "";

            return errorMessage;
        }

        private void _ShowFinalizeStatus(int DevIdx)
        {
            dgDeviceList.Rows[DevIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES].Value = _rsM.GetTextFromKey(eLocalization.KEY_COMPLETED);
        }

        private void _SetErrorNotes(int DevIdx, string errorReport)
        {
            dgDeviceList.Rows[DevIdx].Cells[(int)eKeyColumnHeader.KEY_PROGRESS_NOTES].Value = errorReport;
        }

        /// <summary>
        /// Marks every row from DevIdx to the end with the not-updated note and the Stopped state.
        /// Because _DataGridRowSetProgress reads _deviceIdxInExploring, the counter is moved to
        /// each row in turn and then restored. With 3 rows and DevIdx = 1, rows 1 and 2 are marked;
        /// with DevIdx = 3 the loop does not run.
        /// </summary>
        private void _ShowStopStatusFromIndex(int DevIdx)
        {
            int previousDeviceIdxInExploring = _deviceIdxInExploring;
            for (int deviceIdx = DevIdx; deviceIdx < _controllerInfos.Count; deviceIdx++)
            {
                _SetErrorNotes(deviceIdx, _rsM.GetTextFromKey(eLocalization.KEY_NOT_UPDATE));
                _deviceIdxInExploring = deviceIdx;
                _DataGridRowSetProgress(_controllerInfos[deviceIdx], ProcedureProgressState.eStopped, 0);
            }

            _deviceIdxInExploring = previousDeviceIdxInExploring;
        }

        /// <summary>
        /// Before Start, Stop acts as Cancel and closes the dialog with DialogResult.Cancel. After
        /// Start it asks for confirmation, aborts the current service and sets _downloadStopped,
        /// and the next completion event then ends the run. The Stop button is disabled so the
        /// abort cannot be sent twice.
        /// </summary>
        private void _AbortOperation()
        {
            
            if (_exploreStarted)
            {
                MessageBoxButtons messageBoxButtons = MessageBoxButtons.YesNo;
                MessageBoxIcon messageBoxIcon = MessageBoxIcon.Question;

                if (MessageBox.Show(_rsM.GetTextFromKey(eLocalization.KEY_STOP_QUESTION),
                                    _rsM.GetTextFromKey(eLocalization.KEY_ABORT_QUESTION), messageBoxButtons, messageBoxIcon) == DialogResult.Yes)
                {
                    _serviceManager.AbortCurrentService();
                    _downloadStopped = true;

                    btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_BTN_CANCEL);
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
        /// Completion events may arrive on a thread other than the one that created the form, so
        /// the call is marshalled to the UI thread before any control is touched.
        /// </summary>
        private void EnableCloseButton()  //CALL INSIDE a THREAD CONTEXT
        {
            if (this.InvokeRequired)
            {
                EnableCloseButtonCallback d = new EnableCloseButtonCallback(this.EnableCloseButton);
                this.Invoke(d);
            }
            else
            {
                // Restores the window close box and leaves OK as the only active button, which
                // closes the dialog with DialogResult.OK.
                JALBERIO.UI.Forms.CloseButtonUtility.Enable(this);
                btOk.Enabled   = true;
                btStop.Enabled = false;
                btOk.Focus();
            }
        }


        private void HandleOkButton(Button bt)
        {
            if (((string)bt.Tag) == eKeyBtText.KEY_PROGRESS_BT_START.ToString())
            {
                _exploreStarted = true;
                bt.ForeColor = SystemColors.ControlText;
                bt.Enabled = false;

                btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_BTN_STOP);
                // With a single controller, Stop is disabled for the whole run, so that run can
                // only end through its completion event.
                if (_numDevs == 1)
                {
                    btStop.Enabled = false;
                }

                _StartInfoRetrieving();
            }
            else
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void btOk_Click(object sender, EventArgs e)
        {
            if (sender is Button)
            {
                HandleOkButton((Button)sender);
            }

        }
        private void btAbort_Click(object sender, EventArgs e)
        {
            _AbortOperation();
        }

        /// <summary>
        /// Applies the result to the row at _deviceIdxInExploring and then advances the counter.
        /// For example, with 3 rows, if the user stops during the first request, that completion
        /// sets the counter to 1, _downloadStopped is true, and rows 1 and 2 are marked stopped
        /// before the close controls are enabled.
        /// </summary>
        private void _serviceCompletedEvent(object sender, ServiceEventArgs e)
        {
            

            if (e.OperationStatus == OperationStatus.eSuccess)
            {
                _exploreOkFlags[_deviceIdxInExploring] = true;
                IP2PControllerInfo currentController = _controllerInfos[_deviceIdxInExploring];
                _DataGridRowSetProgress(currentController, ProcedureProgressState.Completed, 0);
            }
            else
            {
                _exploreOkFlags[_deviceIdxInExploring] = false;
                // A failed row gets the localized P2P reading error in its notes and the red Error
                // text in its progress cell.
                string errorReport = _rsM.GetTextFromKey(eLocalization.KEY_P2P_READING_ERROR); 
                _SetErrorNotes(_deviceIdxInExploring, errorReport);
                _DataGridRowSetProgress(_controllerInfos[_deviceIdxInExploring], ProcedureProgressState.eError, 0);
            }

            _deviceIdxInExploring++;

            //this condition becomes true when the current process is the last,
            //or the user press the Ok or Cancel button
            if ((_numDevs == _deviceIdxInExploring) || (_downloadStopped))
            {
                _ShowStopStatusFromIndex(_deviceIdxInExploring);
                EnableCloseButton();
            }
        }

        /// <summary>
        /// Every close path passes through here, so the completion handler is always detached from
        /// the services manager when the form closes.
        /// </summary>
        private void FrmMultipleProgress_FormClosing(object sender, FormClosingEventArgs e)
        {
            _CloseForm();
        }

        /// <summary>
        /// Progress reports are applied to the row at _deviceIdxInExploring. Any exception raised
        /// while doing so is caught and discarded, so the report never reaches the services manager
        /// that sent it.
        /// </summary>
        private void _OperationServiceProgressCallBack(ServiceProgressEventArgs pbea)
        {
            try
            {
                if (!_IsDownloadTerminated())//if device info retrieving of the current device is not terminated
                {
                    _DataGridRowSetProgress(_controllerInfos[_deviceIdxInExploring], pbea.ServiceProgressState, pbea.ProgressValue);
                }

            }
            catch
            {

            }
        }

        /// <summary>
        /// Gives focus back to the Ok button once the form is first displayed.
        /// </summary>
        private void FrmDownloadAppProgress_Shown(object sender, EventArgs e)
        {
            this.btOk.Focus();
        }
    }
}
