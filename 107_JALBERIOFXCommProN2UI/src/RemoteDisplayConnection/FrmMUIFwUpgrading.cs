/*
 * Runs a firmware upgrade on one device reached through a network interface and shows its progress
 * in a dialog. The constructors probe a single address through the interface, keep the device that
 * answered, and fill the labels and localized texts from the resource manager. If no device was
 * found, the Shown handler disables Start. Start builds a download object for the chosen mode and
 * runs it on a worker thread, whose percent and status callbacks marshal onto the UI thread to
 * move the bar and append timestamped history lines. After a successful run Start becomes an OK
 * button, and closing is refused while a download is still running.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.UI.Forms;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Firmware;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.IO.Ports;
using System.Threading;

namespace JALBERIO.FXCommProN2.UI.RemoteDisplayConnection
{
    public partial class FrmMUIFwUpgrading : System.Windows.Forms.Form
    {
        #region fields
        /// <summary>
        /// The mode decides how _InitializeNetworkDevice probes the device and which download
        /// factory btStart_Click calls. Only the two non-MUI modes pause client polling while the
        /// download runs.
        /// </summary>
        public enum eFwUpgradingMode{FwStandardMode, FwMuiMode, FwRecoveryMode}

        /// <summary>
        /// These delegates let each UI-updating method call itself again through Control.Invoke
        /// when the download thread calls it.
        /// </summary>
        private delegate void AddHistoryCallBack(eFirmwareDownloadingResult downResult, string message);
        private delegate void AddPercentCallBack(float pct);
        private delegate void ResetFormCallback(bool withHistory);
        private delegate void SetFinalStatusCallback();
        
        /// <summary>
        /// Localized texts, each looked up by a key equal to its field name. They are used for
        /// history lines, message boxes and the final caption of Start.
        /// </summary>
        private string _ML_Ok;
        private string _ML_CantOpenDevice;
        private string _ML_KernelMissing;
        private string _ML_ProcedureMissing;
        private string _ML_GenericError;
        private string _ML_AskForcedCloseConfirm;

        private System.Resources.ResourceManager _rsm;
        private IN2NetworkInterface _networkInterface;
        private IN2Client _client;
        private eFwDeviceFamily _deviceFamily;
        private string _fileFw;
        /// <summary>
        /// The three-argument constructor leaves this at 0 until probing. Probing overwrites it
        /// with the address that answered, which the address label then shows.
        /// </summary>
        private byte _deviceAddress;
        private eFwUpgradingMode _upgradeMode;
        private bool _bootProtected;
        private bool _kernelMissing;
        private bool _displayCalMissing;
        /// <summary>
        /// Set to true when probing begins and cleared only when the interface accepts a device.
        /// FrmMUIFwUpgrading_Shown reads it to disable Start.
        /// </summary>
        private bool _errorOpeningDevice;
        private IN2NetworkDevice _networkDevice;
        /// <summary>
        /// Set only after Update returns without throwing. It turns Start into a close-with-OK
        /// button and lets FormClosing accept the close.
        /// </summary>
        private bool _downloadTerminated;
        /// <summary>
        /// Float total of the percent increments. It keeps the fractions that the int
        /// ProgressBar.Value drops: four calls of 0.4 reach 1.6, while the bar shows 1.
        /// </summary>
        private float _pBarValue;
        #endregion

        #region constructor & initialization
        /// <summary>
        /// Same as the overload below with bootProtected passed as false.
        /// </summary>
        public FrmMUIFwUpgrading(System.Drawing.Icon frmIcon, 
            string Caption, 
            System.Resources.ResourceManager rsm,            
            IN2NetworkInterface netInterface,
            IN2Client client,
            eFwDeviceFamily deviceFamily,
            String FileFw,
            byte DeviceAddress,
            eFwUpgradingMode upgradeMode)
        {
            _FrmMUIFwUpgrading(frmIcon, Caption,rsm, netInterface, client, deviceFamily, FileFw, DeviceAddress, upgradeMode, false);
        }
        /// <summary>
        /// bootProtected is stored here and later passed only to the recovery and standard download
        /// factories.
        /// </summary>
        public FrmMUIFwUpgrading(System.Drawing.Icon frmIcon,
            string Caption,
            System.Resources.ResourceManager rsm,
            IN2NetworkInterface netInterface,
            IN2Client client,
            eFwDeviceFamily deviceFamily,
            String FileFw,
            byte DeviceAddress,
            eFwUpgradingMode upgradeMode,
            bool bootProtected)
        {
            _FrmMUIFwUpgrading(frmIcon, Caption, rsm, netInterface, client, deviceFamily, FileFw, DeviceAddress, upgradeMode, bootProtected);
        }
        /// <summary>
        /// The display reached through its own connection: the device is probed in MUI mode, and its
        /// family gives the display firmware file.
        /// </summary>
        public FrmMUIFwUpgrading(IN2NetworkInterface netInterface,
            System.Resources.ResourceManager rsm,
            IN2Client client)
        {
            InitializeComponent();
            _rsm = rsm;
            _networkInterface = netInterface;
            _client = client;
            _upgradeMode = eFwUpgradingMode.FwMuiMode;
            // Probing has to come first because the device family is read from the probed device.
            // Because _deviceAddress is still 0 in this constructor, MUI probing tries address 1.
            // If no device answered, the family falls back to unknown.
            _InitializeNetworkDevice();
            _deviceFamily = _networkDevice != null ? FwUtils.ReadDeviceFamily(_networkDevice) : eFwDeviceFamily.eFX_Family_Unknown;
            // The firmware file name depends on the family, so this step has to follow the family
            // lookup.
            _fileFw = FwUtils.FwDisplayKernelAllFile(_deviceFamily);
            // Unlike the other constructors, this one takes the caption from resources and sets no
            // icon.
            Utils.SetFormTextFromResx(_rsm, this);
            _InitializeControls();
            _InitializeMultilanguageConsts();
            this.StartPosition = FormStartPosition.CenterScreen;
        }
        /// <summary>
        /// Shared body of the two parameterized constructors. All fields are assigned before
        /// _InitializeNetworkDevice runs, because probing reads _upgradeMode and _deviceAddress and
        /// may overwrite _deviceAddress.
        /// </summary>
        private void _FrmMUIFwUpgrading(System.Drawing.Icon frmIcon, 
            string Caption,
            System.Resources.ResourceManager rsm,            
            IN2NetworkInterface netInterface,
            IN2Client client,
            eFwDeviceFamily deviceFamily,
            String FileFw,
            byte DeviceAddress,
            eFwUpgradingMode upgradeMode,
            bool bootProtected)
        {
            InitializeComponent();
            this.Icon = frmIcon;
            this.Text = Caption;
            _rsm = rsm;
            _networkInterface = netInterface;
            _client = client;
            _deviceFamily = deviceFamily;
            _fileFw = FileFw;
            _deviceAddress = DeviceAddress;
            _upgradeMode = upgradeMode;
            _bootProtected = bootProtected;
            _InitializeNetworkDevice();
            _InitializeControls();
            _InitializeMultilanguageConsts();
            this.StartPosition = FormStartPosition.CenterScreen;
        }
        /// <summary>
        /// Reads _deviceFamily, _deviceAddress and _fileFw, so it must run after they are set and
        /// after probing. The percent label stays hidden until a status whose name ends in
        /// InProgress arrives.
        /// </summary>
        private void _InitializeControls()
        {
            Utils.SetFormControlTextFromResx(_rsm, this, this.btStart);
            Utils.SetFormControlTextFromResx(_rsm, this, this.btCancel);
            Utils.SetFormControlTextFromResx(_rsm, this, this.lblDeviceType);
            Utils.SetFormControlTextFromResx(_rsm, this, this.lblAddress);
            Utils.SetFormControlTextFromResx(_rsm, this, this.lblFileFw);
            this.pBar.Minimum = 0;
            this.pBar.Maximum = 100;
            this.pBar.Value = 0;
            _pBarValue = 0;
            this.lblDeviceTypeValue.Text = Utils.GetDeviceDescription(_rsm, _deviceFamily);
            this.lblAddressValue.Text = _deviceAddress.ToString();
            this.lblFileFwValue.Text = _fileFw;
            this.btStart.Enabled = true;
            this.btCancel.Enabled = true;
            this.txtHistory.ReadOnly = true;
            this.txtHistory.Text = String.Empty;
            this.lblPct.Visible = false;
            this.lblPct.Text = String.Empty;
        }
        private void _InitializeMultilanguageConsts()
        {
            _ML_Ok = Utils.GetFormConstFromResx(_rsm, this, "_ML_Ok");
            _ML_CantOpenDevice = Utils.GetFormConstFromResx(_rsm, this, "_ML_CantOpenDevice");
            _ML_KernelMissing = Utils.GetFormConstFromResx(_rsm, this, "_ML_KernelMissing");
            _ML_ProcedureMissing = Utils.GetFormConstFromResx(_rsm, this, "_ML_ProcedureMissing");
            _ML_GenericError = Utils.GetFormConstFromResx(_rsm, this, "_ML_GenericError");
            _ML_AskForcedCloseConfirm = Utils.GetFormConstFromResx(_rsm, this, "_ML_AskForcedCloseConfirm");
        }
        /// <summary>
        /// Probes exactly one address, because minAddrTest and maxAddrTest are always equal. MUI
        /// mode turns address 0 into 1 and asks for boot protection. Recovery mode asks for boot
        /// protection and a connection check. Standard mode asks for neither.
        /// </summary>
        private void _InitializeNetworkDevice()
        {
            _errorOpeningDevice = true;
            byte minAddrTest = _deviceAddress;
            byte maxAddrTest = _deviceAddress;
            bool checkConnection = false;
            bool bootProtected = false;
            switch (_upgradeMode)
            {
                case eFwUpgradingMode.FwMuiMode:
                    if (_deviceAddress == 0)
                    {
                        minAddrTest = 1;
                        maxAddrTest = 1;
                    }
                    bootProtected = true;
                    break;
                case eFwUpgradingMode.FwRecoveryMode:
                    checkConnection = true;
                    bootProtected = true;
                    break;
            }
            // A byte counter wraps from 255 to 0 on ++. Without the break on maxAddrTest, a range
            // ending at 255 would never end.
            for (Byte addr = minAddrTest;addr <= maxAddrTest;addr++)
            {
                bool deviceAdded = _networkInterface.AddDeviceByAddress(addr,1000,bootProtected, checkConnection);
                if (deviceAdded)
                {
                    _errorOpeningDevice = false;
                    _deviceAddress = addr;
                    // Takes the device from the interface's collection whose logical address
                    // equals the probed one. If no entry matches, _networkDevice is left unchanged
                    // even though the probe counted as a success.
                    foreach (IN2NetworkDevice o in _networkInterface.Devices)
                    {
                        if (addr == Convert.ToByte(((INetworkDevice)o).LogicalAddress))
                        {
                            _networkDevice = o;
                            break;
                        }
                    }
                    break;
                }
                if (addr == maxAddrTest)
                {
                    break;
                }
            }
        }
        #endregion

        #region private/internal methods
        /// <summary>
        /// Runs on the worker thread started by btStart_Click, so its parameter is an object and
        /// every UI update goes through the Invoke-aware helpers. Client polling is stopped only in
        /// non-MUI modes. The finally block restarts it on every exit, including exceptions.
        /// </summary>
        private void _DownloadFw(object fwDwn)
        {
            try
            {
                try
                {
                    IFxFwDownload FwDwn = (IFxFwDownload)fwDwn;
                    if (_upgradeMode != eFwUpgradingMode.FwMuiMode)
                    {
                        _client.StopDevicesPolling();
                        _client.StopWatchPolling();
                    }
                    FwDwn.Update(_networkDevice);
                    // The completion status goes to history before _downloadTerminated is set.
                    // _SetFinalStatus follows, so the Start button that it re-enables already acts
                    // as the OK button.
                    _DelegateStatus(eFirmwareDownloadingResult.DownloadOperationOK);
                    _downloadTerminated = true;
                    _SetFinalStatus();
                }
                catch (FxFwException ex)
                {
                    // Each known failure type logs its own localized text and shows it. Any other
                    // FxFwException, and any other exception type (see the bare catch), falls back
                    // to the generic error text.
                    switch (ex.ExceptionType)
                    {
                        case eFxFwExceptionType.MissingKernelFile:
                            _AddHistory(eFirmwareDownloadingResult.Aborted, _ML_KernelMissing);
                            MessageBox.Show(_ML_KernelMissing, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            break;
                        case eFxFwExceptionType.ProcedureNotAvailable:
                            _AddHistory(eFirmwareDownloadingResult.Aborted, _ML_ProcedureMissing);
                            MessageBox.Show(_ML_ProcedureMissing, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            break;
                        default:
                            _AddHistory(eFirmwareDownloadingResult.Aborted, _ML_GenericError);
                            MessageBox.Show(_ML_GenericError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            break;
                    }
                    // Passing false keeps the history log, so the steps before the failure stay
                    // visible.
                    _ResetForm(false);
                }
                catch
                {
                    _AddHistory(eFirmwareDownloadingResult.Aborted, _ML_GenericError);
                    MessageBox.Show(_ML_GenericError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    _ResetForm(false);
                }
            }
            finally
            {
                if (_upgradeMode != eFwUpgradingMode.FwMuiMode)
                {
                    _client.StartDevicesPolling();
                    _client.StartWatchPolling();
                }
            }
        }
        /// <summary>
        /// Called only after success. It re-enables Start with the OK caption and leaves Cancel
        /// disabled, so the dialog can be left through Start or the title-bar close box.
        /// </summary>
        private void _SetFinalStatus()
        {
            if (this.InvokeRequired)
            {
                SetFinalStatusCallback callback = new SetFinalStatusCallback(_SetFinalStatus);
                this.Invoke(callback, new object[] {});
            }
            else
            {
                this.btStart.Text = _ML_Ok;
                this.btStart.Enabled = true;
                CloseButtonUtility.Enable(this);
            }
        }
        /// <summary>
        /// Used after a failure. It re-enables Cancel and the close box but leaves Start disabled,
        /// so this dialog does not start a second attempt.
        /// </summary>
        private void _ResetForm(bool withHistory)
        {
            if (this.InvokeRequired)
            {
                ResetFormCallback callback = new ResetFormCallback(_ResetForm);
                this.Invoke(callback, new object[] { withHistory });
            }
            else
            {
                this.pBar.Value = 0;
                _pBarValue = 0;
                this.btCancel.Enabled = true;
                this.btStart.Enabled = false;
                CloseButtonUtility.Enable(this);
                if (withHistory)
                {
                    this.txtHistory.Text = String.Empty;
                }
            }
        }
        /// <summary>
        /// Appends one "HH:mm:ss: message" line to the history. The bar and the percent label stay
        /// visible only while the status name ends in "InProgress", compared case-insensitively.
        /// </summary>
        private void _AddHistory(eFirmwareDownloadingResult downResult, string message)
        {
            if (this.InvokeRequired)
            {
                AddHistoryCallBack callback = new AddHistoryCallBack(_AddHistory);
                this.Invoke(callback, new object[] {downResult, message});
            }
            else
            {
                string r = downResult.ToString();
                this.txtHistory.Text = (this.txtHistory.Text + (DateTime.Now.ToString("HH:mm:ss") + (": " + (message + "\r\n"))));
                this.txtHistory.SelectionLength = 0;
                // The length check avoids a Substring exception on short names. For example
                // "Aborted" has 7 characters, fewer than 10, so the bar and label are hidden.
                if (((r.Length >= "InProgress".Length) && (r.Substring((r.Length - "InProgress".Length), "InProgress".Length).ToUpper() == "InProgress".ToUpper())))
                {
                    this.pBar.Visible = true;
                    this.lblPct.Visible = true;
                }
                else
                {
                    this.pBar.Visible = false;
                    this.lblPct.Visible = false;
                }
            }
        }
        /// <summary>
        /// pct is an increment, not an absolute value, and the running total is clamped to 0..100.
        /// For example, 98.5 plus 3 gives 101.5, which is clamped so the bar and label both show
        /// 100. Within range the bar truncates and the label rounds: 37.6 shows 37 on the bar and
        /// "38%" on the label.
        /// </summary>
        private void _AddPercent(float pct)
        {
            if (this.InvokeRequired)
            {
                AddPercentCallBack callback = new AddPercentCallBack(_AddPercent);
                this.Invoke(callback, new object[] { pct});
            }
            else
            {
                _pBarValue += pct;
                if (_pBarValue > 100)
                {
                    this.pBar.Value = 100;
                    _pBarValue = 100;
                }
                else if (_pBarValue < 0)
                {
                    this.pBar.Value = 0;
                    _pBarValue = 0;
                }
                else
                {
                    this.pBar.Value = (int)_pBarValue;
                }
                lblPct.Text = _pBarValue.ToString("0") + "%";
                // The percent label sits over the bar area in the designer layout. Sending the bar
                // back keeps the label drawn on top.
                pBar.SendToBack();
            }
        }
        /// <summary>
        /// Progress callback passed to the download factories. It forwards to _AddPercent, which
        /// handles the thread switch.
        /// </summary>
        private void _DelegatePercent(float pct)
        {
            _AddPercent(pct);
        }
        /// <summary>
        /// Turns a download status into a localized text by looking up the resource key of the
        /// matching progress-state name. Terminating, ErrorDuringReset and Aborted share the
        /// Terminating text, and DownloadOperationOK uses Completed. A status that is not listed
        /// shows its raw enum name.
        /// </summary>
        private void _DelegateStatus(eFirmwareDownloadingResult status) 
        {
            string msg = String.Empty;            
            switch (status)
            {
                case eFirmwareDownloadingResult.Terminating:
                    msg = Utils.GetGenericConstFromResx(_rsm,eFxFwDwnProgressStateResx.Terminating.ToString());
                    break;
                case eFirmwareDownloadingResult.ErrorDuringReset:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.Terminating.ToString());
                    break;
                case eFirmwareDownloadingResult.Init:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.Init.ToString());
                    break;
                case eFirmwareDownloadingResult.DeviceRestarting:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.Restarting.ToString());
                    break;
                case eFirmwareDownloadingResult.StartingDevice:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.StartingDevice.ToString());
                    break;
                case eFirmwareDownloadingResult.ReadFw:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.ReadFw.ToString());
                    break;
                case eFirmwareDownloadingResult.CreateFwDwn:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.CreateFwDwn.ToString());
                    break;
                case eFirmwareDownloadingResult.OpeningDevice:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.OpeningDevice.ToString());
                    break;
                case eFirmwareDownloadingResult.ReadBootFwVersion:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.ReadBootFwVersion.ToString());
                    break;
                case eFirmwareDownloadingResult.ReadTargetCfgVersion:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.ReadTargetCfgVersion.ToString());
                    break;
                case eFirmwareDownloadingResult.ReadCfg:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.ReadCfg.ToString());
                    break;
                case eFirmwareDownloadingResult.AcknowledgingSave:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.AcknowledgingSave.ToString());
                    break;
                case eFirmwareDownloadingResult.SavingConfigBackup:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.SavingConfigBackup.ToString());
                    break;
                case eFirmwareDownloadingResult.CreatingRestartCheck:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.CreatingRestartCheck.ToString());
                    break;
                case eFirmwareDownloadingResult.Download:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.Download.ToString());
                    break;
                case eFirmwareDownloadingResult.DownloadCheck:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.DownloadCheck.ToString());
                    break;
                case eFirmwareDownloadingResult.Ready:                    
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.Ready.ToString());
                    break;
                case eFirmwareDownloadingResult.DownloadOperationOK:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.Completed.ToString());
                    break;
                case eFirmwareDownloadingResult.Aborted:
                    msg = Utils.GetGenericConstFromResx(_rsm, eFxFwDwnProgressStateResx.Terminating.ToString());
                    break;
                default:
                    msg = status.ToString();
                    break;
            }
            _AddHistory(status, msg);
        }
        #endregion

        #region controls handlers
        /// <summary>
        /// Start has two roles. Once _downloadTerminated is set, it closes the dialog with OK.
        /// Otherwise it clears the log and progress, builds the download for the current mode, and
        /// runs it on a new thread.
        /// </summary>
        private void btStart_Click(object sender, System.EventArgs e)
        {
            if (_downloadTerminated)
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
            else
            {
                IFxFwDownload fwDwn = null;
                // Disabling Cancel matters beyond the UI: FormClosing treats a disabled Cancel
                // with no finished download as a running download and refuses to close.
                this.btCancel.Enabled = false;
                this.btStart.Enabled = false;
                this.txtHistory.Text = String.Empty;
                this.pBar.Value = 0;
                _pBarValue = 0;
                switch (_upgradeMode)
                {
                    case eFwUpgradingMode.FwMuiMode:
                        // The display download takes no bootProtected value and no out flags. Only
                        // the recovery and standard factories write _kernelMissing and
                        // _displayCalMissing.
                        fwDwn = FxFwDownloadDirector.CreateFwDisplayDownload(_deviceFamily, 
                            new FxFwDownloadDelegatePercent(_DelegatePercent), 
                            new FxFwDownloadDelegateStatus(_DelegateStatus),
                            _networkDevice, _fileFw);
                        break;
                    case eFwUpgradingMode.FwRecoveryMode:
                        fwDwn = FxFwDownloadDirector.CreateFwDownload(_deviceFamily,
                            new FxFwDownloadDelegatePercent(_DelegatePercent),
                            new FxFwDownloadDelegateStatus(_DelegateStatus),
                            _networkDevice, _fileFw, _bootProtected, out _kernelMissing, out _displayCalMissing);
                        break;
                    case eFwUpgradingMode.FwStandardMode:
                        fwDwn = FxFwDownloadDirector.CreateFwDownload(
                            new FxFwDownloadDelegatePercent(_DelegatePercent),
                            new FxFwDownloadDelegateStatus(_DelegateStatus),
                            _networkDevice, _fileFw, _bootProtected, out _kernelMissing, out _displayCalMissing);
                        break;
                }
                ParameterizedThreadStart pts = new ParameterizedThreadStart(_DownloadFw);
                Thread t = new Thread(pts);
                t.Start(fwDwn);
                // The close box is disabled after the thread starts. It is turned back on by
                // _SetFinalStatus on success or by _ResetForm on failure.
                CloseButtonUtility.Disable(this);
            }
        }
        /// <summary>
        /// Shown runs after the constructor has probed, so a failed probe is reported only once the
        /// dialog is visible. The address label then reads "None".
        /// </summary>
        private void FrmMUIFwUpgrading_Shown(object sender, EventArgs e)
        {
            if (_errorOpeningDevice)
            {
                this.btStart.Enabled = false;
                this.lblAddressValue.Text = "None";
                MessageBox.Show(_ML_CantOpenDevice, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        private void btCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
        /// <summary>
        /// DialogResult defaults to Cancel and becomes OK only after a successful download. The
        /// close is cancelled while a download is running. When the close is allowed, the probed
        /// device is removed from the interface's collection and disposed.
        /// </summary>
        private void FrmMUIFwUpgrading_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            if (!_downloadTerminated && this.btCancel.Enabled == false)
            {
                e.Cancel = true;
            }
            else if (_downloadTerminated)
            {
                this.DialogResult = DialogResult.OK;
            }
            if (!e.Cancel)
            {
                _networkInterface.Devices.Remove(_networkDevice);
                if (_networkDevice != null)
                {
                    _networkDevice.Dispose();
                }
            }
        }
        /// <summary>
        /// Calls the form's Dispose(), which runs the Dispose(bool) override that releases
        /// components.
        /// </summary>
        private void FrmMUIFwUpgrading_FormClosed(object sender, FormClosedEventArgs e)
        {
            base.Dispose();
        }
        #endregion
    }
}
