/*
 * Runs an application or firmware download to a set of online controllers and shows each device's
 * progress in a grid. The constructor stores the controllers. Init builds one grid row per online
 * controller, so row i, _controllerList[i] and _DownloadOkFlags[i] refer to the same device. The
 * start button first checks the file: a BACnet network profile check for every type except
 * MotorolaFw. It then hands the whole list to the services manager with a progress callback.
 * Progress reports and ServiceCompletedEvent both act on the row at _DeviceIdxInDownloading, which
 * advances by one per completion until all devices are done or the user stops the run.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Resources;
using System.Xml;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FXCommProBacNet.UI.Application;
using JALBERIO.FXCommProBacNet.UI.Application.Network;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.UI.Forms;
using JALBERIO.UI.DataGridViewCells;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails;
using DevComponents.DotNetBar;

namespace JALBERIO.FXCommProBacNet.UI.Application.FXServices
{
    public class FrmDownloadAppProgress : Form
    {
        #region constants

        private const int FORM_HEADER_IMAGE_HEIGHT = 75;
        private const int DATA_GRID_BORDER_DIST = 15;
        private const int CMD_BUTTON_AREA_HEIGHT = 75;

        /// <summary>
        /// Initial pixel widths of the name, address and progress columns, applied in
        /// DataGridInitialize; the notes column instead fills the remaining width.
        /// </summary>
        private int DWN_PRG_DEVICE_NAME_COL_LEN = 130;
        private int DWN_PRG_DEVICE_ADDRESS_COL_LEN = 100;
        private int DWN_PRG_PROGRESS_COL_LEN = 210;

        /// <summary>
        /// Element names looked up by _checkApplicationBACnetNetworkProfile as root, then
        /// NetworkProfiles, then BACnetProfile.
        /// </summary>
        private const string XML_ELEM_NETWORK_PROFILES = "NetworkProfiles";
        private const string XML_ELEM_BACNET_PROFILE = "BACnetProfile";

        /// <summary>
        /// Values match the column indexes built in DataGridInitialize: 0 hidden check box, 1 name,
        /// 2 address, 3 progress bar, 4 notes.
        /// </summary>
        private enum eKeyColumnHeader
        {
            KEY_PROGRESS_DEVICE_CHK = 0,
            KEY_PROGRESS_DEVICE_NAME = 1,
            KEY_PROGRESS_DEVICE_ADDRESS = 2,
            KEY_PROGRESS_PROGRESS = 3,
            KEY_PROGRESS_NOTES = 4
        };

        /// <summary>
        /// Member names are stored as strings in btOk.Tag; HandleOkButton compares the tag against
        /// KEY_PROGRESS_BT_START to tell a start click from a closing click.
        /// </summary>
        private enum eKeyBtText
        {
            KEY_PROGRESS_BT_START = 0,
            KEY_PROGRESS_BT_OK,
            KEY_PROGRESS_BT_ABORT,
            KEY_PROGRESS_BT_FINALIZE
        };

        /// <summary>
        /// Member names, through ToString, are the resource keys passed to Utilities.GetTextFromKey
        /// for the progress cell text, so renaming a member changes which text is looked up.
        /// </summary>
        private enum eKeyProgressState
        {
            KEY_WAITING = 0,
            KEY_INITIALIZING,
            KEY_DOWNLOAD_COMPLETED,
            KEY_STOPPED_BY_USER,
            KEY_WAIT_ERASING_FLASH,
            KEY_DOWNLOAD_STARTING,
            KEY_ARRANGING_FILE_SYSTEM,
            KEY_DOWNLOAD_ERROR,
            KEY_DOWNLOAD_FAMILYID_MISMATCH,
            KEY_DOWNLOAD_CUSTOMERID_MISMATCH
        };


        #endregion constants

        #region private data

        /// <summary>
        /// Holds the reversed, filtered controllers; its order is the row order of dgDeviceList and
        /// the order _DeviceIdxInDownloading walks.
        /// </summary>
        private List<IController> _controllerList;
        private UINetworkManager _uiNetworkManager;
        private int _numDevs;
        private string _FileName;
        private string _FileNamesList;
        private BACnetResourcesManager _rsM;

        /// <summary>
        /// One flag per row, set true only when ServiceCompletedEvent reports success for that
        /// device; the progress callback stops updating a row once its flag is true.
        /// </summary>
        private bool[] _DownloadOkFlags;
        /// <summary>
        /// Row of the device currently being downloaded; starts at 0 and is incremented once per
        /// completion event, so it equals _numDevs after the last device.
        /// </summary>
        private int _DeviceIdxInDownloading;
        /// <summary>
        /// False until the start button passes its checks; decides whether the stop button asks to
        /// abort or simply cancels the form.
        /// </summary>
        private bool _bDownloadStarted;

        private IServicesManager _serviceManager;
        private IObjectManager _objectManager;

        /// <summary>
        /// Set after the user confirms an abort; the next completion event then ends the run and
        /// marks the remaining rows stopped.
        /// </summary>
        private bool _downloadStopped;

        /// <summary>
        /// Chooses between DownloadApplication and DownloadFirmware and selects some progress
        /// texts; only MotorolaFw skips the network profile check.
        /// </summary>
        private eJalberioFileTypeID _downloadFileType = eJalberioFileTypeID.Application;

        private IContainer components = null;
        private PanelEx panelEx1;
        private Button btStop;
        private Button btOk;
        private DataGridView dgDeviceList;
        private PictureBox pictureBox3;
        private PictureBox pictureBox2;
        private PictureBox pictureBox1;

        #endregion

        #region constructor
        public FrmDownloadAppProgress(UINetworkManager uiMngr, IEngineManager engineManager, string FileName, List<IController> controllerList, eJalberioFileTypeID downloadFileType)
        {
            _uiNetworkManager = uiMngr;
            // List.Reverse reorders the caller's list object in place, and that same instance is
            // stored, so the caller sees the reversed order too.
            controllerList.Reverse();
            _controllerList = controllerList;
            _downloadFileType = downloadFileType;

            _serviceManager = engineManager.ServicesManager;
            _objectManager = engineManager.ObjectManager;

            // Both fields hold the same path: _FileName is loaded and downloaded, while
            // _FileNamesList is shown in the title and the notes column.
            _FileNamesList = _FileName = FileName;
            Init();
        }
        #endregion

        private void Init()
        {
            InitializeComponent();

            _rsM = BACnetResourcesManager.Instance();

            _bDownloadStarted = false;

            if (_controllerList != null)
            {
                // Only non-null online controllers get a row, so the download list is kept to the same set.
                _controllerList = _controllerList.Where(c => c != null && c.NetworkStatus == NetworkStatus.Online).ToList();
                // After filtering, the count sizes the parallel flag array and is the end value
                // for _DeviceIdxInDownloading.
                _numDevs = _controllerList.Count;
                _DownloadOkFlags = new bool[_numDevs];
                _DeviceIdxInDownloading = 0;

                for (int i = 0; i < _DownloadOkFlags.Length; i++)
                {
                    _DownloadOkFlags[i] = false;
                }
            }
            else
            {
                MessageBox.Show("ERROR : No Device selected inside FrmDownloadAppProgress constructor");
                Close();
            }


            // The title shows only the text after the last backslash, e.g. "C:\apps\plant.xml"
            // gives "plant.xml"; with no backslash LastIndexOf returns -1 and Substring(0) keeps
            // the whole string.
            int index = _FileNamesList.LastIndexOf("\\");
            this.Text = Utilities.GetTextFromKey(_rsM, "KEY_DWNFRMSTATUS_HEADER") + " : " + _FileNamesList.Substring(index + 1);
            Icon = Icon.FromHandle(Resources.Download.GetHicon());

            // Prepare to show information
            DataGridInitialize();
            btOk.Text = _rsM.GetTextFromKey(eLocalization.KEY_START);
            // The tag, not the localized text, tells HandleOkButton that the next click is a start
            // request.
            btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_START.ToString();
            btOk.ForeColor = Color.Green;
            // btOk's click handler is attached here, whereas btStop's is attached in
            // InitializeComponent.
            btOk.Click += new EventHandler(btOk_Click);

            btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_CANCEL);

            // Rows are added only after the columns exist, since _dataGridAddRow writes cells by
            // index 0 to 4.
            PopulateDataGrid();
            btOk.Focus();

            // Subscribe to Service Events
            _serviceManager.ServiceCompletedEvent += _serviceCompletedEvent;

        }

        #region private functions

        /// <summary>
        /// Builds the five columns in index order; later code addresses cells by these fixed
        /// numbers, so inserting a column shifts every Cells[n] access.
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
            dgDeviceList.Columns[0].Visible = false;

            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[1].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_DEVICE_NAME);
            dgDeviceList.Columns[1].Width = DWN_PRG_DEVICE_NAME_COL_LEN;
            dgDeviceList.Columns[1].ReadOnly = true;

            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[2].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_DEVICE_ADDRESS);
            dgDeviceList.Columns[2].Width = DWN_PRG_DEVICE_ADDRESS_COL_LEN;
            dgDeviceList.Columns[2].ReadOnly = true;

            // DataGridRowSetProgress sets this cell's Value to an integer progress value while
            // downloading and to a localized string in other states, with StringColor giving the
            // text colour.
            DataGridViewProgressBarCell cell = new DataGridViewProgressBarCell();
            DataGridViewColumn newColumn = new DataGridViewColumn(cell);
            dgDeviceList.Columns.Add(newColumn);
            dgDeviceList.Columns[3].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_PROGRESS);
            dgDeviceList.Columns[3].Width = DWN_PRG_PROGRESS_COL_LEN;
            dgDeviceList.Columns[3].ReadOnly = true;

            dgDeviceList.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            dgDeviceList.Columns[4].HeaderText = _rsM.GetTextFromKey(eLocalization.KEY_NOTES);
            dgDeviceList.Columns[4].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dgDeviceList.Columns[4].ReadOnly = true;
        }

        /// <summary>
        /// Appends one row for a controller and fills name, MAC address and the file path in notes;
        /// the progress cell stays empty until a progress state arrives.
        /// </summary>
        private void _dataGridAddRow(IController controller)
        {
            dgDeviceList.Rows.Add();
            Int32 rowIndex = dgDeviceList.Rows.Count - 1;

            dgDeviceList.Rows[rowIndex].Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            // The hidden check box is three-state and set to its indeterminate value 3, so it
            // starts neither checked nor unchecked.
            dgDeviceList.Rows[rowIndex].Cells[0].ReadOnly = true;
            ((DataGridViewCheckBoxCell)dgDeviceList.Rows[rowIndex].Cells[0]).ThreeState = true;
            ((DataGridViewCheckBoxCell)dgDeviceList.Rows[rowIndex].Cells[0]).IndeterminateValue = 3;
            ((DataGridViewCheckBoxCell)dgDeviceList.Rows[rowIndex].Cells[0]).Value = 3;

            dgDeviceList.Rows[rowIndex].Cells[1].Value = controller.Name;
            dgDeviceList.Rows[rowIndex].Cells[1].ReadOnly = true;

            dgDeviceList.Rows[rowIndex].Cells[2].Value = controller.MacAddress;
            dgDeviceList.Rows[rowIndex].Cells[2].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dgDeviceList.Rows[rowIndex].Cells[2].ReadOnly = true;

            dgDeviceList.Rows[rowIndex].Cells[4].Value = _FileNamesList;
            dgDeviceList.Rows[rowIndex].Cells[4].ReadOnly = true;
        }

        /// <summary>
        /// Writes to the row at _DeviceIdxInDownloading and does not read the controller argument,
        /// so a caller that needs another row must move the index first, as ShowStopStatusFromIndex
        /// does.
        /// </summary>
        private void DataGridRowSetProgress(IController controller, ProcedureProgressState State, int ProgressValue)
        {
            int RowIndex = _DeviceIdxInDownloading;

            DataGridViewProgressBarCell cell = (DataGridViewProgressBarCell)dgDeviceList.Rows[RowIndex].Cells[3];
            switch (State)
            {
                case ProcedureProgressState.eWaiting:
                    cell.StringColor = Color.Blue;
                    cell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_WAITING.ToString());
                    break;
                case ProcedureProgressState.eDownloading:
                    // Assigns only when the value changes: a repeated 40 after 40 is skipped,
                    // while the first integer after a text state replaces the text.
                    if ((cell.Value is Int32) == false || (cell.Value is Int32 && (int)cell.Value != ProgressValue))
                    {
                        cell.Value = ProgressValue;
                    }
                    break;
                case ProcedureProgressState.eRestarting:
                    // A restart clears any earlier notes text for this row, such as an error
                    // report.
                    dgDeviceList.Rows[RowIndex].Cells[4].Value = "";
                    cell.StringColor = Color.Black;
                    cell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_INITIALIZING.ToString());
                    break;
                case ProcedureProgressState.eDownloadOK:
                    cell.StringColor = Color.Green;
                    cell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_COMPLETED.ToString());
                    break;
                case ProcedureProgressState.eStopped:
                    cell.StringColor = Color.Red;
                    cell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_STOPPED_BY_USER.ToString());
                    break;
                case ProcedureProgressState.eError:
                    cell.StringColor = Color.Red;
                    cell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_ERROR.ToString());
                    break;
                case ProcedureProgressState.eCheckFamilyIDFailed:
                    cell.StringColor = Color.Red;
                    cell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_FAMILYID_MISMATCH.ToString());
                    break;
                case ProcedureProgressState.eCheckCustomerIDFailed:
                    cell.StringColor = Color.Red;
                    cell.Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_CUSTOMERID_MISMATCH.ToString());
                    break;

                // The same state reads as flash erasing for application files and as file-system
                // arrangement for firmware.
                case ProcedureProgressState.eWaitErasingFlash:
                    cell.StringColor = Color.Black;
                    string strValue = string.Empty;
                    if (_downloadFileType == eJalberioFileTypeID.Application)
                    {
                        strValue = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_WAIT_ERASING_FLASH.ToString());
                    }
                    else
                    {
                        strValue = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_ARRANGING_FILE_SYSTEM.ToString());
                    }

                    cell.Value = strValue;
                    break;
                case ProcedureProgressState.eDownloadStarting:
                    cell.StringColor = Color.Black;
                    cell.Value = _rsM.GetTextFromKey(eLocalization.KEY_DOWNLOAD_STARTING);
                    break;
                // The pairing is reversed here: file-system arrangement for application files,
                // internal firmware update otherwise.
                case ProcedureProgressState.eWaitForFileSystem:
                    cell.StringColor = Color.Black;
                    if (_downloadFileType == eJalberioFileTypeID.Application)
                    {
                        cell.Value = _rsM.GetTextFromKey(eLocalization.KEY_ARRANGING_FILE_SYSTEM);
                    }
                    else
                    {
                        cell.Value = _rsM.GetTextFromKey(eLocalization.KEY_INTERNAL_FW_UPDATING);
                    }
                    break;
                // Any state not listed blanks the cell in black.
                default:
                    cell.StringColor = Color.Black;
                    cell.Value = "";
                    break;
            }
        }

        /// <summary>
        /// Targets row 0 only, setting the notes text and its colour.
        /// </summary>
        private void DataGridRowSetNotes(string Message, Color MessageColor)
        {
            int RowIndex = 0;
            DataGridViewCell cell = dgDeviceList.Rows[RowIndex].Cells[4];
            cell.Style.ForeColor = MessageColor;
            cell.Value = Message;

        }

        /// <summary>
        /// Applies the same null and online tests as Init, so one row is added per entry of
        /// _controllerList, in the same order.
        /// </summary>
        private void PopulateDataGrid()
        {
            foreach (IController controller in _controllerList)
            {
                if (controller != null)
                {
                    if (controller.NetworkStatus == NetworkStatus.Online)
                    {
                        _dataGridAddRow(controller);
                    }
                }
            }
        }

        /// <summary>
        /// Clears every row inside SuspendLayout and ResumeLayout; no rows are added back here.
        /// </summary>
        private void PopulateDataGridExcludingUncheckedDevice()
        {
            SuspendLayout();
            dgDeviceList.Rows.Clear();
            ResumeLayout();
        }

        /// <summary>
        /// Runs after HandleOkButton's checks; the list and progress callback go to the services
        /// manager, which reports each device's end through ServiceCompletedEvent.
        /// </summary>
        private void _startDownload()
        {
            foreach (IController controller in _controllerList)
            {
                DataGridRowSetProgress(controller, ProcedureProgressState.eWaiting, 0);
            }

            // Forces a repaint so the waiting text is visible before the download call.
            dgDeviceList.Refresh();

            // The window close button stays disabled until _serviceCompletedEvent finishes the
            // run.
            CloseButtonUtility.Disable(this);

            btOk.Text = _rsM.GetTextFromKey(eLocalization.KEY_OK);
            // From here btOk carries the OK tag, so its next click closes the form with
            // DialogResult.OK.
            btOk.Tag = eKeyBtText.KEY_PROGRESS_BT_OK.ToString();
            btOk.ForeColor = SystemColors.ControlText;

            if (_downloadFileType == eJalberioFileTypeID.Application)
            {
                _serviceManager.DownloadApplication(_controllerList, _FileName, _OperationServiceProgressCallBack);
            }
            else
            {
                _serviceManager.DownloadFirmware(_controllerList, _FileName, _OperationServiceProgressCallBack);
            }
        }

        /// <summary>
        /// Reports whether the device at the current index has already completed successfully.
        /// </summary>
        private bool _isDownloadTerminated()
        {
            bool IsDeviceTerminated = _DownloadOkFlags[_DeviceIdxInDownloading];
            return IsDeviceTerminated;
        }

        private void CloseForm()
        {
            ReleaseAllResources();
        }

        private void ReleaseAllResources()
        {
            // Unsubscribing stops the services manager from calling into this form once it has
            // closed.
            _serviceManager.ServiceCompletedEvent -= _serviceCompletedEvent;
        }

        private string GetErrorDescription()
        {
            return "";
        }

        /// <summary>
        /// Writes the localized completed text into the notes cell of the given row.
        /// </summary>
        private void ShowFinalizeStatus(int DevIdx)
        {
            dgDeviceList.Rows[DevIdx].Cells[4].Value = Utilities.GetTextFromKey(_rsM, eKeyProgressState.KEY_DOWNLOAD_COMPLETED.ToString());
        }

        private void _setErrorNotes(int DevIdx, string errorReport)
        {
            dgDeviceList.Rows[DevIdx].Cells[4].Value = errorReport;
        }

        /// <summary>
        /// Marks rows from DevIdx to the end as not updated and stopped. Example: with 4 devices
        /// and an abort confirmed during device 1, the index is 2 after its completion, so rows 2
        /// and 3 are marked; after a full run DevIdx equals the count and nothing changes.
        /// </summary>
        private void ShowStopStatusFromIndex(int DevIdx)
        {
            // DataGridRowSetProgress writes to the row at _DeviceIdxInDownloading, so the index is
            // moved to each row in turn and restored afterwards.
            int saveIndex = _DeviceIdxInDownloading;

            for (int i = DevIdx; i < _controllerList.Count; i++)
            {
                _setErrorNotes(i, _rsM.GetTextFromKey(eLocalization.KEY_NOT_UPDATE));
                _DeviceIdxInDownloading = i;
                DataGridRowSetProgress(_controllerList[i], ProcedureProgressState.eStopped, 0);
            }

            _DeviceIdxInDownloading = saveIndex;
        }

        private void _abortOperation()
        {
            // Before the download starts the stop button just cancels and closes; during the
            // download the user must confirm.
            if (_bDownloadStarted)
            {
                MessageBoxButtons buttons = MessageBoxButtons.YesNo;
                MessageBoxIcon icon = MessageBoxIcon.Question;

                DialogResult result = MessageBox.Show(_rsM.GetTextFromKey(eLocalization.KEY_DOWNLOAD_STOP_QUESTION), _rsM.GetTextFromKey(eLocalization.KEY_ABORT_QUESTION), buttons, icon);

                if (result == DialogResult.Yes)
                {
                    // Requests the abort from the services manager; the flag set next makes the
                    // following completion event end the run.
                    _serviceManager.AbortCurrentService();
                    _downloadStopped = true;
                    btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_CANCEL);
                    btStop.Enabled = false;
                }
            }

            else
            {
                this.DialogResult = DialogResult.Cancel;
                Close();
            }
        }

        /// <summary>
        /// Returns true when the file has a NetworkProfiles element below the root containing a
        /// BACnetProfile element, or when the user answers Yes to continuing without one; No
        /// returns false.
        /// </summary>
        private bool _checkApplicationBACnetNetworkProfile()
        {
            bool returnValue = false;
            bool fileWasFound = false;

            XmlDocument doc = new XmlDocument();
            // With XmlResolver null, external resources such as DTDs are not resolved while
            // loading.
            doc.XmlResolver = null;
            // Load is inside the try, so a missing or malformed file falls back to the question
            // below.
            try
            {
                doc.Load(_FileName);

                XmlElement root = doc.DocumentElement;

                // SelectSingleNode with a bare name matches only a direct child of the root, and
                // below it only a direct child of that node.
                XmlNode node = root.SelectSingleNode(XML_ELEM_NETWORK_PROFILES);
                // If NetworkProfiles exists but lacks BACnetProfile, fileWasFound keeps its false
                // start value and the question is still asked.
                if (node != null)
                {
                    node = node.SelectSingleNode(XML_ELEM_BACNET_PROFILE);
                    if (node != null)
                    {
                        fileWasFound = true;
                        returnValue = true;
                    }
                }
                else
                {
                    fileWasFound = false;
                    returnValue = false;
                }
            }
            catch (Exception)
            {
                fileWasFound = false;
                returnValue = false;
            }
            finally
            {
                doc = null;
            }

            // fileWasFound is false in every not-found or load-failure case, so returnValue then
            // comes only from the user's answer.
            if (!fileWasFound)
            {
                DialogResult result = MessageBox.Show(_rsM.GetTextFromKey(eLocalization.KEY_BACNET_NETWORK_PROFILE_NO_DETECTED_QUESTION),
                    _rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.YesNo, MessageBoxIcon.Warning);

                if (result == DialogResult.Yes)
                {
                    returnValue = true;
                }
                else
                {
                    returnValue = false;
                }
            }

            return returnValue;
        }


        #endregion

        #region control handler

        /// <summary>
        /// The button tag selects between btOk's two roles: start the download, or close with OK
        /// after it ends.
        /// </summary>
        private void HandleOkButton(Button bt)
        {
            if ((string)bt.Tag == eKeyBtText.KEY_PROGRESS_BT_START.ToString())
            {

                bool bStartDownloading = false;

                // Motorola firmware files skip the XML profile check; every other type must pass
                // it or be accepted by the user.
                if (_downloadFileType == eJalberioFileTypeID.MotorolaFw)
                {
                    bStartDownloading = true;
                }
                else
                {
                    bStartDownloading = _checkApplicationBACnetNetworkProfile();
                }

                if (bStartDownloading)
                {
                    _bDownloadStarted = true;
                    bt.ForeColor = SystemColors.ControlText;
                    // OK stays disabled until _serviceCompletedEvent re-enables it at the end of
                    // the run.
                    bt.Enabled = false;

                    btStop.Text = _rsM.GetTextFromKey(eLocalization.KEY_STOP);
                    // With a single device, stopping is not offered, so the button is disabled.
                    if (_numDevs == 1)
                    {
                        btStop.Enabled = false;
                    }
                    _startDownload();
                }
                else
                {
                    // Declining the profile question cancels and closes the form without
                    // downloading.
                    this.DialogResult = DialogResult.Cancel;
                    Close();
                }
            }
            else
            {
                this.DialogResult = DialogResult.OK;
                Close();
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
            _abortOperation();
        }

        /// <summary>
        /// Handles one completion per device in list order: records success or an error note for
        /// the current row, refreshes controller icons, then advances the index.
        /// </summary>
        private void _serviceCompletedEvent(object sender, ServiceEventArgs e)
        {
            if (e.OperationStatus == OperationStatus.eSuccess)
            {
                _DownloadOkFlags[_DeviceIdxInDownloading] = true;
                IController currentController = _controllerList[_DeviceIdxInDownloading];
                DataGridRowSetProgress(currentController, ProcedureProgressState.eDownloadOK, 0);
                // On success the controller's device object is selected through the object
                // manager.
                _objectManager.SelectObject(currentController.DeviceObject());
            }
            else
            {
                _DownloadOkFlags[_DeviceIdxInDownloading] = false;

                string strErrorMsg = string.Empty;
                try
                {
                    // The error code is shown as its ReportBacNetStandardError member name; if the
                    // conversion throws, the localized unknown-error text is used.
                    strErrorMsg = ((ReportBacNetStandardError)e.ErrorCode).ToString();
                }
                catch (Exception)
                {
                    strErrorMsg = _rsM.GetTextFromKey(eLocalization.KEY_UNKNOWN_ERROR);
                }

                _setErrorNotes(_DeviceIdxInDownloading, strErrorMsg);
            }

            _uiNetworkManager.UpdateControllersIcon();

            _DeviceIdxInDownloading++;
            // The run ends after the last device or after a confirmed abort; remaining rows are
            // then marked stopped, and the close and OK controls come back.
            if (_numDevs == _DeviceIdxInDownloading || _downloadStopped)
            {
                ShowStopStatusFromIndex(_DeviceIdxInDownloading);
                CloseButtonUtility.Enable(this);
                btOk.Enabled = true;
                btStop.Enabled = false;
                btOk.Focus();
            }
        }
        #endregion control handler

        /// <summary>
        /// Releases the service subscription whenever the form is closing.
        /// </summary>
        private void FrmDownloadAppProgress_FormClosing(object sender, FormClosingEventArgs e)
        {
            CloseForm();
        }
        /// <summary>
        /// Updates the current row from each progress report until that device's success flag is
        /// set.
        /// </summary>
        private void _OperationServiceProgressCallBack(ServiceProgressEventArgs pbea)
        {
            // Any exception is caught and the report is dropped; one example is reading
            // _DownloadOkFlags once _DeviceIdxInDownloading equals _numDevs after the last
            // completion.
            try
            {
                if (_isDownloadTerminated() == false)
                {
                    DataGridRowSetProgress(_controllerList[_DeviceIdxInDownloading], pbea.ServiceProgressState, pbea.ProgressValue);
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Gives the OK button focus when the form first appears.
        /// </summary>
        private void FrmDownloadAppProgress_Shown(object sender, EventArgs e)
        {
            btOk.Focus();
        }

        /// <summary>
        /// Disposes designer components when called with disposing true, then defers to
        /// Form.Dispose.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out three header pictures across the top 75 pixels, the anchored grid below them
        /// and the two buttons at the bottom right; it also wires the btStop, Shown and FormClosing
        /// handlers.
        /// </summary>
        private void InitializeComponent()
        {
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            this.panelEx1 = new PanelEx();
            this.pictureBox3 = new PictureBox();
            this.pictureBox2 = new PictureBox();
            this.pictureBox1 = new PictureBox();
            this.dgDeviceList = new DataGridView();
            this.btOk = new Button();
            this.btStop = new Button();
            this.panelEx1.SuspendLayout();
            ((ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((ISupportInitialize)(this.dgDeviceList)).BeginInit();
            this.SuspendLayout();
            // 
            // panelEx1
            // 
            this.panelEx1.CanvasColor = SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this.pictureBox3);
            this.panelEx1.Controls.Add(this.pictureBox2);
            this.panelEx1.Controls.Add(this.pictureBox1);
            this.panelEx1.Controls.Add(this.dgDeviceList);
            this.panelEx1.Controls.Add(this.btOk);
            this.panelEx1.Controls.Add(this.btStop);
            this.panelEx1.Dock = DockStyle.Fill;
            this.panelEx1.Location = new Point(0, 0);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new Size(842, 423);
            this.panelEx1.Style.Alignment = StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.BackgroundImagePosition = eBackgroundImagePosition.Tile;
            this.panelEx1.Style.ForeColor.ColorSchemePart = eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 0;
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            this.pictureBox3.Image = Resources._03_ToolName;
            this.pictureBox3.Location = new Point(572, 0);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new Size(270, 75);
            this.pictureBox3.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 5;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
            this.pictureBox2.Image = Resources._02_ResizableArea;
            this.pictureBox2.Location = new Point(208, 0);
            this.pictureBox2.MinimumSize = new Size(30, 75);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new Size(365, 75);
            this.pictureBox2.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 4;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = Resources._01_Logo;
            this.pictureBox1.Location = new Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new Size(210, 75);
            this.pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 3;
            this.pictureBox1.TabStop = false;
            // 
            // dgDeviceList
            // 
            this.dgDeviceList.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
            this.dgDeviceList.BackgroundColor = Color.White;
            this.dgDeviceList.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = SystemColors.Window;
            dataGridViewCellStyle1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = SystemColors.Window;
            dataGridViewCellStyle1.SelectionForeColor = SystemColors.ControlText;
            dataGridViewCellStyle1.WrapMode = DataGridViewTriState.False;
            this.dgDeviceList.DefaultCellStyle = dataGridViewCellStyle1;
            this.dgDeviceList.GridColor = Color.LightGray;
            this.dgDeviceList.Location = new Point(12, 95);
            this.dgDeviceList.Name = "dgDeviceList";
            this.dgDeviceList.Size = new Size(818, 261);
            this.dgDeviceList.TabIndex = 0;
            // 
            // btOk
            // 
            this.btOk.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btOk.Location = new Point(674, 388);
            this.btOk.Name = "btOk";
            this.btOk.Size = new Size(75, 23);
            this.btOk.TabIndex = 0;
            this.btOk.Text = "btOk";
            this.btOk.UseVisualStyleBackColor = true;
            // 
            // btStop
            // 
            this.btStop.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btStop.Location = new Point(755, 388);
            this.btStop.Name = "btStop";
            this.btStop.Size = new Size(75, 23);
            this.btStop.TabIndex = 1;
            this.btStop.Text = "btStop";
            this.btStop.UseVisualStyleBackColor = true;
            this.btStop.Click += new EventHandler(this.btAbort_Click);
            // 
            // FrmDownloadAppProgress
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(842, 423);
            this.Controls.Add(this.panelEx1);
            this.MinimizeBox = false;
            this.MinimumSize = new Size(550, 250);
            this.Name = "FrmDownloadAppProgress";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Shown += new EventHandler(this.FrmDownloadAppProgress_Shown);
            this.FormClosing += new FormClosingEventHandler(this.FrmDownloadAppProgress_FormClosing);
            this.panelEx1.ResumeLayout(false);
            ((ISupportInitialize)(this.pictureBox3)).EndInit();
            ((ISupportInitialize)(this.pictureBox2)).EndInit();
            ((ISupportInitialize)(this.pictureBox1)).EndInit();
            ((ISupportInitialize)(this.dgDeviceList)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
