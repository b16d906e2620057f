/*
 * Runs a WinForms dialog where the user picks the files for each device and then follows each
 * device's download in a grid. In an application download those files are an application plus
 * optional commissioning and design skin files; in a firmware download it is a single firmware
 * file. The constructor keeps only devices that support an application download operation. It then
 * adds a grid row and a three-slot file entry for each online device, stops client polling, and
 * subscribes to the client's result and progress events and to each device's status event.
 * Pressing Start sends one single-device request per row, in displayed row order. It records that
 * order in a cross table so the device counter, which each operation-result event advances, maps
 * back to a grid row. Device status events rewrite the progress and notes cells, and both closing
 * and disposal call the same release routine, which removes every handler.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Windows.Forms;

using JALBERIO.CommPro;
using JALBERIO.CommPro.Compatibility;
using JALBERIO.UI.DataGridViewCells;
using JALBERIO.UI.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Firmware;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Progress Window to show the download's situation for each device
    /// </summary>
    public class FrmDownloadAppProgress : Form
    {
        /// <summary>
        /// Lock object taken around reads and writes of _processingLastDevice in the abort code and
        /// in the device status handler.
        /// </summary>
        const string _syncLockAbort = "_syncLockAbort";

        /// <summary>
        /// Each value serves twice: as the resource key for a button caption and as the string kept
        /// in that button's Tag. The click handlers compare the Tag against these names to decide
        /// whether a press means start, OK, abort or close.
        /// </summary>
        private enum eKeyBtText
        {
            KEY_PROGRESS_BT_START,
            KEY_PROGRESS_BT_OK,
            KEY_PROGRESS_BT_ABORT,
            KEY_PROGRESS_BT_CLOSE
        }

        /// <summary>
        /// The ordinal of each value equals the grid column it names, from the name column at 0 to
        /// the notes column at 6. The cell mouse handler casts a column index to this type to pick
        /// the file dialog, so columns added in _dataGridInitialize must keep this order.
        /// </summary>
        private enum eKeyColumnHeader
        {
            KEY_PROGRESS_DEVICE_NAME,
            KEY_PROGRESS_DEVICE_ADDRESS,
            KEY_PROGRESS_BROWSE_APPLICATION,
            KEY_PROGRESS_BROWSE_COMM_SKIN,
            KEY_PROGRESS_BROWSE_DESIGN_SKIN,
            KEY_PROGRESS_PROGRESS,
            KEY_PROGRESS_NOTES
        }

        /// <summary>
        /// States the progress cell can show. The FW-prefixed values come from firmware status
        /// codes and the rest from application download status codes. NoState and NotExecuted are
        /// set by the form itself, when a start fails or when devices are marked after an abort.
        /// </summary>
        private enum eProgressState
        {
            FWDownloadRequest,
            FWDownloadOk,
            FWRestarting,
            FWProcedureNotDefined,
            FWExecutingStart,
            FWExecutingErase,
            FWExecutingDwnKrn,
            FWExecutingDwnKrnInProgress,
            FWExecutingDwnFw,
            FWExecutingDwnFwInProgress,
            FWExecutingReboot,
            FWExecutingDwnDispCal,
            FWExecutingDwnDispCalInProgress,
            FWExecutingUploadDeviceCal,
            FWExecutingDwnDeviceCal,
            FWError,
            FWKernelMissing,
            FWDispCalMissing,

            Waiting,
            Downloading,
            Restarting,
            DownloadOK,
            Stopped,
            WaitForRedial,
            DownloadStarting,
            WaitForFileSystem,
            WaitForDpyDownload,
            Error,
            NoState,
            NotExecuted
        }

        /// <summary>
        /// Value names are turned into resource keys with ToString for the progress and notes
        /// texts.
        /// </summary>
        private enum eKeyProgressState
        {
            KEY_DWN_PRG_STATE_WAITING,
            KEY_DWN_PRG_STATE_RESTARTING,
            KEY_DWN_PRG_STATE_DOWNLOAD_OK,
            KEY_DWN_PRG_STATE_STOPPED,
            KEY_DWN_PRG_STATE_FINALIZING,
            KEY_DWN_PRG_STATE_WAIT4REDIAL,
            KEY_DWN_PRG_STATE_DOWNLOAD_STARTING,
            KEY_DWN_PRG_STATE_DOWNLOAD_FILEREQ,
            KEY_DWN_PRG_STATE_WAIT4DPY_DOWNLOAD,
            KEY_DWN_PRG_STATE_ERROR,
            KEY_DWN_PRG_STATE_NOT_EXECUTED,
            KEY_DWN_PRG_STATE_ABORTED,
            KEY_DWN_PRG_STATE_ERROR_PROFILE,
            KEY_DWN_PRG_STATE_NO_PROFILE,
            KEY_DWN_PRG_STATE_PROFILE_MISMATCH,
            KEY_DWN_PRG_STATE_ERROR_AFTER_DWN,
            KEY_DWN_PRG_STATE_ERROR_UPDATEID
        }

        /// <summary>
        /// Keys for the texts of failed download status codes, chosen by GetErrorDescription and
        /// GetFwErrorDescription.
        /// </summary>
        private enum eKeyDownloadingErrors
        {
            KEY_DWN_PRG_ERRS_NACK,
            KEY_DWN_PRG_ERRS_NOREPLY,
            KEY_DWN_PRG_ERRS_REQUEST_FAIL,
            KEY_DWN_PRG_ERRS_COMPLETE_FAIL, 
            KEY_DWN_PRG_ERRS_REC_SEQ_FAIL,
            KEY_DWN_PRG_ERRS_FS_TOO_BIG,
            KEY_DWN_PRG_ERRS_NOT_HANDLED
        }

        /// <summary>
        /// Keys for the message box text shown when starting a download throws a check-failure
        /// exception.
        /// </summary>
        private enum eKeyErrMsg
        {
            KEY_DWN_PRG_ERR_DEV_FAMILYID,
            KEY_DWN_PRG_ERR_DEV_CUSTOMERID,
            KEY_DWN_PRG_ERR_FAMILYID,
            KEY_DWN_PRG_ERR_CUSTOMERID,
            KEY_DWN_PRG_ERR_APP_ERROR,
            KEY_DWN_PRG_ERR_APD_VERSION,
            KEY_DWN_PRG_ERR_IO
        }
        
        /// <summary>
        /// Sets how strict _canDownloadStart is. wholeCompatibility needs every online device to
        /// hold a compatible file, while atLeastOneCompatible needs just one such device.
        /// </summary>
        private enum eStartRequirement
        {
            wholeCompatibility,
            atLeastOneCompatible
        }

        /// <summary>
        /// Base column widths in pixels. When the skin columns are hidden, the file column takes
        /// the application and design skin widths together, and the progress column adds a third of
        /// the commissioning skin width.
        /// </summary>
        int DWN_PRG_DEVICE_NAME_COL_LEN         = 100;
        int DWN_PRG_DEVICE_ADDRESS_COL_LEN      = 75;
        int DWN_PRG_PROGRESS_COL_LEN            = 160;
        int DWN_PRG_APPLICATION_COL_LEN         = 145;
        int DWN_PRG_COMM_SKIN_COL_LEN           = 145;
        int DWN_PRG_DESIGN_SKIN_COL_LEN         = 145;

        /// <summary>
        /// Resource keys for the compatibility text written into the notes cell after an
        /// application file is picked; _appCompatibleStateToString chooses among them.
        /// </summary>
        string APP_COMP_DISABLED                = "APP_COMPATIBILITY_DISABLED";
        string APP_COMP_UNKNOWN                 = "APP_COMPATIBILITY_UNKNOWN";
        string APP_COMP_COMPATIBLE              = "APP_COMPATIBILITY_COMPATIBLE";
        string APP_COMP_INCOMPATIBLE_FIRMWARE   = "APP_COMPATIBILITY_INCOMPATIBLE_FIRMWARE";
        string APP_COMP_DEVICE_MISSMATCH        = "APP_COMPATIBILITY_DEVICE_MISSMATCH";
        string APP_COMP_CUSTOMER_MISSMATCH      = "APP_COMPATIBILITY_CUSTOMER_MISSMATCH";
        string APP_COMP_APPLICATION_ERROR       = "APP_COMPATIBILITY_APPLICATION_ERROR";
        string APP_COMP_DEVICE_ERROR            = "APP_COMPATIBILITY_DEVICE_ERROR";


        /// <summary>
        /// Keyed by the N2Address of each online device. Each value is a three-slot array: slot 0
        /// holds the application or firmware file, and slots 1 and 2 hold the commissioning and
        /// design skin files, each with a compatibility state. Offline devices have no entry.
        /// </summary>
        Dictionary<string, FileInfo[]>           _filesToDownload;
        /// <summary>
        /// Filled when the download starts. Entry k is the grid row index of the k-th device sent
        /// to the client, so a position counted from result events (_deviceIdxInDownloading) maps
        /// to a row through _getDeviceByIndex.
        /// </summary>
        List<int>                                _rowDeviceCrossTable;
        /// <summary>
        /// Devices that passed the operation and IOM filter. Offline ones stay here without a grid
        /// row, while devices removed from the grid by the user or at start are taken out.
        /// </summary>
        List<IN2Device>                          _devices;
        /// <summary>
        /// Selects between the firmware and application flows throughout the form: column set,
        /// dialog filters, start routine, abort behaviour and progress state mapping.
        /// </summary>
        bool                                     _isFirmwareDownload;     
        /// <summary>
        /// Set when Start is confirmed. From then on, _getDeviceByIndex reads rows through the
        /// cross table, the button Tags switch to OK/Abort, and file buttons, context menus and
        /// sorting are turned off.
        /// </summary>
        bool                                     _bDownloadStarted;
        /// <summary>
        /// Becomes true when a status arrives for the device in the last grid row, or when an abort
        /// is requested. _isDownloadTerminated treats it as the end of the run, and a single-device
        /// firmware abort is refused once it is set.
        /// </summary>
        bool                                     _processingLastDevice;

        //This array is used to evaluate the DownloadOk events and determine if at least one download 
        //was successful in order to match all events ( AbortOperations and Downloading) and close the form
        bool[]                                   _DownloadOkFlags;

        //This variable stores the index of the device being downloaded in a stream of download end events. This variable
        //is updated in the Disk Download OK event processing
        int                                      _deviceIdxInDownloading;

        /// <summary>
        /// Client that sends the downloads and reports results. The form stops its polling and
        /// keeps its result and progress events subscribed until resources are released.
        /// </summary>
        IN2Client                                _client;
        /// <summary>
        /// Log sink for device messages; set to null when resources are released.
        /// </summary>
        LogThisMessageCallback                   _LogThisMessage;
        /// <summary>
        /// Resource manager passed in by the caller; every caption, header and status text is
        /// looked up in it.
        /// </summary>
        ResourceManager                          _rsM;
        /// <summary>
        /// Context menu attached to each row in application mode. Its clicks return through
        /// _dwnldAppsCntxtMnuItemClick.
        /// </summary>
        DownloadApplicationsContextMenu          _cntxtMenu;
        /// <summary>
        /// When false, _filterNotDownlodableDevice drops devices whose family ID marks them as IOM
        /// devices.
        /// </summary>
        bool                                     _manageIomDevice;

        private System.ComponentModel.IContainer components;
        private DevComponents.DotNetBar.PanelEx panelEx1;
        private System.Windows.Forms.Button btAbort;
        private System.Windows.Forms.Button btOk;
        private System.Windows.Forms.Button btFinalize;
        /// <summary>
        /// Grid with one row per online device. Column 1 holds the address text that every row and
        /// device lookup in this form matches on.
        /// </summary>
        private System.Windows.Forms.DataGridView dgDeviceList;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.PictureBox pictureBox1;

        /// <summary>
        /// Constructor
        /// </summary>
        public FrmDownloadAppProgress(List<IN2Device> selDevs, LogThisMessageCallback LogThisMessage, ResourceManager rsm, ref IN2Client n2client, bool isFirmwareDownload, bool manageIomDevice)
        {
            // Must exist before _init, because _populateDataGrid adds one entry per online device.
            _filesToDownload = new Dictionary<string, FileInfo[]>();
            _isFirmwareDownload = isFirmwareDownload;
            _manageIomDevice = manageIomDevice;
            _LogThisMessage = LogThisMessage;
            // _init reads _isFirmwareDownload and _manageIomDevice, so both are stored before the
            // call.
            _init(selDevs, rsm, ref n2client);
        }

        /// <summary>
        /// Return the list of the downloaded device
        /// </summary>
        public List<IN2Device> DownloadedDevices
        {
            // Returns the live list. Devices removed by the user or dropped as incompatible at
            // start are no longer in it; devices that were offline still are.
            get { return _devices; }
        }
        

        /// <summary>
        /// Release resources constistency
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The client's events are released also when the form ends without its closing path
            // (a firmware download whose connection is lost), so event unsubscription may run twice.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
                _releaseAllResources();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Form initialization 
        /// </summary>
        private void _init(List<IN2Device> selDevs, ResourceManager rsm, ref IN2Client n2client)
        {
            // Controls must exist before any property below, or the grid setup, touches them.
            InitializeComponent();

            _rsM = rsm;
            _client = n2client;
            MinimizeBox = false;
            MaximizeBox = true;
            ControlBox = true;

            if (_isFirmwareDownload)
                Text = Utils.GetTextFromKey(_rsM, "KEY_DWNFRMSTATUS_HEADER_FW");
            else
                Text = Utils.GetTextFromKey(_rsM, "KEY_DWNFRMSTATUS_HEADER_APP");

            // Filtering runs before the flags array and the grid are set up, since the array is
            // sized from _devices.Count.
            _filterNotDownlodableDevice(selDevs);

            _deviceIdxInDownloading = 0;
            _bDownloadStarted = false;
            // One success flag per entry of _devices, including offline devices that get no row.
            // _removeDevice rebuilds the array whenever a device is dropped.
            _DownloadOkFlags = new bool[_devices.Count];
            for (int i = 0; i < _DownloadOkFlags.Length; i++)
                _DownloadOkFlags[i] = false;

            // Columns are created before _populateDataGrid adds rows, because row setup writes
            // cells 0 through 6 by index.
            _dataGridInitialize();
            // Device and watch polling are stopped for the life of the form; nothing in this form
            // starts them again.
            _client.StopDevicesPolling(); //bug 3751 & 4286
            _client.StopWatchPolling();

            // These subscriptions are undone in _releaseAllResources. Any new subscription here
            // needs a matching removal there.
            _client.OperationResultEvent += new OperationResultHandler(_client_OperationResultEvent);
            _client.ProgressBarUpdateEvent += new ProgressBarHandler(_client_ProgressBarUpdateEvent);

            // The button starts as Start, green and disabled. It becomes enabled when a change in
            // the file column makes dgDeviceList_CellValueChanged call _configureUIButtons with
            // true.
            btOk.Text = Utils.GetTextFromKey(_rsM, eKeyBtText.KEY_PROGRESS_BT_START.ToString());
            btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_START.ToString();
            btOk.ForeColor = Color.Green;
            // The OK button's Click is wired here, not in InitializeComponent as the abort
            // button's is.
            btOk.Click += new System.EventHandler(btOk_Click);
            btOk.Enabled = false;

            // Before the run the abort button acts as Close. _configureUIButtons switches it to
            // Abort once the download starts.
            btAbort.Text = Utils.GetTextFromKey(_rsM, eKeyBtText.KEY_PROGRESS_BT_CLOSE.ToString());
            btAbort.Tag = eKeyBtText.KEY_PROGRESS_BT_CLOSE.ToString();
            btAbort.Enabled = true;

            // Rows are added last, after the columns, buttons and client handlers exist.
            _populateDataGrid();
        }

        /// <summary>
        /// Builds _devices from the selection. It keeps each device that lists FTP or standard
        /// application download; IOM devices are kept only when _manageIomDevice is set.
        /// </summary>
        private void _filterNotDownlodableDevice(List<IN2Device> selDevs)
        {
            _devices = new List<IN2Device>();
            foreach (var dev in selDevs)
            {
                if (dev.SupportedOperations.Contains(eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION) ||
                    dev.SupportedOperations.Contains(eKeyDeviceOperation.KEY_STD_DOWNLOAD_APPLICATION))
                {
                    // Every device passing the operation check is cast to IFxDevice to read its
                    // family ID; a device not implementing it throws InvalidCastException here.
                    if (!Utils.IsIOMDevice(((IFxDevice)dev).FamilyID) || _manageIomDevice)
                        _devices.Add(dev);
                }
            }
        }

        /// <summary>
        /// Close window handler
        /// </summary>
        private void _closeForm()
        {
            // Only releases handlers. The window itself closes through the Close call that raised
            // FormClosing.
            _releaseAllResources();
        }

        /// <summary>
        /// Removes every handler the form added: the two client events, the two grid events, and
        /// the status event of each device still in _devices. Devices removed earlier were already
        /// unsubscribed by _removeDevice.
        /// </summary>
        private void _releaseAllResources()
        {
            //Here all the resources used are released
            _LogThisMessage = null;
            // A new delegate for the same instance method compares equal to the one added, so -=
            // removes the earlier subscription. Removing one that is no longer attached does
            // nothing.
            _client.OperationResultEvent -= new OperationResultHandler(_client_OperationResultEvent);
            _client.ProgressBarUpdateEvent -= new ProgressBarHandler(_client_ProgressBarUpdateEvent);
            dgDeviceList.CellMouseDown -= new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgDeviceList_CellMouseDown);
            dgDeviceList.CellValueChanged -= new DataGridViewCellEventHandler(this.dgDeviceList_CellValueChanged);
            foreach (var dev in _devices)
                dev.OperationStatusChangedEvent -= new OperationStatusHandler(dev_OperationStatusChangedEvent);
        }

        /// <summary>
        /// Abort button handler
        /// </summary>
        private void _btAbortThread()
        {
            // Defaults to No, so nothing is aborted unless a confirmation returns Yes.
            DialogResult result = DialogResult.No;
            var processingLastDevice = false;
            // Copied under the lock so every check below uses one value.
            lock (_syncLockAbort)
            {
                processingLastDevice = _processingLastDevice;
            }
            // Before the start the abort button is captioned Close and btAbort_Click does not
            // route here, so nothing happens when this is false.
            if (_bDownloadStarted)
            {
                if (_devices.Count == 1)
                {
                    string msg = String.Empty;
                    // A single-device firmware download whose last-row status has already arrived
                    // cannot be aborted. The user is warned, the button is disabled and no abort
                    // is sent.
                    if (_isFirmwareDownload && processingLastDevice)
                    {
                        msg = _rsM.GetString("KEY_DWNFRMSTATUS_CONFABORT_FW_TEXT");
                        MessageBox.Show(msg, _rsM.GetString("KEY_DWNFRMSTATUS_CANTABORT_CAPTION"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        _setAbortEnabled(false);
                        return;
                    }
                    else
                        msg = _rsM.GetString("KEY_DWNFRMSTATUS_CONFABORT_CAPTION");

                    // A single-device application download, or a firmware download before its
                    // last-row status, is confirmed and then aborted right away.
                    result = MessageBox.Show(msg, _rsM.GetString("KEY_DWNFRMSTATUS_ABORT_CAPTION"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                    if (result == DialogResult.Yes)
                        _abortOperation(true);
                }
                else
                {
                    // With several devices the abort button is disabled after confirmation. For
                    // firmware rightAway is false, but _abortOperation finalizes firmware
                    // downloads without reading that flag.
                    string msg = String.Empty;
                    if (_isFirmwareDownload)
                        msg = _rsM.GetString("KEY_DWNFRMSTATUS_CONFABORT_FW_TEXT");
                    else
                        msg = _rsM.GetString("KEY_DWNFRMSTATUS_CONFABORT_APP_TEXT");

                    result = MessageBox.Show(msg, _rsM.GetString("KEY_DWNFRMSTATUS_ABORT_CAPTION"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                    if (result == DialogResult.Yes)
                    {
                        _setAbortEnabled(false);
                        _abortOperation(!_isFirmwareDownload);
                    }
                }
            }
        }

        /// <summary>
        /// Callable from any thread. Off the UI thread it re-enters itself through Invoke, which
        /// waits until the UI thread has set the button.
        /// </summary>
        private void _setAbortEnabled(bool Enabled)
        {
            if (btAbort.InvokeRequired)
            {
                SetEnabledCallback d = new SetEnabledCallback(_setAbortEnabled);
                this.Invoke(d, new object[] { Enabled });
            }
            else
                btAbort.Enabled = Enabled;
        }

        /// <summary>
        /// Marks each device from position startIndx to the end of _devices as not executed, with a
        /// red Stopped note and icon. Positions are resolved by _getDeviceByIndex, so after the
        /// start they go through the cross table; a start index at or past the count marks nothing.
        /// </summary>
        private void _showStopStatusFromIndex(int startIndx)
        {
            IN2Device dev = null;
            for (int i = startIndx; i < _devices.Count; i++)
            {
                dev = _getDeviceByIndex(i);
                _dataGridRowSetProgress(dev, eProgressState.NotExecuted, 0);
                _dataGridRowSetNotes(dev, Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_STOPPED.ToString()), JALBERIO.FXCommProN2.UI.Properties.Resources.AppNotCompatible, Color.Red);
            }
        }

        /// <summary>
        /// Method that sends AbortOperations message to all downloading devices via the client
        /// </summary>
        /// <param name="rightAway">If is true sends AbortOperations message.Else waits until it can send (in download firmwware).</param>
        private void _abortOperation(bool rightAway)
        {
            // Setting the flag makes _isDownloadTerminated return true, so the next result event
            // enables OK, and a later abort press on a single firmware download is refused.
            lock (_syncLockAbort)
            {
                _processingLastDevice = true;
            }
            // Firmware downloads are only finalized. Application downloads are aborted first when
            // rightAway is set, then finalized.
            if (_isFirmwareDownload)
                _client.FinalizeOperations(ProcedureType.FirmwareDownload);
            else
            {
                if (rightAway)
                    _client.AbortOperations(ProcedureType.ApplicationDownload);
                _client.FinalizeOperations(ProcedureType.ApplicationDownload);
            }
            // Firmware only: devices after the one currently running are shown as not executed.
            // Example: rows 0, 1 and 2 sent in that order with the counter at 1 finds the device
            // in row 1, and marks from position 2 onward.
            if (_deviceIdxInDownloading < _devices.Count && _isFirmwareDownload)
            {
                IN2Device dev = null;
                dev = _getDeviceByIndex(_deviceIdxInDownloading);
                _showStopStatusFromIndex(_getRowIndexByDeviceAddress(dev.N2Address) + 1);
            }
        }

        /// <summary>
        /// canDownloadStart only matters before the start. Once started, Abort is enabled and OK is
        /// shown disabled in normal colour until a result event ends the run. Before the start, a
        /// true argument only enables and focuses OK and leaves the abort button unchanged.
        /// </summary>
        private void _configureUIButtons(bool canDownloadStart)
        {
            if (_bDownloadStarted)
            {
                btAbort.Text = Utils.GetTextFromKey(_rsM, eKeyBtText.KEY_PROGRESS_BT_ABORT.ToString());
                btAbort.Tag  = eKeyBtText.KEY_PROGRESS_BT_ABORT.ToString();
                btAbort.Enabled = true;

                btOk.Text = Utils.GetTextFromKey(_rsM, eKeyBtText.KEY_PROGRESS_BT_OK.ToString());
                btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_OK.ToString();
                btOk.ForeColor = SystemColors.ControlText;
                btOk.Enabled = false; //before download ends, Ok can't be pressed
            }
            else
            {
                if (!canDownloadStart)
                {
                    btOk.Enabled = false;
                    btAbort.Enabled = true;
                    btAbort.Text = Utils.GetTextFromKey(_rsM, eKeyBtText.KEY_PROGRESS_BT_CLOSE.ToString());
                    btAbort.Tag = eKeyBtText.KEY_PROGRESS_BT_CLOSE.ToString();
                }
                else
                {
                    btOk.Enabled = true;
                    btOk.Select();
                    btOk.Focus();
                }
            }
        }

        #region DataGrid methods

        /// <summary>
        /// Initialize data grid
        /// </summary>
        private void _dataGridInitialize()
        {
            // Computed once. If any device supports FTP, the skin columns are shown for every row,
            // and _dataGridAddRow hides the skin buttons on rows of devices without FTP.
            bool ftpDwnldSupport = _ftpDownloadSupported();
            _cntxtMenu = new DownloadApplicationsContextMenu(_rsM, new DwnldAppsItemClickCallBack(_dwnldAppsCntxtMnuItemClick));
            dgDeviceList.RowHeadersVisible = false;
            // The grid is writable overall, but every column and cell is set read-only; files are
            // chosen through the cell buttons in dgDeviceList_CellMouseDown.
            dgDeviceList.ReadOnly = false;
            dgDeviceList.EnableHeadersVisualStyles = true;
            dgDeviceList.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dgDeviceList.AllowUserToAddRows = false;
            dgDeviceList.AllowUserToResizeRows = false;
            dgDeviceList.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgDeviceList_CellMouseDown);
            dgDeviceList.CellValueChanged += new DataGridViewCellEventHandler(this.dgDeviceList_CellValueChanged);

            // name device column
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[0].HeaderText = Utils.GetTextFromKey(_rsM, eKeyColumnHeader.KEY_PROGRESS_DEVICE_NAME.ToString());
            dgDeviceList.Columns[0].Width = DWN_PRG_DEVICE_NAME_COL_LEN;
            // With programmatic sorting, header clicks are handled in dgDeviceList_CellMouseDown,
            // which calls _sortColumns with a RowComparer.
            dgDeviceList.Columns[0].SortMode = DataGridViewColumnSortMode.Programmatic;
            dgDeviceList.Columns[0].HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.None;
            dgDeviceList.Columns[0].ReadOnly = true;

            // address device column
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[1].HeaderText = Utils.GetTextFromKey(_rsM, eKeyColumnHeader.KEY_PROGRESS_DEVICE_ADDRESS.ToString());
            dgDeviceList.Columns[1].Width = DWN_PRG_DEVICE_ADDRESS_COL_LEN;
            dgDeviceList.Columns[1].SortMode = DataGridViewColumnSortMode.Programmatic;
            // Descending is the glyph _populateDataGrid passes to the comparer for the initial
            // sort, which puts lower addresses first (see RowComparer.Compare).
            dgDeviceList.Columns[1].HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.Descending;
            dgDeviceList.Columns[1].ReadOnly = true;

            // Application ( FW in firmware download ) file selection
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewFileSelectionCell()));
            if (!_isFirmwareDownload)
                dgDeviceList.Columns[2].HeaderText = Utils.GetTextFromKey(_rsM, eKeyColumnHeader.KEY_PROGRESS_BROWSE_APPLICATION.ToString());
            else
                dgDeviceList.Columns[2].HeaderText = Utils.GetTextFromKey(_rsM, "KEY_PROGRESS_BROWSE_FIRMWARE");
            // Example: with no FTP device, or in firmware mode, this column is 145 + 145 = 290
            // pixels wide and the two skin columns below are hidden.
            if (!ftpDwnldSupport || _isFirmwareDownload)
                dgDeviceList.Columns[2].Width = DWN_PRG_APPLICATION_COL_LEN + DWN_PRG_DESIGN_SKIN_COL_LEN;
            else
                dgDeviceList.Columns[2].Width = DWN_PRG_APPLICATION_COL_LEN;
            dgDeviceList.Columns[2].ReadOnly = true;

            // commissioning skin file selection
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewFileSelectionCell()));
            dgDeviceList.Columns[3].HeaderText = Utils.GetTextFromKey(_rsM, eKeyColumnHeader.KEY_PROGRESS_BROWSE_COMM_SKIN.ToString());
            dgDeviceList.Columns[3].Width = DWN_PRG_COMM_SKIN_COL_LEN;
            dgDeviceList.Columns[3].ReadOnly = true;
            // The skin columns exist in every mode so that cell indices stay fixed; they are only
            // hidden.
            dgDeviceList.Columns[3].Visible = ftpDwnldSupport && !_isFirmwareDownload;

            // design skin file selection
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewFileSelectionCell()));
            dgDeviceList.Columns[4].HeaderText = Utils.GetTextFromKey(_rsM, eKeyColumnHeader.KEY_PROGRESS_BROWSE_DESIGN_SKIN.ToString());
            dgDeviceList.Columns[4].Width = DWN_PRG_DESIGN_SKIN_COL_LEN;
            dgDeviceList.Columns[4].ReadOnly = true;
            dgDeviceList.Columns[4].Visible = ftpDwnldSupport && !_isFirmwareDownload;

            // progress bar column
            var cellStyleProgressBar = new DataGridViewProgressBarCell();
            System.Windows.Forms.DataGridViewColumn column = new System.Windows.Forms.DataGridViewColumn(cellStyleProgressBar);
            dgDeviceList.Columns.Add(column);
            dgDeviceList.Columns[5].HeaderText = Utils.GetTextFromKey(_rsM, eKeyColumnHeader.KEY_PROGRESS_PROGRESS.ToString());
            // Example: when skins are hidden the progress column is 160 + 145 / 3 = 160 + 48 = 208
            // pixels, the integer division dropping the remainder.
            if (!ftpDwnldSupport || _isFirmwareDownload)
                dgDeviceList.Columns[5].Width = DWN_PRG_PROGRESS_COL_LEN + (DWN_PRG_COMM_SKIN_COL_LEN / 3);
            else
                dgDeviceList.Columns[5].Width = DWN_PRG_PROGRESS_COL_LEN;
            dgDeviceList.Columns[5].ReadOnly = true;
            
            // notes column
            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewImageTextBoxCell()));
            dgDeviceList.Columns[6].HeaderText = Utils.GetTextFromKey(_rsM, eKeyColumnHeader.KEY_PROGRESS_NOTES.ToString());
            // Notes takes whatever width is left over, so it grows and shrinks with the window.
            dgDeviceList.Columns[6].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dgDeviceList.Columns[6].ReadOnly = true;
        }

        /// <summary>
        /// Adds a row to the grid
        /// </summary>
        /// <param name="device">IN2Device. Specifies the values to be added. </param>
        private void _dataGridAddRow(IN2Device device)
        {
            // Appends the row and addresses it by the last index. Sorting later reorders rows, so
            // the rest of the form finds a device's row by address, never by insertion order.
            dgDeviceList.Rows.Add();
            int rowIndex = dgDeviceList.Rows.Count - 1;
            bool ftpSupport = device.SupportedOperations.Contains(eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION);

            // Only application rows get the context menu; firmware rows have none.
            if (!_isFirmwareDownload)
                dgDeviceList.Rows[rowIndex].ContextMenuStrip = _cntxtMenu;

            dgDeviceList.Rows[rowIndex].Cells[0].Value = device.Name;
            dgDeviceList.Rows[rowIndex].Cells[0].ReadOnly = true;
            dgDeviceList.Rows[rowIndex].Cells[0].Style.SelectionBackColor = System.Drawing.Color.LightBlue;

            dgDeviceList.Rows[rowIndex].Cells[1].Value = device.N2Address;
            dgDeviceList.Rows[rowIndex].Cells[1].Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dgDeviceList.Rows[rowIndex].Cells[1].ReadOnly = true;
            dgDeviceList.Rows[rowIndex].Cells[1].Style.SelectionBackColor = System.Drawing.Color.LightBlue;

            dgDeviceList.Rows[rowIndex].Cells[2].ReadOnly = true; 
            dgDeviceList.Rows[rowIndex].Cells[2].Style.SelectionBackColor = System.Drawing.Color.LightBlue;

            dgDeviceList.Rows[rowIndex].Cells[3].ReadOnly = true;
            dgDeviceList.Rows[rowIndex].Cells[3].Style.SelectionBackColor = System.Drawing.Color.LightBlue;
            // Devices without FTP support get no skin buttons, so their skin slots are never
            // filled.
            if (!ftpSupport)
                ((DataGridViewFileSelectionCell)dgDeviceList.Rows[rowIndex].Cells[3]).ButtonVisible = false;

            dgDeviceList.Rows[rowIndex].Cells[4].ReadOnly = true;
            dgDeviceList.Rows[rowIndex].Cells[4].Style.SelectionBackColor = System.Drawing.Color.LightBlue;
            if (!ftpSupport)
                ((DataGridViewFileSelectionCell)dgDeviceList.Rows[rowIndex].Cells[4]).ButtonVisible = false;

            dgDeviceList.Rows[rowIndex].Cells[5].Style.SelectionBackColor = System.Drawing.Color.LightBlue;

            // Notes starts as an empty string rather than null.
            dgDeviceList.Rows[rowIndex].Cells[6].Value = "";
            dgDeviceList.Rows[rowIndex].Cells[6].ReadOnly = true;
            dgDeviceList.Rows[rowIndex].Cells[6].Style.SelectionBackColor = System.Drawing.Color.LightBlue;
        }

        /// <summary>
        /// Set the progress attributes of a row on grid  
        /// </summary>
        /// <param name="Device">IN2Device. Specifies the device respective of the row progress to set. </param>
        /// <param name="State">eProgressState. Specifies which state to show on the device row progress. </param>
        /// <param name="ProgressValue">int. Specifies the value of the progress. </param>
        private void _dataGridRowSetProgress(IN2Device Device, eProgressState State, int ProgressValue)
        {
            // The device must have a grid row. For an unknown address the index is -1 and the Rows
            // indexer throws.
            int rowIndex = _getRowIndexByDeviceAddress(Device.N2Address);
            // Logging is on by default and turned off for frequent or transient states. Only
            // states that leave a non-empty string in the cell are logged.
            bool LogInfo = true;
            DataGridViewProgressBarCell cell;
            cell = (DataGridViewProgressBarCell)dgDeviceList.Rows[rowIndex].Cells[5];

            switch (State)
            {
                case eProgressState.FWKernelMissing:
                {
                     cell.StringColor = Color.Red;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwErrorDwnKrn.ToString());
                    break;
                }
                case eProgressState.FWDispCalMissing:
                {
                     cell.StringColor = Color.Red;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwErrorUlDoCal.ToString());
                    break;
                }
                case eProgressState.FWDownloadRequest:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwDwnok.ToString());
                    break;
                }
                case eProgressState.FWDownloadOk:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwDwnFinished.ToString());
                    break;
                }
                case eProgressState.FWError:
                {
                     cell.StringColor = Color.Red;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwDwnError.ToString());
                    break;
                }
                case eProgressState.FWExecutingDwnFw:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwDwnKernel.ToString());
                    break;
                }

                // In-progress states write the raw integer, and only when the cell does not
                // already hold that same integer; the text colour of the previous state is kept.
                // Example: a cell holding 40 stays as is for 40, while a cell holding text is
                // replaced by 40.
                case eProgressState.FWExecutingDwnFwInProgress:
                {
                    if (!((cell.Value is int)) ||
                        ((cell.Value is int) && (int)cell.Value != ProgressValue))
                            cell.Value = ProgressValue;
                    LogInfo = false;
                }
                break;
                case eProgressState.FWExecutingDwnDispCal:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwDwnDisplayCal.ToString());
                }
                break;
                case eProgressState.FWExecutingDwnDispCalInProgress:
                {
                    if (!((cell.Value is int)) ||
                        ((cell.Value is int) && (int)cell.Value != ProgressValue))
                            cell.Value = ProgressValue;
                    LogInfo = false;
                }
                break;

                case eProgressState.FWExecutingDwnKrn:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwErase524K.ToString());
                }
                break;
                case eProgressState.FWExecutingDwnKrnInProgress:
                {
                    if (!((cell.Value is int)) ||
                        ((cell.Value is int) && (int)cell.Value != ProgressValue))
                            cell.Value = ProgressValue;
                    LogInfo = false;
                }
                break;

                case eProgressState.FWExecutingErase:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwEraseSpecial.ToString());
                }
                break;
                case eProgressState.FWExecutingReboot:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwReboot.ToString());
                }
                break;
                case eProgressState.FWExecutingStart:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwStart.ToString());
                }
                break;
                case eProgressState.FWProcedureNotDefined:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwNone.ToString());
                }
                break;
                case eProgressState.FWRestarting:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwDwnRestart.ToString());
                }
                break;

                case eProgressState.FWExecutingUploadDeviceCal:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwBackupDevCal.ToString());
                }
                break;
                case eProgressState.FWExecutingDwnDeviceCal:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetGenericConstFromResx(_rsM, eFxFwDwnProgressStateResx.fwDwnDevCal.ToString());
                }
                break;

                case eProgressState.Waiting:
                {
                     cell.StringColor = Color.Blue;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_WAITING.ToString());
                     LogInfo = false;
                }
                break;
                case eProgressState.Downloading:
                {
                    if (!((cell.Value is int)) || 
                        ((cell.Value is int) && (int)cell.Value != ProgressValue))
                            cell.Value = ProgressValue;
                    LogInfo = false;
                }
                break;
                case eProgressState.Restarting:
                {
                    // Restarting also blanks the notes cell.
                    dgDeviceList.Rows[rowIndex].Cells[6].Value = "";
                     cell.StringColor = Color.Black;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_RESTARTING.ToString());
                    LogInfo = false;
                }
                break;
                case eProgressState.DownloadOK:
                {
                     cell.StringColor = Color.Green;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_DOWNLOAD_OK.ToString());
                }
                break;
                case eProgressState.Stopped:
                {
                     cell.StringColor = Color.Red;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_ABORTED.ToString());
                     // Stopped also writes a red Stopped note with the not-compatible icon;
                     // _dataGridRowSetNotes finds the row again by address.
                     _dataGridRowSetNotes(Device, Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_STOPPED.ToString()), JALBERIO.FXCommProN2.UI.Properties.Resources.AppNotCompatible, Color.Red); 
                }
                break;
                case eProgressState.Error:
                {
                     cell.StringColor = Color.Red;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_ERROR.ToString());
                    LogInfo = false;
                }
                break;
                case eProgressState.NotExecuted:
                {
                     cell.StringColor = Color.Red;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_NOT_EXECUTED.ToString());
                    LogInfo = false;
                }
                break;
                case eProgressState.WaitForRedial:
                {
                     cell.StringColor = Color.Black;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_WAIT4REDIAL.ToString());
                    LogInfo = false;
                }
                break;
                case eProgressState.DownloadStarting:
                {
                     cell.StringColor = Color.Black;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_DOWNLOAD_STARTING.ToString());
                }
                break;
                case eProgressState.WaitForFileSystem:
                {
                     cell.StringColor = Color.Black;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_DOWNLOAD_FILEREQ.ToString());
                    LogInfo = false;
                }
                break;
                case eProgressState.WaitForDpyDownload:
                {
                     cell.StringColor = Color.Black;
                     cell.Value = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_WAIT4DPY_DOWNLOAD.ToString());
                    LogInfo = false;
                }
                break;
                // NoState is the only value without its own case. It blanks the cell, which is how
                // a failed start clears every row's progress.
                default :
                {
                     cell.StringColor = Color.Black;
                    cell.Value = "";
                    LogInfo = false;
                }
                break;
            }

            // log some important info.
            if ((LogInfo) && !string.IsNullOrEmpty((cell.Value as string)))
                _LogThisMessage(Device.Name + " " + (cell.Value as string));
        }

        /// <summary>
        /// Set the notes value of a row on grid  
        /// </summary>
        /// <param name="Device">IN2Device. Specifies the device respective of the row notes to set. </param>
        /// <param name="Message">string. Specifies the value of the note. </param>
        /// <param name="icon">System.Drawing.Icon. Specifies the value of the icon. </param>
        private void _dataGridRowSetNotes(IN2Device Device, string Message, System.Drawing.Icon icon, System.Drawing.Color MessageColor)
        {
            // Same precondition as _dataGridRowSetProgress: the device must have a grid row.
            int rowIndex = _getRowIndexByDeviceAddress(Device.N2Address);
            var cell = dgDeviceList.Rows[rowIndex].Cells[6] as DataGridViewImageTextBoxCell;

            cell.Style.ForeColor = MessageColor;
            cell.Style.SelectionForeColor = MessageColor;
            cell.Value = Message;
            // With a null icon the cell keeps any image it already shows; only _clearNotes and
            // _clearFiles reset it.
            if (icon != null)
                cell.SetImage(icon);
        }

        /// <summary>
        /// Text-only overload. It leaves the current image in place.
        /// </summary>
        private void _dataGridRowSetNotes(IN2Device Device, string Message, Color MessageColor)
        {
            _dataGridRowSetNotes(Device, Message, null, MessageColor);
        }

        /// <summary>
        /// Add all row to the grid
        /// </summary>
        private void _populateDataGrid()
        {
            // The loop variable's type casts each device to IFxDevice.
            foreach (IFxDevice dev in _devices)
            {
                // Offline devices get no row, no file entry and no status subscription, but stay
                // in _devices.
                if (dev != null && dev.NetworkStatus == NetworkStatus.Online) //can't dwn an offline device
                {
                    _dataGridAddRow(dev);
                    // Add throws ArgumentException if two online devices share an N2Address, since
                    // the dictionary is keyed by it.
                    _filesToDownload.Add(dev.N2Address, new FileInfo[3]);
                    dev.OperationStatusChangedEvent += new OperationStatusHandler(dev_OperationStatusChangedEvent);
                }
            }

            // sorting
            dgDeviceList.Sort(new RowComparer(RowComparer.SortMode.Address, dgDeviceList.Columns[1].HeaderCell.SortGlyphDirection, _devices));
        }

        /// <summary>
        /// In application mode, a click inside an existing multi-row selection keeps it, so one
        /// file can go to several rows; a click outside it selects only that row. In firmware mode
        /// every row is selected, so the chosen firmware goes to every device.
        /// </summary>
        private void _calculatedSelectedRows(DataGridViewRow row, bool isFwDwnlds)
        {
            if (!isFwDwnlds)
            {
                if (!dgDeviceList.SelectedRows.Contains(row))
                {
                    dgDeviceList.ClearSelection();
                    row.Selected = true;
                }
            }
            else
            {
                foreach (DataGridViewRow rw in dgDeviceList.Rows)
                    rw.Selected = true;
            }
        }

        /// <summary>
        /// Sets the selection back colour of every cell in every row, not only selected ones. Light
        /// blue shows the selection while picking files, and Window hides it.
        /// </summary>
        private void _changeSelectedRowsSelectionBackColor(Color color)
        {
            foreach (DataGridViewRow rw in dgDeviceList.Rows)
            {
                foreach (DataGridViewCell c in rw.Cells)
                    c.Style.SelectionBackColor = color;
            }
        }

        /// <summary>
        /// Called once at start. It turns sorting off, hides the file buttons and removes the
        /// context menus. The cross table stores row indices, so a reorder after the start would
        /// point it at other rows.
        /// </summary>
        private void _clearCellsInfo()
        {
            dgDeviceList.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;
            dgDeviceList.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;
            foreach (DataGridViewRow row in dgDeviceList.Rows)
            {
                for (int i = 2; i <= 4; i++)
                {
                    ((DataGridViewFileSelectionCell)row.Cells[i]).ButtonVisible = false;
                    ((DataGridViewFileSelectionCell)row.Cells[i]).Style.SelectionBackColor = SystemColors.Window;
                    ((DataGridViewFileSelectionCell)row.Cells[i]).ContextMenuStrip = null;
                }
                row.ContextMenuStrip = null;
            }
            dgDeviceList.Refresh();
        }

        /// <summary>
        /// Empties the notes text and image. Called when a device reports that its download request
        /// was accepted.
        /// </summary>
        private void _clearNotes(IN2Device device)
        {
            DataGridViewImageTextBoxCell cell = null;
            cell = (DataGridViewImageTextBoxCell)dgDeviceList.Rows[_getRowIndexByDeviceAddress(device.N2Address)].Cells[6];
            cell.Value = null;
            cell.ResetImage();
        }

        /// <summary>
        /// When the client's compatibility check is disabled, every state maps to the disabled
        /// text. Otherwise each known state has its own text, and any other value gives an empty
        /// string.
        /// </summary>
        private string _appCompatibleStateToString(AppCompatibleState status)
        {
            var enabled = _client.AppCompatibilityCheckEnabled;

            var result = status.ToString();
            if (!enabled)
                result = Utils.GetTextFromKey(_rsM, APP_COMP_DISABLED);
            else
            {
                switch (status)
                {
                    case AppCompatibleState.Unknown:
                        result = Utils.GetTextFromKey(_rsM, APP_COMP_UNKNOWN);
                        break;
                    case AppCompatibleState.Compatible:
                        result = Utils.GetTextFromKey(_rsM, APP_COMP_COMPATIBLE);
                        break;
                    case AppCompatibleState.FirmwareNotCompatible:
                        result = Utils.GetTextFromKey(_rsM, APP_COMP_INCOMPATIBLE_FIRMWARE);
                        break;
                    case AppCompatibleState.DeviceMismatch:
                        result = Utils.GetTextFromKey(_rsM, APP_COMP_DEVICE_MISSMATCH);
                        break;
                    case AppCompatibleState.CustomerMismatch:
                        result = Utils.GetTextFromKey(_rsM, APP_COMP_CUSTOMER_MISSMATCH);
                        break;
                    case AppCompatibleState.ApplicationError:
                        result = Utils.GetTextFromKey(_rsM, APP_COMP_APPLICATION_ERROR);
                        break;
                    case AppCompatibleState.DeviceError:
                        result = Utils.GetTextFromKey(_rsM, APP_COMP_DEVICE_ERROR);
                        break;
                    default:
                        result = String.Empty;
                        break;
                }
            }

            return result;
        }

        /// <summary>
        /// Passes straight to the client. The result is stored as slot 0's state and decides
        /// _canDownloadFile.
        /// </summary>
        private AppCompatibleState _checkApplicationCompatibility(IN2Device device, String fileName)
        {
            return _client.CheckApplicationCompatibility(device, fileName);
        }

        #endregion

        #region Download methods
        // Download Firmware
        private void _startDownloadFw()
        {
            sSelectedFile fwFile;
            List<IN2Device> selectedDevs = null;
            List<KeyValuePair<eJalberioFileTypeID, sSelectedFile>> selectedFiles = null;
            try
            {
                // The cross table is rebuilt for this run. Rows are walked in displayed order, so
                // entry k is the k-th row that was sent.
                _rowDeviceCrossTable = new List<int>();
                _changeSelectedRowsSelectionBackColor(SystemColors.Window);
                // Only devices with a row get Waiting; offline devices fail the -1 check.
                foreach (IN2Device dev in _devices)
                    if (_getRowIndexByDeviceAddress(dev.N2Address) > -1)
                        _dataGridRowSetProgress(dev, eProgressState.Waiting, 0);
                // Forces a redraw of the Waiting texts before the requests are sent.
                dgDeviceList.Refresh();

                foreach (DataGridViewRow row in dgDeviceList.Rows)
                {
                    foreach (IN2Device device in _devices)
                    {
                        // Each row is matched to its device by the address text in column 1. The
                        // inner break stops the scan after the match.
                        if (row.Cells[1].Value.ToString() == device.N2Address)
                        {
                            selectedDevs = new List<IN2Device>();
                            selectedDevs.Add(device);
                            selectedFiles = new List<KeyValuePair<eJalberioFileTypeID, sSelectedFile>>();
                            // The firmware file comes from slot 0. Its state is never checked
                            // here, since firmware picks leave it at Unknown.
                            fwFile.fileName = _filesToDownload[device.N2Address][0].FileName;
                            fwFile.bootProtected = false;
                            selectedFiles.Add(new KeyValuePair<eJalberioFileTypeID, sSelectedFile>(eJalberioFileTypeID.Firmware, fwFile));
                            // Each device gets its own request with a one-device list. A false
                            // return is turned into an IOFailure exception so it takes the same
                            // error path as the client's own check failures. The row is recorded
                            // only after the request succeeds.
                            if (!_client.DownloadFirmware(selectedDevs, selectedFiles))
                                throw new FirmwareDownloadException(eFirmwareDownloadCheckFailure.IOFailure);
                                
                            _rowDeviceCrossTable.Add(row.Index);
                            break; //inner foreach
                        }
                    }
                }
            }
            catch (FirmwareDownloadException ex)
            {
                // For a failure value without a case, the message box text stays empty.
                string errMsg = "";

                
                switch (ex.CheckFailure)
                {
                    case eFirmwareDownloadCheckFailure.FamilyID_Devices_Mismatch:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_DEV_FAMILYID.ToString());
                        break;
                    case eFirmwareDownloadCheckFailure.FamilyID_ByteStream_Mismatch:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_FAMILYID.ToString());
                        break;
                    case eFirmwareDownloadCheckFailure.CustomerID_ByteStream_Mismatch:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_CUSTOMERID.ToString());
                        break;
                    case eFirmwareDownloadCheckFailure.CustomerID_Devices_Mismatch:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_DEV_CUSTOMERID.ToString());
                        break;
                    case eFirmwareDownloadCheckFailure.ApplicationError:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_APP_ERROR.ToString());
                        break;
                    case eFirmwareDownloadCheckFailure.IOFailure:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_IO.ToString());
                        break;
                }

                // Blanks every row's progress (NoState), including rows whose request was already
                // sent before the failure.
                foreach (IN2Device device in _devices)
                {
                    if (_getRowIndexByDeviceAddress(device.N2Address) > -1)
                        _dataGridRowSetProgress(device, eProgressState.NoState, 0);
                }

                MessageBox.Show(errMsg, "", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // The OK button now carries the OK tag set by _configureUIButtons, so pressing it
                // closes with DialogResult.OK. Abort is disabled and the window close button comes
                // back.
                btOk.Enabled = true;
                btAbort.Enabled = false;
                CloseButtonUtility.Enable(this);
            }
        }
        // Download applications
        private void _startDownload()
        {
            List<IN2Device> selectedDevs = null;
            List<KeyValuePair<eJalberioFileTypeID, string>> selFiles = null;
            try
            {
                // Runs after _removeUncompatibilities, so each remaining row normally holds a
                // compatible slot 0; the _canDownloadFile test still skips any that does not.
                _rowDeviceCrossTable = new List<int>();
                _changeSelectedRowsSelectionBackColor(SystemColors.Window);
                foreach (DataGridViewRow row in dgDeviceList.Rows)
                {
                    foreach (IN2Device device in _devices)
                    {
                        if (row.Cells[1].Value.ToString() == device.N2Address &&
                            _canDownloadFile(_filesToDownload[device.N2Address]))
                        {                       
                            _dataGridRowSetProgress(device, eProgressState.Waiting, 0);
                            //bug 4286 : removing mixed devices
                            _client.RemoveWatchByDevice(device);
                            _client.StopWatchPolling();
                            selectedDevs = new List<IN2Device>();
                            selectedDevs.Add(device);

                            // FTP devices receive every filled slot with its type: slot i is sent
                            // as type i + 1, the inverse of the (int)fileType - 1 used when the
                            // file was picked. Example: files in slots 0 and 2 give a list of
                            // types 1 and 3, with the empty commissioning skin slot skipped.
                            if (device.SupportedOperations.Contains(eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION))
                            {
                                selFiles = new List<KeyValuePair<eJalberioFileTypeID, string>>();
                                for (int i = 0; i < _filesToDownload[device.N2Address].Length; i++)
                                {
                                    if (_filesToDownload[device.N2Address][i].FileName != null)
                                        selFiles.Add(new KeyValuePair<eJalberioFileTypeID, string>((eJalberioFileTypeID)(i + 1), _filesToDownload[device.N2Address][i].FileName));
                                }
                                _client.DownloadApplication(selectedDevs, selFiles);
                            }
                            else
                            {
                                // Devices without FTP receive only the application file name.
                                _client.DownloadApplication(selectedDevs, _filesToDownload[device.N2Address][0].FileName);
                            }

                            // The row is recorded after its request, so cross-table positions
                            // follow the order requests were sent.
                            _rowDeviceCrossTable.Add(row.Index);
                        }
                    }
                }
            }
            catch (ApplicationDownloadException ex)
            {
                // Handled the same way as the firmware path, with one extra case for an
                // application file version that is too old.
                string errMsg = "";

                switch (ex.CheckFailure)
                {
                    case AppDownloadCheckFailure.FamilyID_Devices_Mismatch:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_DEV_FAMILYID.ToString());
                        break;
                    case AppDownloadCheckFailure.FamilyID_ByteStream_Mismatch:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_FAMILYID.ToString());
                        break;
                    case AppDownloadCheckFailure.CustomerID_ByteStream_Mismatch:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_CUSTOMERID.ToString());
                        break;
                    case AppDownloadCheckFailure.CustomerID_Devices_Mismatch:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_DEV_CUSTOMERID.ToString());
                        break;
                    case AppDownloadCheckFailure.ApplicationError:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_APP_ERROR.ToString());
                        break;
                    case AppDownloadCheckFailure.IOFailure:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_IO.ToString());
                        break;
                    case AppDownloadCheckFailure.APD_Version_Too_Old:
                        errMsg = Utils.GetTextFromKey(_rsM, eKeyErrMsg.KEY_DWN_PRG_ERR_APD_VERSION.ToString());
                        break;
                }

                foreach (IN2Device device in _devices)
                {
                    if (_getRowIndexByDeviceAddress(device.N2Address) > -1)
                        _dataGridRowSetProgress(device, eProgressState.NoState, 0);
                }

                MessageBox.Show(errMsg, "", MessageBoxButtons.OK, MessageBoxIcon.Error);
                btOk.Enabled = true;
                btAbort.Enabled = false;
                CloseButtonUtility.Enable(this);
            }
        }

        /// <summary>
        /// Walks online devices in list order and returns the result of the last device examined.
        /// wholeCompatibility stops at the first failure and atLeastOneCompatible at the first
        /// success. Example: results ok, fail, ok give false for whole and true for at least one;
        /// no online device gives false.
        /// </summary>
        private bool _canDownloadStart(eStartRequirement req)
        {
            bool result = false;
            FileInfo[] fi;
            foreach (IN2Device device in _devices)
            {
                // Devices that were not online have no entry and take no part in the download.
                if (!_filesToDownload.TryGetValue(device.N2Address, out fi))
                    continue;
                result = _canDownloadFile(fi);
                if ((result && req == eStartRequirement.atLeastOneCompatible) ||
                    (!result && req == eStartRequirement.wholeCompatibility))
                    break;
            }

            return result;
        }

        /// <summary>
        /// Needs a file name in slot 0 and the state Compatible. Firmware picks leave the state at
        /// Unknown, so this is false in firmware mode, and the firmware flow does not rely on it to
        /// start.
        /// </summary>
        private bool _canDownloadFile(FileInfo[] fi)
        {
            bool result = false;

            if (fi[0].FileName != null && fi[0].State == AppCompatibleState.Compatible)
                result = true;

            return result;
        }

        /// <summary>
        /// The run counts as over after an abort, or after a status from the last grid row (both
        /// set the flag), or once the result counter reaches the size of _devices. Example: two
        /// devices and two result events bring the counter to 2, which gives true.
        /// </summary>
        private bool _isDownloadTerminated()
        {
            if (_processingLastDevice || _deviceIdxInDownloading >= _devices.Count)
                return true;
            else
                return false;
        }

        /// <summary>
        /// True as soon as any device lists FTP application download.
        /// </summary>
        private bool _ftpDownloadSupported()
        {
            bool result = false;
            foreach (IN2Device device in _devices)
            {
                foreach (eKeyDeviceOperation ops in device.SupportedOperations)
                {
                    if (ops == eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION)
                    {
                        result = true;
                        break;
                    }
                }

                if (result)
                    break;
            }

            return result;
        }

        /// <summary>
        /// In firmware mode only nack and no-reply have texts; any other result gives an empty
        /// string.
        /// </summary>
        private string GetFwErrorDescription(eFirmwareDownloadingResult DwnResult)
        {
            eKeyDownloadingErrors errDescCode;
            switch (DwnResult)
            {
                case eFirmwareDownloadingResult.DeviceHasNacked:
                    errDescCode = eKeyDownloadingErrors.KEY_DWN_PRG_ERRS_NACK;
                    break;
                case eFirmwareDownloadingResult.DeviceHasNoReplied:
                    errDescCode = eKeyDownloadingErrors.KEY_DWN_PRG_ERRS_NOREPLY;
                    break;
                default : 
                    return "";
            }

            return Utils.GetTextFromKey(_rsM, errDescCode.ToString());
        }

        /// <summary>
        /// Each known failure maps to its key's text. Other values, including success codes, give
        /// an empty string.
        /// </summary>
        private string GetErrorDescription(eDownloadingResult DwnResult)
        {
            eKeyDownloadingErrors errDescCode;
            switch (DwnResult)
            {
                case eDownloadingResult.DeviceHasNacked:
                    errDescCode = eKeyDownloadingErrors.KEY_DWN_PRG_ERRS_NACK;
                    break;
                case eDownloadingResult.DeviceHasNoReplied:
                    errDescCode = eKeyDownloadingErrors.KEY_DWN_PRG_ERRS_NOREPLY;
                    break;
                case eDownloadingResult.DownloadCompleteFailed:
                    errDescCode = eKeyDownloadingErrors.KEY_DWN_PRG_ERRS_COMPLETE_FAIL;
                    break;
                case eDownloadingResult.DownloadRecordSequenceFailed:
                    errDescCode = eKeyDownloadingErrors.KEY_DWN_PRG_ERRS_REC_SEQ_FAIL;
                    break;
                case eDownloadingResult.DownloadRequestFailed:
                    errDescCode = eKeyDownloadingErrors.KEY_DWN_PRG_ERRS_REQUEST_FAIL;
                    break;
                case eDownloadingResult.NotHandledError:
                    errDescCode = eKeyDownloadingErrors.KEY_DWN_PRG_ERRS_NOT_HANDLED;
                    break;
                case eDownloadingResult.FileSystemTooBig:
                    errDescCode = eKeyDownloadingErrors.KEY_DWN_PRG_ERRS_FS_TOO_BIG;
                    break;
                default:
                    return "";
            }

            return Utils.GetTextFromKey(_rsM, errDescCode.ToString());
        }

        /// <summary>
        /// Before the start, indx is a grid row index; after it, indx is a cross-table position,
        /// turned into a row and then into the device by address. Returns null when no device has
        /// that address. Example: a table [2, 0] makes position 0 row 2. A position past the table
        /// throws ArgumentOutOfRangeException.
        /// </summary>
        private IN2Device _getDeviceByIndex(int indx)
        {
            IN2Device device = null;
            String tmpAddress = String.Empty;
            if (_bDownloadStarted)
                tmpAddress = dgDeviceList.Rows[_rowDeviceCrossTable[indx]].Cells[1].Value.ToString();
            else
                tmpAddress = dgDeviceList.Rows[indx].Cells[1].Value.ToString();

            foreach (IN2Device dev in _devices)
            {
                if (dev.N2Address == tmpAddress)
                {
                    device = dev;
                    break;
                }
            }
            return device;
        }

        /// <summary>
        /// Linear scan over column 1 text; returns -1 when no row has the address.
        /// </summary>
        private int _getRowIndexByDeviceAddress(String address)
        {
            Int32 rowIndex = -1;

            foreach (DataGridViewRow row in dgDeviceList.Rows)
            {
                if (address == row.Cells[1].Value.ToString())
                {
                    rowIndex = row.Index;
                    break;
                }
            }

            return rowIndex;
        }

        /// <summary>
        /// Column 0 sorts by family ID, not by name (see RowComparer). The other column's glyph is
        /// cleared, and the clicked one shows the order that is then passed to the comparer.
        /// </summary>
        private void _sortColumns(int colIndx, System.Windows.Forms.SortOrder sOrder)
        {
            RowComparer.SortMode sortMode;
            if (colIndx == 0)
            {
                sortMode = RowComparer.SortMode.Name;
                dgDeviceList.Columns[1].HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.None;
            }
            else
            {
                sortMode = RowComparer.SortMode.Address;
                dgDeviceList.Columns[0].HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.None;
            }

            dgDeviceList.Columns[colIndx].HeaderCell.SortGlyphDirection = sOrder;
            dgDeviceList.Sort(new RowComparer(sortMode, sOrder, _devices));
        }

        /// <summary>
        /// Clears only slot 0 and the notes for the selected rows; skin slots keep their files.
        /// Setting column 2 to null also raises CellValueChanged, which recomputes the buttons.
        /// </summary>
        private void _clearFiles()
        {
            IN2Device dev = null;
            FileInfo[] fi;
            foreach (DataGridViewRow row in dgDeviceList.SelectedRows)
            {
                row.Cells[2].Value = null;
                row.Cells[6].Value = null;
                ((DataGridViewImageTextBoxCell)row.Cells[6]).ResetImage();
                dev = _getDeviceByIndex(row.Index);
                // The lookup result is not checked, because rows exist only for devices with
                // entries. fi refers to the stored array, so writing fi[0] changes the entry in
                // place.
                _filesToDownload.TryGetValue(dev.N2Address, out fi);
                fi[0].FileName = null;
                fi[0].State = AppCompatibleState.Unknown;
            }
        }

        /// <summary>
        /// Runs at start in application mode. Every device whose slot 0 is not a compatible file
        /// loses its row and leaves _devices. Dictionary entries stay, so the outer loop is not
        /// disturbed; the break after _removeDevice ends the inner loop over the list it just
        /// changed.
        /// </summary>
        private void _removeUncompatibilities()
        {
            foreach (var keyPair in _filesToDownload)
            {
                if (!_canDownloadFile(keyPair.Value))
                {
                    foreach (IN2Device dev in _devices)
                    {
                        if (keyPair.Key == dev.N2Address)
                        {
                            dgDeviceList.Rows.Remove(dgDeviceList.Rows[_getRowIndexByDeviceAddress(keyPair.Key)]);
                            _removeDevice(dev);
                            break;
                        }
                    }
                }
            }
        }


        // bug 3751
        private void _removeDevices()
        {
            // Removes each selected row and its device; reached from the context menu before the
            // start, when _getDeviceByIndex reads row indices directly. The device is looked up
            // before its row is removed.
            IN2Device dev = null;
            foreach (DataGridViewRow row in dgDeviceList.SelectedRows)
            {
                dev = _getDeviceByIndex(row.Index);
                _removeDevice(dev);
                dgDeviceList.Rows.Remove(row);
            }
        }

        /// <summary>
        /// Unsubscribes the device and rebuilds the success flags at the new count, all false. Its
        /// dictionary entry stays.
        /// </summary>
        private void _removeDevice(IN2Device device)
        {
            device.OperationStatusChangedEvent -= new OperationStatusHandler(dev_OperationStatusChangedEvent);
            _devices.Remove(device);
            _DownloadOkFlags = new bool[_devices.Count];
        }

        #endregion

        #region FrmDownloadProgress Event Handlers
        /// <summary>
        /// Window opened event handler
        /// </summary>
        private void FrmDownloadAppProgress_Shown(object sender, EventArgs e)
        {
            // Puts focus on the OK/Start button when the window first appears.
            btOk.Focus();
        }

        // form closing by pressing the X
        private void FrmDownloadAppProgress_FormClosing(object sender, FormClosingEventArgs e)
        {
            // In firmware mode, closing is refused while a run is active and OK is disabled. In
            // application mode, every close that is not already cancelled sends an immediate abort
            // and finalize, whether or not a download ran.
            if (_isFirmwareDownload)
            {
                if (_bDownloadStarted && !btOk.Enabled)
                    e.Cancel = true;
            }
            else
            {
                if (!e.Cancel)
                {
                    _abortOperation(true);
                }
            }

            /* To allow form closing the event must 'NOT' be canceled */
            if (!e.Cancel)
                _closeForm();
        }

        // disabling the X close button during download
        private void FrmDownloadAppProgress_Resize(object sender, EventArgs e)
        {
            // While a run is active, the window close button is disabled again on every resize.
            if (_bDownloadStarted && !btOk.Enabled)
                CloseButtonUtility.Disable(this);
        }

        // OK button event handler
        private void btOk_Click(object sender, EventArgs e)
        {
            // Defaults to OK, so without a warning the start goes ahead.
            DialogResult result = DialogResult.OK;

            if ((string)btOk.Tag == eKeyBtText.KEY_PROGRESS_BT_START.ToString())
            {
                // Application mode only: if not every online device holds a compatible file, the
                // user confirms, with Cancel as the default. Devices without a compatible file are
                // dropped from the run.
                if (!_canDownloadStart(eStartRequirement.wholeCompatibility) && !this._isFirmwareDownload)    
                    result = MessageBox.Show(this, Utils.GetTextFromKey(_rsM, "KEY_DOWNLOAD_WARNING_MESSAGE"), Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2);

                if (result == DialogResult.OK)
                {
                    // Set before _configureUIButtons, which reads it to switch to the running
                    // layout, and before any result event looks devices up through the cross
                    // table.
                    _bDownloadStarted = true;
                    _configureUIButtons(true);
                    CloseButtonUtility.Disable(this);
                    // Freezes the grid: no sorting, file changes or context menus while the run
                    // uses row indices.
                    _clearCellsInfo();

                    if (_isFirmwareDownload)
                        _startDownloadFw();
                    else
                    {
                        // Incompatible rows are removed first, so every remaining row is sent and
                        // the last grid row is the last device started.
                        _removeUncompatibilities();
                        _startDownload();
                    }
                }
            }
            else
            {
                // The OK tag appears only after the start; pressing it then closes the dialog with
                // OK.
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        // ABORT button event handler
        private void btAbort_Click(object sender, EventArgs e)
        {
            // The button carries the Abort tag only during a run; otherwise it is Close and
            // returns Cancel.
            if ((string)btAbort.Tag == eKeyBtText.KEY_PROGRESS_BT_ABORT.ToString())
                _btAbortThread();
            else
            {
                DialogResult = DialogResult.Cancel;
                Close();
            }
        }
        #endregion

        #region DataGrid Event Handlers

        // clicking on datagrid cells
        private void dgDeviceList_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            string fileName = string.Empty;
            AppCompatibleState state = AppCompatibleState.Unknown;
            // state stays Unknown except when an application file is picked in application mode.
            eJalberioFileTypeID fileType = eJalberioFileTypeID.Application;        
            if (e.RowIndex > -1)
            {
                // Before the start, all cells show selection in light blue while rows are being
                // picked.
                if (!_bDownloadStarted)
                    _changeSelectedRowsSelectionBackColor(Color.LightBlue);
                // cell is null for columns that are not file-selection cells, so only the file
                // buttons open the dialog.
                DataGridViewFileSelectionCell cell = dgDeviceList.Rows[e.RowIndex].Cells[e.ColumnIndex] as DataGridViewFileSelectionCell;
                if (e.Button == MouseButtons.Left && cell != null && cell.ButtonClicked(new Point(e.X, e.Y)))
                {
                    _calculatedSelectedRows(cell.OwningRow, _isFirmwareDownload);
                    OpenFileDialog fileBrowser = new OpenFileDialog();
                    // The column index is read as an eKeyColumnHeader value: columns 2, 3 and 4
                    // choose the dialog title, the filter and the file type.
                    switch ((eKeyColumnHeader)e.ColumnIndex)
                    {
                        case eKeyColumnHeader.KEY_PROGRESS_BROWSE_APPLICATION:
                            if (!_isFirmwareDownload)
                            {
                                fileBrowser.Title = "Select an application";
                                fileBrowser.Filter = "Application file (*.apd)|*.apd";
                            }
                            else
                            {
                                fileBrowser.Title = "Select a firmware";
                                fileBrowser.Filter = "Firmware file (*.a37)|*.a37";
                            }
                            fileType = eJalberioFileTypeID.Application;
                            break;
                        case eKeyColumnHeader.KEY_PROGRESS_BROWSE_COMM_SKIN:
                            fileBrowser.Title = "Select a commissioning skin";
                            fileBrowser.Filter = "Application file (*.skc)|*.skc";
                            fileType = eJalberioFileTypeID.CommProSkin;
                            break;
                        case eKeyColumnHeader.KEY_PROGRESS_BROWSE_DESIGN_SKIN:
                            fileBrowser.Title = "Select a design skin";
                            fileBrowser.Filter = "Application file (*.skc)|*.skc";
                            fileType = eJalberioFileTypeID.BuilderExpressSkin;
                            break;
                    }
                    if (fileBrowser.ShowDialog() == DialogResult.OK)
                    {
                        // Every selected row receives the same file.
                        foreach (DataGridViewRow row in dgDeviceList.SelectedRows)
                        {
                            fileName = fileBrowser.FileName;
                            // Compatibility is checked for each row against that row's device, so
                            // one file can be compatible for one device and not for another.
                            if (!_isFirmwareDownload && e.ColumnIndex == 2)//is an App download & it's FW file
                                state = _checkApplicationCompatibility(_getDeviceByIndex(row.Index), fileBrowser.FileName);
                            FileInfo[] fi;
                            _filesToDownload.TryGetValue(dgDeviceList.Rows[row.Index].Cells[1].Value.ToString(), out fi);
                            // The slot is the file type's value minus one; _startDownload adds one
                            // back when sending.
                            fi[(int)fileType - 1].FileName = fileName;
                            fi[(int)fileType - 1].State = state;
                            // The cell shows only the file name; the full path is kept in the
                            // slot.
                            row.Cells[e.ColumnIndex].Value = Path.GetFileName(fileName);
                            if (!_isFirmwareDownload && e.ColumnIndex == 2)
                            {
                                row.Cells[6].Value = _appCompatibleStateToString(state);//diferenciates between apd & skc
                                // With the check disabled, the row shows the not-compatible icon
                                // in red whatever state the client returned.
                                if (state != AppCompatibleState.Compatible ||
                                    !_client.AppCompatibilityCheckEnabled)
                                {
                                    ((DataGridViewImageTextBoxCell)row.Cells[6]).SetImage(JALBERIO.FXCommProN2.UI.Properties.Resources.AppNotCompatible);
                                    row.Cells[6].Style.ForeColor = Color.Red;
                                    row.Cells[6].Style.SelectionForeColor = Color.Red;
                                }
                                else
                                {
                                    ((DataGridViewImageTextBoxCell)row.Cells[6]).SetImage(JALBERIO.FXCommProN2.UI.Properties.Resources.AppCompatible);
                                    row.Cells[6].Style.ForeColor = Color.Green;
                                    row.Cells[6].Style.SelectionForeColor = Color.Green;
                                }
                            }
                        }
                    }
                    // The selection is cleared and its colour reset to Window, so the next click
                    // starts a fresh selection.
                    cell.Selected = false;
                    dgDeviceList.ClearSelection();
                    _changeSelectedRowsSelectionBackColor(SystemColors.Window);
                }
                else if (e.Button == MouseButtons.Right && !_isFirmwareDownload && !_bDownloadStarted)
                {
                    // Right click in application mode before the start selects rows as for a file
                    // pick.
                    _calculatedSelectedRows(dgDeviceList.Rows[e.RowIndex], _isFirmwareDownload);
                    Boolean enbl = true;
                    foreach (DataGridViewRow row in dgDeviceList.SelectedRows)
                    {
                        if (row.Cells[2].Value == null)
                        {
                            enbl = false;
                            break;
                        }
                    }
                    // The first menu item is enabled only if every selected row shows an
                    // application file. The same menu object is attached to every row, so this
                    // setting holds for whichever row opens it next.
                    dgDeviceList.Rows[e.RowIndex].ContextMenuStrip.Items[0].Enabled = enbl;
                }
            }
            else if (e.ColumnIndex == 0 || e.ColumnIndex == 1)
            {
                // A header click on column 0 or 1 (row index -1) toggles the order shown by the
                // glyph, and picks Descending when none is shown. After the start both columns are
                // NotSortable, so nothing happens.
                if (dgDeviceList.Columns[e.ColumnIndex].SortMode != DataGridViewColumnSortMode.NotSortable )
                {
                    System.Windows.Forms.SortOrder order;
                    order = dgDeviceList.Columns[e.ColumnIndex].HeaderCell.SortGlyphDirection;
                    if (order == System.Windows.Forms.SortOrder.Descending)
                        _sortColumns(e.ColumnIndex, System.Windows.Forms.SortOrder.Ascending);
                    else
                        _sortColumns(e.ColumnIndex, System.Windows.Forms.SortOrder.Descending);
                }
            }
        }

        private void dgDeviceList_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Only column 2 drives the Start button. Application mode enables it when at least one
            // device is compatible; firmware mode enables it on any change.
            if (e.RowIndex > -1 && e.ColumnIndex == 2)
            {
                if (!_isFirmwareDownload)
                    _configureUIButtons(_canDownloadStart(eStartRequirement.atLeastOneCompatible));
                else
                    _configureUIButtons(true);
            }
        }
        #endregion

        #region ServerClient events
        /// <summary>
        /// Each firmware or application download result closes one device in the order requests
        /// were sent. Its success is stored at the current position, then the counter advances.
        /// Example: two devices, a success then a failure, give flags [true, false] and a counter
        /// of 2, which ends the run and enables OK.
        /// </summary>
        private void _client_OperationResultEvent(object sender, WorkerEventArgs wea)
        {
            if (wea.ProcedureType == ProcedureType.FirmwareDownload)
            {
                if (wea.Result == ProcedureResult.Success)
                    _DownloadOkFlags[_deviceIdxInDownloading] = true;
                else
                    _DownloadOkFlags[_deviceIdxInDownloading] = false;

                _deviceIdxInDownloading++;

                if (_isDownloadTerminated())
                {
                    CloseButtonUtility.Enable(this);
                    btOk.Enabled = true;
                    btAbort.Enabled = false;
                    CloseButtonUtility.Enable(this);
                    btOk.Focus();
                }
            }
            else if (wea.ProcedureType == ProcedureType.ApplicationDownload)
            {
                try
                {
                    if (wea.Result == ProcedureResult.Success)
                        _DownloadOkFlags[_deviceIdxInDownloading] = true;
                    else
                        _DownloadOkFlags[_deviceIdxInDownloading] = false;

                    _deviceIdxInDownloading++;

                    if (_isDownloadTerminated())
                    {
                        CloseButtonUtility.Enable(this);
                        btOk.Enabled = true;
                        btAbort.Enabled = false;
                        CloseButtonUtility.Enable(this);
                        btOk.Focus();
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    // Runs even if the try threw, so an application run still gets its final
                    // button state.
                    if (_isDownloadTerminated() && !_isFirmwareDownload)
                    {
                        CloseButtonUtility.Enable(this);
                        btOk.Enabled = true;
                        btAbort.Enabled = false;
                        btOk.Focus();
                    }
                    
                    // When a cancelled result ends the run, each unsuccessful flag leads to
                    // marking devices as stopped from the current position onward, as long as
                    // devices remain.
                    if (_isDownloadTerminated() &&  wea.Status == ProcedureStatus.Cancelled)
                    {
                        for (int i = 0; i < _DownloadOkFlags.Length; i++)
                        {
                            if (!_DownloadOkFlags[i])
                            {
                                if (_deviceIdxInDownloading < _devices.Count)
                                {
                                    IN2Device dev = null;
                                    dev = _getDeviceByIndex(_deviceIdxInDownloading);
                                    _showStopStatusFromIndex(_getRowIndexByDeviceAddress(dev.N2Address));
                                }
                            }
                        }
                    }
                }
            }
            else if (wea.ProcedureType == ProcedureType.PointPolling && wea.Result == ProcedureResult.Success)
            {
                // A successful polling result after a successful download of the previous device
                // triggers the profile check. If that device is online and WORKING, its profile is
                // explored against the application file. A missing profile becomes a black note,
                // other profile errors red ones, and each is logged.
                if (_deviceIdxInDownloading != 0 && _DownloadOkFlags[_deviceIdxInDownloading - 1])
                {
                    IN2Device dev = _getDeviceByIndex(_deviceIdxInDownloading - 1);
                    if (dev.NetworkStatus == NetworkStatus.Online && ((IFxDevice)dev).FxStatus == eRunMode.WORKING)
                    {
                        try
                        {
                            dev.ExploreProfile(_filesToDownload[dev.N2Address][0].FileName);
                        }
                        catch (ProfileExploringException explEx)
                        {
                            string textMsg = "";
                            Color msgColor = Color.Red;
                            switch (explEx.ExploreError)
                            {
                                case eExploreProfileCheckFailure.NoProfile:
                                    textMsg = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_NO_PROFILE.ToString());
                                    msgColor = Color.Black;
                                    break;
                                case eExploreProfileCheckFailure.ApplicationID_Mismatch:
                                    textMsg = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_PROFILE_MISMATCH.ToString());
                                    break;
                                default:
                                    textMsg = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_ERROR_PROFILE.ToString());
                                    break;
                            }
                            _dataGridRowSetNotes(dev, textMsg, msgColor);
                            _LogThisMessage(dev.Name + " " + textMsg);
                        }
                    }
                    else
                    {
                        IFxDevice fxDev = dev as IFxDevice;
                        if (fxDev != null && fxDev.NetworkStatus == NetworkStatus.Online && fxDev.FxStatus == eRunMode.WORKING)
                        {
                            string errDescription = fxDev.FxErrorCode.Value.ToString();
                            _dataGridRowSetNotes(dev, errDescription, Color.Red);
                        }
                        else 
                        {
                            // Otherwise the row gets the generic after-download error note in red.
                            string errDescription = Utils.GetTextFromKey(_rsM, eKeyProgressState.KEY_DWN_PRG_STATE_ERROR_AFTER_DWN.ToString()); 
                            _dataGridRowSetNotes(dev, errDescription, Color.Red);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Progress always goes to the device at the current counter position, as the firmware or
        /// application in-progress state. The empty catch drops updates that cannot be mapped, such
        /// as when the counter is past the last cross-table entry.
        /// </summary>
        private void _client_ProgressBarUpdateEvent(object sender, ProgressBarEventArgs pbea)
        {
            try
            {
                if (_isFirmwareDownload)
                    _dataGridRowSetProgress(_getDeviceByIndex(_deviceIdxInDownloading), eProgressState.FWExecutingDwnFwInProgress, pbea.ProgressBarValue);
                else
                    _dataGridRowSetProgress(_getDeviceByIndex(_deviceIdxInDownloading), (eProgressState.Downloading), pbea.ProgressBarValue);
            }
            catch { }
        }

        /// <summary>
        /// OperationStatusChanged event handler
        /// </summary>
        private void dev_OperationStatusChangedEvent(object sender, OperationEventArgs oea)
        {
            // Only senders that are IN2Device are handled; other senders are ignored.
            if (sender is IN2Device)
            {
                HandleOperationStatusChanged((IN2Device)sender, oea);
            }
        }

        /// <summary>
        /// Any status for the device in the last grid row sets _processingLastDevice. That ends the
        /// run for _isDownloadTerminated and blocks single-device firmware aborts from then on.
        /// Application and firmware status codes are then mapped to progress states.
        /// </summary>
        private void HandleOperationStatusChanged(IN2Device Dev, OperationEventArgs oea)
        {
            eDownloadingResult appDwnErrCode;
            string errDescCode;
            eFirmwareDownloadingResult fwDwnErrCode;
            string fwErrDescCode;

            lock (_syncLockAbort)
            {
                if (_getRowIndexByDeviceAddress(Dev.N2Address) == dgDeviceList.Rows.Count - 1)
                    _processingLastDevice = true;
            }

            switch (oea.OperationType)
            {
                case ProcedureType.ApplicationDownload:
                    appDwnErrCode = (eDownloadingResult)((OperationStatusEventArgs)oea).OperationStatus;
                    switch (appDwnErrCode)
                    {
                        #region DISKDOWNLOAD
                        case eDownloadingResult.DownloadOperationOK:
                            _dataGridRowSetProgress(Dev, eProgressState.DownloadOK, 0);
                            break;
                        case eDownloadingResult.DeviceRestarting:
                            _dataGridRowSetProgress(Dev, eProgressState.Restarting, 0);
                            break;
                        case eDownloadingResult.DownloadStopped:
                            _dataGridRowSetProgress(Dev, eProgressState.Stopped, 0);
                            break;
                        case eDownloadingResult.WaitForRedial:
                            _dataGridRowSetProgress(Dev, eProgressState.WaitForRedial, 0);
                            break;
                        case eDownloadingResult.DownloadRequestOK:
                            // An accepted request clears leftover notes, such as the compatibility
                            // text, before showing the starting state.
                            _clearNotes(Dev);
                            _dataGridRowSetProgress(Dev, eProgressState.DownloadStarting, 0);
                            break;
                        case eDownloadingResult.DownloadDpyByteStreamRequest:
                            _dataGridRowSetProgress(Dev, eProgressState.WaitForDpyDownload, 0);
                            break;
                        case eDownloadingResult.DownloadFileRequest:
                            _dataGridRowSetProgress(Dev, eProgressState.WaitForFileSystem, 0);
                            break;
                        default:
                            // Any other application code is a failure. Progress shows Error, the
                            // notes get the failure text in red, and the log gets the device name
                            // with the error text.
                            _dataGridRowSetProgress(Dev, eProgressState.Error, 0);
                            errDescCode = GetErrorDescription(appDwnErrCode);
                            _dataGridRowSetNotes(Dev, Utils.GetTextFromKey(_rsM, errDescCode), Color.Red);
                            //bug 4124
                            _LogThisMessage(Dev.Name + " " + Utils.GetTextFromKey(_rsM, 
                                eKeyProgressState.KEY_DWN_PRG_STATE_ERROR.ToString()) + " : " + errDescCode);
                            break;
                        #endregion
                    }
                    break;
                case ProcedureType.FirmwareDownload:
                    fwDwnErrCode = (eFirmwareDownloadingResult)((OperationStatusEventArgs)oea).OperationStatus;
                    switch (fwDwnErrCode)
                    {
                        #region DATAREAD
                        case eFirmwareDownloadingResult.ExecutingDeviceCalUpload:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingUploadDeviceCal, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingDeviceCalDownload:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingDwnDeviceCal, 0);
                            break;
                        //bug2438
                        case eFirmwareDownloadingResult.DownloadFirmwareFileRequest:
                            _dataGridRowSetProgress(Dev, eProgressState.FWDownloadRequest, 0);
                            break;
                        case eFirmwareDownloadingResult.DownloadOperationOK:
                            _dataGridRowSetProgress(Dev, eProgressState.FWDownloadOk, 0);
                            break;
                        case eFirmwareDownloadingResult.DeviceRestarting:
                            _dataGridRowSetProgress(Dev, eProgressState.FWRestarting, 0);
                            break;
                        case eFirmwareDownloadingResult.DeviceHasNotFwProcedure:
                            _dataGridRowSetProgress(Dev, eProgressState.FWProcedureNotDefined, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingStart:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingStart, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingErase:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingErase, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingKernelDwn:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingDwnKrn, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingKernelDwnInProgress:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingDwnKrnInProgress, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingFwDwn:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingDwnFw, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingFwDwnInProgress:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingDwnFwInProgress, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingReboot:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingReboot, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingDispCalDwn:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingDwnDispCal, 0);
                            break;
                        case eFirmwareDownloadingResult.ExecutingDispCalDwnInProgress:
                            _dataGridRowSetProgress(Dev, eProgressState.FWExecutingDwnDispCalInProgress, 0);
                            break;
                        case eFirmwareDownloadingResult.KernelFileMissing:
                            _dataGridRowSetProgress(Dev, eProgressState.FWKernelMissing, 0);
                            break;
                        case eFirmwareDownloadingResult.DispCalMissing:
                            _dataGridRowSetProgress(Dev, eProgressState.FWDispCalMissing, 0);
                            break;
                        default:
                            _dataGridRowSetProgress(Dev, eProgressState.FWError, 0);
                            fwErrDescCode = GetFwErrorDescription(fwDwnErrCode);
                            // Firmware failures write the description straight into the notes
                            // cell, with no colour or icon, and an empty string for codes other
                            // than nack and no-reply.
                            dgDeviceList.Rows[_getRowIndexByDeviceAddress(Dev.N2Address)].Cells[6].Value = fwErrDescCode;
                            _LogThisMessage(Dev.Name + " " + Utils.GetTextFromKey(_rsM,
                                eKeyProgressState.KEY_DWN_PRG_STATE_ERROR.ToString()) + " : " + fwErrDescCode);
                            break;
                        #endregion
                    }
                    break;
            }
        }
        #endregion

        #region DataGridView values compare class
        /// <summary>
        /// Orders grid rows by finding each row's device through the address text in column 1,
        /// searching the device list given at construction.
        /// </summary>
        class RowComparer : System.Collections.IComparer
        {
            private System.Windows.Forms.SortOrder sortOrder;
            private SortMode sortMode;
            private List<IN2Device> _devices;

            #region Constructor
            public RowComparer(SortMode sortMode, System.Windows.Forms.SortOrder sortOrder, List<IN2Device> devices)
            {
                _devices = devices;
                this.sortOrder = sortOrder;
                this.sortMode = sortMode;
            }
            #endregion

            #region Private Methods

            private IN2Device _getDeviceByRow(DataGridViewRow row)
            {
                IN2Device device = null;
                String tmpAddress = row.Cells[1].Value.ToString();
                foreach (IN2Device dev in _devices)
                {
                    if (dev.N2Address == tmpAddress)
                    {
                        device = dev;
                        break;
                    }
                }
                return device;
            }
            #endregion

            /// <summary>
            /// Compares devices values for RowComparer
            /// </summary>
            public int Compare(object x, object y)
            {
                // Name mode compares family IDs parsed as hexadecimal; Address mode compares
                // addresses parsed as decimal. Convert.ToUInt16 throws on text that is not a
                // number or is above 65535.
                UInt16 firstId, secondId;

                int result = 0;

                var row1 = (DataGridViewRow)x;
                var row2 = (IN2Device)_getDeviceByRow(row1);

                var row3 = (DataGridViewRow)y;
                var row4 = (IN2Device)_getDeviceByRow(row3);

                if (this.sortMode == SortMode.Name)
                {
                    firstId = System.Convert.ToUInt16(((IFxDevice)row2).FamilyID, 16);
                    secondId = System.Convert.ToUInt16(((IFxDevice)row4).FamilyID, 16);
                }
                else
                {
                    firstId = System.Convert.ToUInt16(row2.N2Address);
                    secondId = System.Convert.ToUInt16(row4.N2Address);                   
                }

                // With Ascending the larger key sorts first, and with Descending the smaller one
                // does. Example: addresses 3 and 12 under Descending give -1, so 3 comes first.
                // Equal keys fall back to address, with the larger after, so the result is never
                // 0.
                if (firstId > secondId && this.sortOrder == System.Windows.Forms.SortOrder.Ascending ||
                   firstId < secondId && this.sortOrder == System.Windows.Forms.SortOrder.Descending)
                    result = -1;
                else if (firstId > secondId && this.sortOrder == System.Windows.Forms.SortOrder.Descending ||
                        firstId < secondId && this.sortOrder == System.Windows.Forms.SortOrder.Ascending)
                        result = 1;
                else
                    if (System.Convert.ToUInt16(row2.N2Address) > System.Convert.ToUInt16(row4.N2Address))
                        result = 1;
                    else
                        result = -1;
                return result;
            }
            
            /// <summary>
            /// Name mode sorts by family ID, not by device name.
            /// </summary>
            internal enum SortMode
            {
                Name,
                Address
            }
        }
        #endregion

        #region DevComponents.DotNetBar context menu event
        private void _dwnldAppsCntxtMnuItemClick(object sender, EventArgs e)
        {
            // Clearing files or removing rows is followed by a Start-button check with the
            // at-least-one rule.
            eDwnldAppsCtxMenuItem item = ((DwnldAppsEventArgs)e).ItemIndex;

            switch (item)
            {
                case eDwnldAppsCtxMenuItem.KEY_CLEAR_APP_FILE:
                    _clearFiles();
                    _configureUIButtons(_canDownloadStart(eStartRequirement.atLeastOneCompatible));
                    break;

                //bug 3751
                case eDwnldAppsCtxMenuItem.KEY_REMOVE_SELECTED_DEVICE:
                    _removeDevices();
                    _configureUIButtons(_canDownloadStart(eStartRequirement.atLeastOneCompatible));
                    break;
            }
        }
        #endregion

        #region FileInfo Structure
        /// <summary>
        /// Mutable struct kept in arrays. Code writes through array elements (fi[0].FileName =
        /// ...), which changes the stored element in place; copying one to a local first would
        /// change only the copy. Inside this form the name refers to this nested type, not
        /// System.IO.FileInfo.
        /// </summary>
        private struct FileInfo
        {
            string _fileName;
            AppCompatibleState _state;

            internal string FileName
            {
                get { return _fileName; }
                set { _fileName = value; }
            }
            internal AppCompatibleState State
            {
                get { return _state; }
                set { _state = value; }
            }
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmDownloadAppProgress));
            this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.dgDeviceList = new System.Windows.Forms.DataGridView();
            this.btFinalize = new System.Windows.Forms.Button();
            this.btOk = new System.Windows.Forms.Button();
            this.btAbort = new System.Windows.Forms.Button();
            this.panelEx1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgDeviceList)).BeginInit();
            this.SuspendLayout();
            // 
            // panelEx1
            // 
            this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this.pictureBox3);
            this.panelEx1.Controls.Add(this.pictureBox2);
            this.panelEx1.Controls.Add(this.pictureBox1);
            this.panelEx1.Controls.Add(this.dgDeviceList);
            this.panelEx1.Controls.Add(this.btFinalize);
            this.panelEx1.Controls.Add(this.btOk);
            this.panelEx1.Controls.Add(this.btAbort);
            this.panelEx1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelEx1.Location = new System.Drawing.Point(0, 0);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new System.Drawing.Size(947, 423);
            this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 0;
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox3.Image = JALBERIO.FXCommProN2.UI.Properties.Resources._03_ToolName;
            this.pictureBox3.Location = new System.Drawing.Point(677, 0);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(270, 75);
            this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 5;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox2.Image = JALBERIO.FXCommProN2.UI.Properties.Resources._02_ResizableArea;
            this.pictureBox2.Location = new System.Drawing.Point(208, 0);
            this.pictureBox2.MinimumSize = new System.Drawing.Size(30, 75);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(470, 75);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 4;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = JALBERIO.FXCommProN2.UI.Properties.Resources._01_Logo;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(210, 75);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 3;
            this.pictureBox1.TabStop = false;
            // 
            // dgDeviceList
            // 
            this.dgDeviceList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.dgDeviceList.BackgroundColor = System.Drawing.Color.White;
            this.dgDeviceList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgDeviceList.DefaultCellStyle = dataGridViewCellStyle1;
            this.dgDeviceList.GridColor = System.Drawing.Color.LightGray;
            this.dgDeviceList.Location = new System.Drawing.Point(12, 95);
            this.dgDeviceList.Name = "dgDeviceList";
            this.dgDeviceList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgDeviceList.Size = new System.Drawing.Size(923, 261);
            this.dgDeviceList.TabIndex = 0;
            // 
            // btFinalize
            // 
            this.btFinalize.Location = new System.Drawing.Point(0, 0);
            this.btFinalize.Name = "btFinalize";
            this.btFinalize.Size = new System.Drawing.Size(75, 23);
            this.btFinalize.TabIndex = 6;
            // 
            // btOk
            // 
            this.btOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btOk.Location = new System.Drawing.Point(773, 388);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(75, 23);
            this.btOk.TabIndex = 0;
            this.btOk.Text = "btOk";
            this.btOk.UseVisualStyleBackColor = true;
            // 
            // btAbort
            // 
            this.btAbort.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btAbort.Location = new System.Drawing.Point(860, 388);
            this.btAbort.Name = "btAbort";
            this.btAbort.Size = new System.Drawing.Size(75, 23);
            this.btAbort.TabIndex = 1;
            this.btAbort.Text = "btCancel";
            this.btAbort.UseVisualStyleBackColor = true;
            this.btAbort.Click += new System.EventHandler(this.btAbort_Click);
            // 
            // FrmDownloadAppProgress
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(947, 423);
            this.Controls.Add(this.panelEx1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(550, 250);
            this.Name = "FrmDownloadAppProgress";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Shown += new System.EventHandler(this.FrmDownloadAppProgress_Shown);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmDownloadAppProgress_FormClosing);
            this.Resize += new System.EventHandler(this.FrmDownloadAppProgress_Resize);
            this.panelEx1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgDeviceList)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Lets _setAbortEnabled hand itself to Invoke when called off the UI thread.
        /// </summary>
        private delegate void SetEnabledCallback(bool enabled);

        #endregion
    }
}
