using System;
using System.IO;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Text;
using System.Threading;
using System.Windows.Forms;

using JALBERIO.CommPro;
using JALBERIO.CommPro.UI.Layout;

using JALBERIO.FXCommProN2;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Session;

using JALBERIO.FXCommProN2.Plugin;

using JALBERIO.FXCommProN2.Skin;
using System.Resources;

using JALBERIO.FXCommProN2.UI.FirmwareRecovery;

namespace JALBERIO.FXCommProN2.UI
{
	/// <summary>
	/// Main window. The fields below hold the client, the six view managers and the item lists that
	/// the enum values index; FxCommProInit fills most of them, so they are null until the Load
	/// event has run.
	/// </summary>
	public class MainUI : System.Windows.Forms.Form
	{
        /// <summary>
        /// Relative paths of the device compatibility file handed to the N2Client constructor.
        /// FxCommProInit appends the longer one to _dbDataPath when _detectXMLDBPath found the
        /// folder through the XMLDB setting, and the short one when it found the Data folder under
        /// the base directory.
        /// </summary>
        private const string FXDEVICE_COMP_FILE_PATH_DEBUG = "\\Configurations\\CommPro\\FxDeviceCompatibility.xml";
        private const string FXDEVICE_COMP_FILE_PATH = "\\FxDeviceCompatibility.xml";

		#region Private Constants

        /// <summary>
        /// Resource keys: each value equals its own name and is looked up through _rsM.GetString or
        /// Utils.GetTextFromKey, so renaming a constant without renaming the resource entry breaks
        /// the lookup of its text.
        /// </summary>
        private const string KEY_MSGBOX_PROFILE_MISMATCH = "KEY_MSGBOX_PROFILE_MISMATCH";
        private const string KEY_MSGBOX_NO_PROFILE = "KEY_MSGBOX_NO_PROFILE";
        private const string KEY_MSGBOX_ERROR = "KEY_MSGBOX_ERROR";
        private const string KEY_MSGBOX_WAIT_FOR_REDIAL = "KEY_MSGBOX_WAIT_FOR_REDIAL";
        private const string KEY_MSGBOX_CONNECTION_LOST = "KEY_MSGBOX_CONNECTION_LOST";
        private const string KEY_MSGBOX_SAVE_TEMPLATE_TITLE = "KEY_MSGBOX_SAVE_TEMPLATE_TITLE";
        private const string KEY_MSGBOX_SAVE_TEMPLATE_TEXT = "KEY_MSGBOX_SAVE_TEMPLATE_TEXT";

        /// <summary>
        /// Keys for the download and file selection dialogs; the upload title key is passed
        /// together with _rsM to frmFileSelection rather than looked up here.
        /// </summary>
        private const string KEY_DWN_PRG_ERR_IO = "KEY_DWN_PRG_ERR_IO";
        private const string KEY_FILESEL_TITLE_DOWNLOAD = "KEY_FILESEL_TITLE_DOWNLOAD";
        private const string KEY_FILESEL_TITLE_UPLOAD = "KEY_FILESEL_TITLE_UPLOAD";
        private const string KEY_FILESEL_TITLE_DOWNLOAD_FW = "KEY_FILESEL_TITLE_DOWNLOAD_FW";

        /// <summary>
        /// Logger line keys for subnets. The OK, cancelled, failed and close lines are built as
        /// device name plus the looked-up text; the request line puts the text first and the name
        /// after it.
        /// </summary>
        private const string KEY_LOGGER_OPENSUBNET_REQUEST = "KEY_LOGGER_OPENSUBNET_REQUEST";
        private const string KEY_LOGGER_OPENSUBNET_OK = "KEY_LOGGER_OPENSUBNET_OK";
        private const string KEY_LOGGER_OPENSUBNET_CANCELLED = "KEY_LOGGER_OPENSUBNET_CANCELLED";
        private const string KEY_LOGGER_OPENSUBNET_FAILED = "KEY_LOGGER_OPENSUBNET_FAILED";
        private const string KEY_LOGGER_CLOSESUBNET = "KEY_LOGGER_CLOSESUBNET";

        private const string KEY_LOGGER_START_APP = "KEY_LOGGER_START_APP";
        private const string KEY_LOGGER_STOP_APP = "KEY_LOGGER_STOP_APP";

        /// <summary>
        /// SENT is logged per device by _UIOperationSendTimeSynchToSelectedDevices when the request
        /// goes out; OK and ERROR are logged by _client_OperationResultEvent once the result
        /// arrives.
        /// </summary>
        private const string KEY_LOGGER_TIMESYNCH_SENT = "KEY_LOGGER_TIMESYNCH_SENT";
        private const string KEY_LOGGER_TIMESYNCH_OK = "KEY_LOGGER_TIMESYNCH_OK";
        private const string KEY_LOGGER_TIMESYNCH_ERROR = "KEY_LOGGER_TIMESYNCH_ERROR";

        /// <summary>
        /// Warning shown by IsDetachRequired when a selected pass-through device is still attached.
        /// </summary>
        private const string KEY_PASSTHROUGH_DETACH_NEEDED= "KEY_PASSTHROUGH_DETACH_NEEDED";

		/// <summary>
		/// Subfolder under the program's base directory that _detectXMLDBPath tries first.
		/// </summary>
		private const string XML_DATA_PATH = "Data";
		/// <summary>
		/// Serves two roles: the sleep in milliseconds between congestion bar updates, and the
		/// occupancy percentage at which SetWorkerBarValue blocks operations.
		/// </summary>
		private const int WORKER_SATURATION_VALUE = 100;
		private const int WORKER_SATURATION_MAXVAL_HIST = 15;


		/// <summary>
		/// Title key of the scanning dialog; ScanByRange appends the address range to the looked-up
		/// text.
		/// </summary>
		private const string KEY_SCANNING_FORM_NAME = "KEY_SCANNING_FORM_NAME";

        /// <summary>
        /// Every menu item is named MENU_BAR_ITEM_PREFIX plus its key and every toolbar button
        /// TOOL_BAR_ITEM_PREFIX plus its key; MenuOrToolBarItemClicked strips the prefix to get
        /// back the enum name it compares against.
        /// </summary>
        private const string MENU_BAR_ITEM_PREFIX = "_mnuBar";
        private const string TOOL_BAR_ITEM_PREFIX = "_toolBar";
        /// <summary>
        /// Tooltip keys of the logger save and clear buttons built in _CreateFxCommProStatusBar.
        /// </summary>
        private const string KEY_LOGGER_SAVE = "KEY_LOGGER_SAVE";
        private const string KEY_LOGGER_CLEAR = "KEY_LOGGER_CLEAR";

		#endregion

		#region Enumerations

        /// <summary>
        /// Values are indexes into _MenuBar and must follow the order in which
        /// _CreateFxCommProMenuBar adds the top items; each name is also the resource key of the
        /// item's text.
        /// </summary>
        private enum eMnuBar : int
        {
            KEY_MNUBAR_FILE = 0,
            KEY_MNUBAR_CONNECTION = 1,
            KEY_MNUBAR_NETWORK = 2,
            KEY_MNUBAR_TOOLS = 3,
            KEY_MNUBAR_VIEW = 4,
            KEY_MNUBAR_ABOUT = 5,
        }

        /// <summary>
        /// The sub-menu enums give indexes into SubItems of their top item, in the order
        /// _CreateFxCommProMenuBar adds them, and their names double as item keys and text keys.
        /// Reordering one without the other makes _MnuBar_SetSubMenuItemStatus switch the wrong
        /// entry.
        /// </summary>
        private enum eMnuBarAbout : int
        {
            KEY_MNUBAR_ABOUT_ABOUT = 0,
        }

        private enum eMnuBarConnection : int
        {
            KEY_MNUBAR_CONNECTION_OPEN = 0,
            KEY_MNUBAR_CONNECTION_CLOSE = 1,
        }

        /// <summary>
        /// Only compared by name in MenuOrToolBarItemClicked, where the download value, like the
        /// literal btDownloadApd, routes to btDownloadApd_Click.
        /// </summary>
        private enum eMnuBarDeviceApplication : int
        {
            KEY_MNUBAR_DEVICE_APPLICATION_DOWNLOAD = 0,
            KEY_MNUBAR_DEVICE_APPLICATION_UPLOAD = 1,
        }

        private enum eMnuBarFile : int
        {
            KEY_MNUBAR_LOAD_SESSION = 0,
            KEY_MNUBAR_SAVE_SESSION = 1,
            KEY_MNUBAR_LOAD_WATCH_TEMPLATE = 2,
            KEY_MNUBAR_SAVE_WATCH_TEMPLATE = 3,
            KEY_MNUBAR_FILE_EXIT = 4,
        }

        private enum eMnuBarNetwork : int
        {
            KEY_MNUBAR_NETWORK_SCAN = 0,
            KEY_MNUBAR_NETWORK_AUTOSCAN = 1,
        }

        /// <summary>
        /// Besides indexing the built-in Tools sub items, the highest value plus one marks where
        /// plugin items begin, as _setPluginsState computes it. A new built-in Tools item therefore
        /// needs its value here, in the position where the menu adds it.
        /// </summary>
        private enum eMnuBarSettings : int
        {
            KEY_MNUBAR_TOOLS_UNPACK_SKIN = 0,
            KEY_MNUBAR_TOOLS_SETTINGS_CHANGE = 1,
            KEY_MNUBAR_TOOLS_FW_RECOVERY = 2,
        }

        /// <summary>
        /// Used only for the resource key of the window list text handed to the layout manager.
        /// </summary>
        private enum eMnuBarView : int
        {
            KEY_MNUBAR_VIEW_WINDOWS = 0,
        }

        /// <summary>
        /// Indexes into _ToolBars, in the order _CreateFxCommProToolBar adds the groups.
        /// </summary>
        private enum eToolBar : int
        {
            Connection = 0,
            Network = 1,
            Generic = 2,
        }

        /// <summary>
        /// Button indexes within the Connection, Generic and Network groups, matching the order in
        /// which each group's buttons are added.
        /// </summary>
        private enum eToolBarConnection : int
        {
            KEY_TOOLBAR_OPEN_CONNECTION = 0,
            KEY_TOOLBAR_CLOSE_CONNECTION = 1,
        }

        private enum eToolBarGeneric : int
        {
            KEY_TOOLBAR_GENERIC_SETTINGS = 0,
            KEY_TOOLBAR_GENERIC_ABOUT = 1,
        }

        private enum eToolBarNetwork : int
        {
            KEY_TOOLBAR_NETWORK_SCAN = 0,
            KEY_TOOLBAR_NETWORK_AUTOSCAN = 1,
        }

		#endregion

		#region Private Members 
        /// <summary>
        /// Created in FxCommProInit. Several dialogs receive it by ref, so they get the field
        /// itself rather than a copy of the reference.
        /// </summary>
        internal JALBERIO.FXCommProN2.Client.IN2Client _client;
        /// <summary>
        /// Filled once in FxCommProInit and offered by FrmOpenConn; an empty list ends the
        /// application there.
        /// </summary>
        private List<JALBERIO.FXCommProN2.Server.Interfaces.IN2NetworkInterface> _installedInterfaces;
            
        /// <summary>
        /// Kind of the open connection, set from the connection dialog or a loaded session. It
        /// decides whether closing needs a Disconnect first, whether removing a device closes the
        /// connection, and whether Save Session may be enabled.
        /// </summary>
        private ConnectionType _connType;
		/// <summary>
		/// Culture name read at startup, falling back to en-US; also handed to the splash and to
		/// plugins.
		/// </summary>
		private string _cultureInfo;
        private ResourceManager _rsM;
		private LayoutManager _layMan;
		private ImageListBuilder _imgBuilder;
		/// <summary>
		/// Both set by _detectXMLDBPath: the folder of the XML data, and whether it came from the
		/// XMLDB setting (_debugMode true) or from the Data folder next to the program.
		/// </summary>
		private string _dbDataPath = string.Empty;
		private bool _debugMode;

        /// <summary>
        /// View managers, all created in FxCommProInit and wired to the handlers below.
        /// </summary>
        private UINetworkManager _UINetMngr;
        private UIProfileManager _UIProfMngr;
        private UIWatchManager _UIWatchMngr;
		private UIDetailsManager _UIDetailsMngr;
        private UILoggerManager _UILoggerMngr;
        private UISessionManager _UISessionMngr;

		/// <summary>
		/// Only one skin plugin lives at a time; btLaunchSkin disposes the previous one before
		/// making a new one.
		/// </summary>
		private SkinPlugIn _skinPlugin;

		/// <summary>
		/// Range used by the auto scan command. It is set only by _uiOperationSettings, so before
		/// the first settings change both are 0.
		/// </summary>
		private int _autoScanFrom;
		private int _autoScanTo;
		/// <summary>
		/// Unit system handed to the item editors, the details and watch views and the skin plugin;
		/// changed by _uiOperationSettings.
		/// </summary>
		private JALBERIO.Common.UoM.eMeasureSystem _currentMeasureSystem = JALBERIO.Common.UoM.eMeasureSystem.SI;
        /// <summary>
        /// Point of the last single-point read; the next single read drops its client watch unless
        /// the watch view holds it.
        /// </summary>
        private JALBERIO.FXCommProN2.Client.ICommProN2Point _previousSelectedPoint = null;

        /// <summary>
        /// Loop condition of the congestion thread; SetWorkerBarValue sets it to true again on each
        /// update.
        /// </summary>
        private bool bUpdateNetCongestionBar;

        /// <summary>
        /// Gate for PerformOperation: cleared when network occupancy reaches
        /// WORKER_SATURATION_VALUE, and set again once it falls below 85.
        /// </summary>
        private bool bCanDoOperation;

        /// <summary>
        /// Background thread running _updateNetworkCongestionBar, started in FxCommProInit and
        /// aborted when the user confirms exit.
        /// </summary>
        private Thread NetCongestionBarThread;

		/// <summary>
		/// Read from the XML settings and passed on to UIDetailsManager.
		/// </summary>
		private Boolean _TestTeamVersionEnabled; // Test Team menu items
        /// <summary>
        /// True from the saturation warning until occupancy drops below 85, so the warning is not
        /// repeated on every update.
        /// </summary>
        private Boolean _bMessageActive = false;
        /// <summary>
        /// Set when initialisation fails, so that closing skips the exit confirmation.
        /// </summary>
        private Boolean _forceShutDown = false;
        /// <summary>
        /// Read from the ENABLE_IOM_APP_DOWNLOAD setting and passed to the network manager and the
        /// application download dialog.
        /// </summary>
        private Boolean _enableIomAppDownload = false;

        // also used in the callback eScanner
        private frmScanning _frmWaitForScan;

        #region List references to status bar,menubar and toolbar controls
        /// <summary>
        /// Top menu items indexed by eMnuBar, toolbar groups indexed by eToolBar, and status bar
        /// items found by Name through _GetStatusBarControlByKey.
        /// </summary>
        private List<DevComponents.DotNetBar.ButtonItem> _MenuBar;
        private List<List<DevComponents.DotNetBar.ButtonItem>> _ToolBars;
        private List<DevComponents.DotNetBar.BaseItem> _StatusBarBaseItems;
        #endregion

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Shared by cmdExploreProf_Click, which sets its filter before each use.
        /// </summary>
        private System.Windows.Forms.OpenFileDialog openFileDialog;

		#endregion

		#region Constructors
		/// <summary>
		/// Runs before the Load event, so none of the managers or bars exist yet; only culture,
		/// resources, layout and the data path are set up here.
		/// </summary>
		public MainUI()
		{
            // The UI culture is set before any resource lookup, so _rsM returns texts in that
            // culture; any failure reading it falls back to en-US.
            try
            {
                this._cultureInfo = Utils.GetCultureInfoXml();
            }
            catch
            {
                this._cultureInfo = "en-US";
            }
            Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(this._cultureInfo);

            //NOTE YOU MUST ADD  the Resource.RESX to the INSTALLER before beginning to use the resources ON RELEASE
			this._rsM = new global::System.Resources.ResourceManager("JALBERIO.FXCommProN2.UI.Resources.Resource", typeof(MainUI).Assembly);
			this._TestTeamVersionEnabled = Utils.IsTestTeamVersionEnabledXml();

			InitializeComponent();

            this.MinimumSize = new System.Drawing.Size(300, 300);
            // FxCommProInit runs from Load, once the form and the layout manager are in place.
            this.Load += new System.EventHandler(this.MainUI_Load);
			this.FormClosing += new FormClosingEventHandler(MainUI_FormClosing);

			this.Text = this._rsM.GetString("KEY_MAINUI_HEADER");
			this._bMessageActive = false;
			this._imgBuilder = new ImageListBuilder();
			// Menu and toolbar clicks reach MenuOrToolBarItemClicked through this callback, as
			// item names.
			this._layMan = new LayoutManager(this, this._rsM, eWindowsStyle.PanelStyle, new LayoutManager.ItemClickCallback(MenuOrToolBarItemClicked));

            // The data path must be known before DBConnections is created from it; if neither
            // candidate folder exists, _detectXMLDBPath throws and the constructor fails.
            this._detectXMLDBPath();
            JALBERIO.Common.DBConnections.CreateInstance(this._dbDataPath);

            // Start splash screen
            Thread th = new Thread(_doSplash);
            // The splash runs on its own thread while this thread sleeps 3000 ms and then aborts
            // it, so the splash shows for about three seconds although its own timeout is 4000 ms.
            th.Start();
            Thread.Sleep(3000);
            th.Abort();

            // Brought forward again once the splash window is gone.
            this.BringToFront();
            this.Focus();
		}
       
        /// <summary>
        /// This function is called after the window is loaded. It starts the initialization of the application by calling the FxCommProInit function.
        /// All controls and the LayoutManager are already initialized by the time we enter this function
        /// </summary>
        private void MainUI_Load(object sender, EventArgs e)
        {
            this.FxCommProInit();
        }

		/// <summary>
		/// With _forceShutDown set by a failed initialisation, the form closes without asking.
		/// Otherwise a Yes stops the congestion thread, which calls Invoke on this form, and then
		/// closes the connection without a second prompt; a No cancels the close.
		/// </summary>
		private void MainUI_FormClosing(object sender, FormClosingEventArgs e)
		{
            if (!this._forceShutDown)
            {
                if (MessageBox.Show(this._rsM.GetString("KEY_MAINUI_CONFEXIT_TEXT"),
                            this._rsM.GetString("KEY_MAINUI_CONFEXIT_CAPTION"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    if (this.NetCongestionBarThread != null)
                    {
                        if (this.NetCongestionBarThread.IsAlive)
                        {
                            this.NetCongestionBarThread.Abort();
                        }
                    }
                    bCloseConn_Click(false);
                }
                else
                {
                    e.Cancel = true;
                }
            }
		}

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer code: the form starts maximised, and the shared open dialog defaults to the apd
        /// extension.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainUI));
            this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
            this.SuspendLayout();
            // 
            // openFileDialog
            // 
            this.openFileDialog.DefaultExt = "apd";
            // 
            // MainUI
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "MainUI";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.ResumeLayout(false);
        }

		#endregion

		#region Event Handler - Network Manager

        /// <summary>
        /// Clears the highlight in the profile, watch and network views, then reacts only when the
        /// first selected item is a device. Its status is read and its details shown, and its
        /// profile is loaded when it is online or cleared by N2 address when it is not.
        /// </summary>
        private void _UINetMngr_SelectedItemEvent(object sender, SelectedItemEventArgs e)
		{
            this._UIProfMngr.SetWhiteBkgd();
            this._UIWatchMngr.SetWhiteBkgd();
            this._UINetMngr.SetWhiteBkgd();

            if (e.Items[0] is JALBERIO.FXCommProN2.Client.IN2Device)
            {
                this._client.ReadDeviceStatus((JALBERIO.FXCommProN2.Client.IN2Device)e.Items[0]);
                this._UIDetailsMngr.UpdateDetails((JALBERIO.FXCommProN2.Client.IN2Device)e.Items[0]);
                if (((JALBERIO.FXCommProN2.Client.IN2Device)e.Items[0]).NetworkStatus == NetworkStatus.Online)
                    this._UIProfMngr.LoadCommProN2Profile((JALBERIO.FXCommProN2.Client.IN2Device)e.Items[0]);
                else this._UIProfMngr.ClearCommProN2Profile(((JALBERIO.FXCommProN2.Client.IN2Device)e.Items[0]).N2Address);
            }
		}

        /// <summary>
        /// The network, profile, watch, logger and session managers all send their operation
        /// requests into PerformOperation through handlers like this one, with the manager as
        /// sender.
        /// </summary>
        private void _UINetMngr_PerformOperationEvent(object sender, UIOperationEventArgs uioea)
		{
			this.PerformOperation(sender, uioea);
		}

		#endregion

		#region Event Handler - Profile Manager

        private void _UIProfMngr_SelectedItemEvent(object sender, SelectedItemEventArgs e)
		{
            // Raised on the thread the profile view starts for each selection: the views are
            // updated on the UI thread, one selection after the other.
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new SelectedItemHandler(this._UIProfMngr_SelectedItemEvent), sender, e);
                return;
            }
            // After marshalling, the point is read at once through _UIOperationReadPoint, which
            // also handles the watch of the previously read point; then the watch and network
            // views select it and the details view shows it.
            if (e.Items[0] is JALBERIO.FXCommProN2.Client.ICommProN2Point)
            {
                JALBERIO.FXCommProN2.Client.ICommProN2Point point = (JALBERIO.FXCommProN2.Client.ICommProN2Point)e.Items[0];

                if (point != null)
                {
                    List<JALBERIO.FXCommProN2.Client.ICommProN2Point> points = new List<JALBERIO.FXCommProN2.Client.ICommProN2Point>();
                    points.Add(point);
                    UIPointOperationEventArgs Args = new UIPointOperationEventArgs(points, eUIOperationType.PointRead);
                    this._UIOperationReadPoint(Args);
                }

                this._UIProfMngr.SetWhiteBkgd();
                this._UIWatchMngr.SelectPoint((JALBERIO.FXCommProN2.Client.ICommProN2Point)e.Items[0]);
                this._UINetMngr.SetWhiteBkgd();

                this._UINetMngr.SelectItem((JALBERIO.FXCommProN2.Client.ICommProN2Point)e.Items[0]);
                this._UIDetailsMngr.ClearDetails();
                this._UIDetailsMngr.UpdateDetails((JALBERIO.FXCommProN2.Client.ICommProN2Point)e.Items[0]);
            }
		}

        private void _UIProfMngr_PerformOperationEvent(object sender, UIOperationEventArgs uioea)
		{ 
			this.PerformOperation(sender, uioea);
        }

		#endregion

		#region Event Handler - Watch Manager

        /// <summary>
        /// On the Standard tab one point is handled: it is read and, if the watch view holds it,
        /// shown in details and selected in the profile. On any other tab every selected item is
        /// read, one point as a normal read and several as a template read, and the first point
        /// drives the details.
        /// </summary>
        private void _UIWatchMngr_SelectedItemEvent(object sender, SelectedItemEventArgs e)
        {
            List<JALBERIO.FXCommProN2.Client.ICommProN2Point> pointList = null;
            UIPointOperationEventArgs Args = null;

            if (this._UIWatchMngr.SelectedTab == eWatchTabs.Standard)
            {
                if (e.Items[0] is JALBERIO.FXCommProN2.Client.ICommProN2Point)
                {
                    JALBERIO.FXCommProN2.Client.ICommProN2Point point = (JALBERIO.FXCommProN2.Client.ICommProN2Point)e.Items[0];

                    if (point != null)
                    {
                        pointList = new List<JALBERIO.FXCommProN2.Client.ICommProN2Point>();
                        pointList.Add(point);
                        Args = new UIPointOperationEventArgs(pointList, eUIOperationType.PointRead);
                        this._UIOperationReadPoint(Args);
                    }

                    if (this._UIWatchMngr.Contains(point))
                    {
                        this._UIDetailsMngr.UpdateDetails(point);
                        this._UIProfMngr.SelectPoint((JALBERIO.FXCommProN2.Client.ICommProN2Point)e.Items[0]);
                    }
                }
            }
            else
            {
                pointList = new List<JALBERIO.FXCommProN2.Client.ICommProN2Point>();
                foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in e.Items)
                    pointList.Add(p);

                Args = new UIPointOperationEventArgs(pointList, eUIOperationType.PointRead);

                // Example: three points selected on the template tab go to ReadN2TemplatePoint in
                // one call, while a single point goes through _UIOperationReadPoint.
                if (pointList.Count == 1)
                    this._UIOperationReadPoint(Args);
                else this._UIOperationReadTemplatePoint(Args);
  
                if (this._UIWatchMngr.Contains(pointList[0]))
                {
                    this._UIDetailsMngr.UpdateDetails(pointList[0]);
                    this._UIProfMngr.SelectPoint(pointList[0]);
                }
            }
        }

        private void _UIWatchMngr_PerformOperationEvent(object sender, UIOperationEventArgs uioea)
		{
			this.PerformOperation(sender, uioea);
		}

		#endregion

		#region Event Handler - Logger Manager

		private void _UILoggerMngr_PerformOperationEvent(object sender, UIOperationEventArgs uioea)
		{
			this.PerformOperation(sender, uioea);
		}

		#endregion

        #region Event Handler - Session Manager

        private void _sessionMngr_PerformOperationEvent(object sender, UIOperationEventArgs uioea)
        {
            this.PerformOperation(sender, uioea);
        }

        #endregion

		#region Menu & ToolBars Management and Callbacks

		/// <summary>
		/// The four file commands below hand over to the session or watch manager, which do the
		/// loading and saving.
		/// </summary>
		private void btnLoadSession_Click()
		{
            _UISessionMngr.LoadSession();
		}

		private void btnSaveSession_Click()
		{
            _UISessionMngr.SaveSession();
		}

        private void btnLoadWatchTemplate_Click()
        {
            this._UIWatchMngr.LoadWatchTemplate();
        }

        private void btnSaveWatchTemplate_Click()
        {
            this._UIWatchMngr.SaveWatchTemplate();
        }

		/// <summary>
		/// This method shows the open connection form
		/// </summary>
		private void btShowConn_Click()
		{
			// The dialog is shown again for as long as it reports that it cannot close and no
			// interface was chosen.
			FrmOpenConn connForm;
			do
			{
				connForm = new FrmOpenConn(this._installedInterfaces, this._rsM, ref _client);
				connForm.Owner = this;
				connForm.ShowDialog();
			} while (!connForm.CanClose && connForm.SelectedInterface == null);

            // Nothing more happens when the dialog ends without an interface.
            if (connForm.SelectedInterface != null)
            {
                this._UINetMngr.AddInterface(connForm.SelectedInterface, connForm.ConnType);
                this._updateUIAfterConnect(connForm.SelectedInterface);
                this._UILoggerMngr.AddLineToLogger(connForm.ConnType + " " + this._rsM.GetString("KEY_LOGGER_ON") + " " + connForm.SelectedInterface.Name.ToString() + " " + this._rsM.GetString("KEY_LOGGER_OPENED") + " ");

                this._connType = connForm.ConnType;

                // Network parameters are set only when the interface actually opened. The session
                // values are reset, then timeout and retries are chosen by type: Ethernet gets
                // Slow with 5 retries and dial-up gets DialUp with 4, both with protected
                // settings, while any other type gets Medium with 3. The chosen values are then
                // sent to the client.
                if (this._client.CurrentN2NetworkInterface != null && this._client.CurrentN2NetworkInterface.IsOpened)
                {
                    this._UISessionMngr.InitStartupValues();

                    switch (connForm.ConnType)
                    {
                        case ConnectionType.Ethernet:
                            this._UISessionMngr.ChangeTimeoutAndRetries(NetworkTimeout.Slow, 5);
                            this._UISessionMngr.ProtectedMode4Settings = true;
                            break;
                        case ConnectionType.DialUpConnection:
                            this._UISessionMngr.ChangeTimeoutAndRetries(NetworkTimeout.DialUp, 4);
                            this._UISessionMngr.ProtectedMode4Settings = true;
                            break;
                        default:
                            this._UISessionMngr.ChangeTimeoutAndRetries(NetworkTimeout.Medium, 3);
                            break;
                    }

                    this._client.SetNetworkParameters(this._UISessionMngr.Timeout, this._UISessionMngr.Retries);
                    // No logical address means the interface reaches a bus whose devices must be
                    // found; a fixed address means one device, added directly at that address
                    // without scanning.
                    if (this._client.CurrentN2NetworkInterface.LogicalAddress == null )
                    {
                        // Ethernet and dial-up connections without a logical address get no
                        // follow-up here.
                        if (connForm.ConnType != ConnectionType.Ethernet && connForm.ConnType != ConnectionType.DialUpConnection)
                        {
                            if (_connType == ConnectionType.DisplayRemoteConnection)
                            {
                                // For a remote display connection, the firmware upgrade dialog
                                // runs, then the connection is closed and the connection dialog is
                                // shown again through a recursive call.
                                RemoteDisplayConnection.FrmMUIFwUpgrading fwUpgrade = new RemoteDisplayConnection.FrmMUIFwUpgrading(_client.CurrentN2NetworkInterface, this._rsM, _client);
                                fwUpgrade.ShowDialog(this);
                                bCloseConn_Click(false);
                                this.btShowConn_Click();
                            }
                            else
                            {
                                // Other connection types switch the network view to multi-device
                                // mode and open the scan dialog.
                                this._UINetMngr.HandleMultiDevice = true;
                                this.btScan_Click();
                            }
                        }
                    }
                    else
                    {
                        this._UINetMngr.HandleMultiDevice = false;
                        // Example: a LogicalAddress of 5 adds device 5 on the current interface,
                        // and the network view handles a single device.
                        this._client.AddDevice(Convert.ToInt32(this._client.CurrentN2NetworkInterface.LogicalAddress), this._client.CurrentN2NetworkInterface);
                    }
                }
            }
		}

        /// <summary>
		/// This method shows the ScanWindow
		/// </summary>
		private void btScan_Click()
		{
			// The dialog is prefilled with the session's auto-scan range. OK with a single address
			// adds that device directly; otherwise ScanByRange starts a range scan and blocks on
			// the scanning dialog.
			FrmScan scanForm = new FrmScan(this._rsM, this._UISessionMngr.AutoScanRangeFrom, this._UISessionMngr.AutoScanRangeTo);
			scanForm.Owner = this;
			scanForm.ShowDialog();

			if (scanForm.DialogResult == DialogResult.OK)
			{
				if (scanForm.IsSingleAddress)
				{
					this._client.AddDevice(scanForm.SingleAddress, this._client.CurrentN2NetworkInterface);
				}
				else
				{
					this.ScanByRange(scanForm.StartAddress, scanForm.StopAddress);
				}
			}
        }

		/// <summary>
		/// This method executes the Devices Auto Scan
		/// </summary>
		private void btAutoScan_Click()
		{
			// Uses the range stored by _uiOperationSettings, not the session manager values that
			// prefill the scan dialog.
			this.ScanByRange(this._autoScanFrom, this._autoScanTo);
		}

		/// <summary>
		/// This method changes the name of the selected device(s)
		/// </summary>
		private void btRename_Click()
		{
            this._UINetMngr.EditSelectedItemsName();
		}

		private void btRemove_Click()
		{
			// Each selected device is taken apart in order. For a master, its subnet is closed
			// first; then its watches leave the standard view, its template and the client, its
			// profile is cleared, and finally the device itself is removed from the client and the
			// view.
			if (this._UINetMngr.ExistSelectedDevices)
			{
				foreach (JALBERIO.FXCommProN2.Client.IN2Device dev in this._UINetMngr.SelectedDevices)
				{
					if (dev is JALBERIO.FXCommProN2.Client.IFxMasterDevice)
					{
                        this._client.CloseSubNet((JALBERIO.FXCommProN2.Client.IFxMasterDevice)dev, false);
                        this._UINetMngr.CloseSubnetGroup();
                        this._UILoggerMngr.AddLineToLogger(dev.Name + " " + this._rsM.GetString(KEY_LOGGER_CLOSESUBNET));
					}
                    foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in this._UIWatchMngr.GetStandardPointsByDevice(dev.N2Address))
                    {
                        this._UIWatchMngr.RemoveWatchFromStandardView(p);
                    }
                    if (this._UIWatchMngr.UIWatchTemplateMngr.IsDeviceAppliedOnTemplate(dev.N2Address))
                        this._UIWatchMngr.RemoveWatchTemplate(dev as JALBERIO.FXCommProN2.Client.IFxDevice);
                    this._client.RemoveWatchByDevice(dev);
                    this._UIProfMngr.ClearCommProN2Profile(dev.N2Address);
                    this._client.RemoveDevice(dev);
                    this._UINetMngr.RemoveDeviceItem(dev);
                    this._UIDetailsMngr.ClearDetails();
                    this._UILoggerMngr.AddLineToLogger(dev.Name + " " + this._rsM.GetString("KEY_LOGGER_REMOVED") + " ");
                    // On any connection other than N2Connection, the connection is closed after
                    // each removed device.
                    if (this._connType != ConnectionType.N2Connection)
                    {
                        bCloseConn_Click(false);
                    }
				}
                // Details and the profile's current device are reset once, after the loop.
                this._UIDetailsMngr.ClearDetails();
                this._UIProfMngr.ResetCurrentDevice();
			}
		}

        /// <summary>
		/// This method closes the current connection with the FX Controller
		/// and clears the Network Manager and Device Details columns
		/// </summary>
		private void bCloseConn_Click(bool AskForConfirm)
		{
            // AskForConfirm false skips the prompt, as on exit and connection loss. Ethernet and
            // dial-up need a Disconnect before Close, and every type gets Close. res turns true if
            // either call returns, so if Disconnect throws but Close succeeds, the views are still
            // cleared. A NetworkException message is shown looked up as a resource key.
            if (!AskForConfirm || MessageBox.Show(this._rsM.GetString("KEY_MAINUI_CONFCLOSE_TEXT"),
                    this._rsM.GetString("KEY_MAINUI_CONFCLOSE_CAPTION"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
				bool res = false;
                if (this._connType == ConnectionType.Ethernet || this._connType == ConnectionType.DialUpConnection)
                {
                    try
                    {
                        this._client.Disconnect(this._client.CurrentN2NetworkInterface);
                        res = true;
                    }
                    catch (NetworkException ex)
                    {
                        MessageBox.Show(Utils.GetTextFromKey(_rsM, ex.Message), Utils.GetTextFromKey(this._rsM, "KEY_NETWORK_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                try
                {
                    this._client.Close(this._client.CurrentN2NetworkInterface, this._connType);
                    res = true;
                }
                catch (NetworkException ex)
                {
                    MessageBox.Show(Utils.GetTextFromKey(this._rsM, ex.Message), Utils.GetTextFromKey(this._rsM, "KEY_NETWORK_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
				
				// clean up if everything is OK
				if (res)
				{
                    // Cleanup returns every view to the disconnected state: menus, status bar,
                    // details, profile, watches, template, session settings and their protection.
                    this._UINetMngr.CloseInterfaceGroup();
                    this._UINetMngr.CloseSubnetGroup();
					this._updateUIAfterDisconnect();
                    this._UILoggerMngr.AddLineToLogger(this._rsM.GetString("KEY_LOGGER_CONNCLOSED") + " ");
					this._UIDetailsMngr.ClearAllDetails();
                    this._UIProfMngr.ClearCommProN2Profile();
                    this._UIProfMngr.ResetCurrentDevice();
					this._UIWatchMngr.ClearWatchList();
                    this._UIWatchMngr.ClearWatchTemplate();
                    this._UISessionMngr.ResetCurrentSettings();
                    this._UISessionMngr.ProtectedMode4Settings = false;
				}
            }
		}

        /// <summary>
        /// Multi-device download is refused only when more than one device is selected and an FX
        /// device among them has a family that FwUtils does not allow for multi download;
        /// third-party devices are skipped. One warning is shown and the loop stops. Example: a
        /// single selected device always passes.
        /// </summary>
        private bool _FwCheckMultiselectAllowed( List<JALBERIO.FXCommProN2.Client.IN2Device> selDev )
        {
            bool msAllowed = true;
            foreach( JALBERIO.FXCommProN2.Client.IN2Device dev in selDev )
            {
                if ((!(dev is JALBERIO.FXCommProN2.Client.I3rdPartyDevice)) && (!JALBERIO.FXCommProN2.Client.Firmware.FwUtils.MultiDwnFwAllowed((dev as JALBERIO.FXCommProN2.Client.IFxDevice).FamilyID) && (selDev.Count > 1)))
                {
                    msAllowed = false;
                    MessageBox.Show(Utils.GetGenericConstFromResx(_rsM, "FW_MULTISELECT_NOT_ALLOWED"),
                        "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    break;
                }
            }
            return msAllowed;
        }

        /// <summary>
        /// Stops at the first device that fails CheckAddressForFwDownload and warns once; an empty
        /// list passes.
        /// </summary>
        private bool _FwCheckAddresses(List<JALBERIO.FXCommProN2.Client.IN2Device> selDev)
        {
            bool fwAddressTheSame = true ;

            for (int idx = 0; idx <= selDev.Count-1; idx++ )
            {
                fwAddressTheSame = JALBERIO.FXCommProN2.Client.Firmware.FwUtils.CheckAddressForFwDownload(selDev[idx]);
                if (!fwAddressTheSame)
                    break;
            }

            if (!fwAddressTheSame)
            {
                MessageBox.Show(Utils.GetGenericConstFromResx(_rsM, "FW_NOADDRESS1"),
                        "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            return fwAddressTheSame;
        }

        /// <summary>
        /// Each FX device's family is checked against the interface's current runtime baud rate.
        /// FwBaudrateOk returns the needed rate through downloadBaudrate, which is shown in the
        /// warning. Every failing device gets its own warning, because the loop does not stop.
        /// </summary>
        private bool _FwCheckDownloadSpeed(List<JALBERIO.FXCommProN2.Client.IN2Device> selDev)
        {
            bool b_fwDownload = true;
            int downloadBaudrate;

            foreach( JALBERIO.FXCommProN2.Client.IN2Device dev in selDev )
            {
                if (!(dev is JALBERIO.FXCommProN2.Client.I3rdPartyDevice))
                if (!JALBERIO.FXCommProN2.Client.Firmware.FwUtils.FwBaudrateOk((dev as JALBERIO.FXCommProN2.Client.IFxDevice).FamilyID, this._client.CurrentN2NetworkInterface.RuntimeBaudRate, out downloadBaudrate))
                {
                    b_fwDownload = false;
                    MessageBox.Show(Utils.GetGenericConstFromResx(_rsM, "FW_WRONG_BAUDRATE") + " " + downloadBaudrate.ToString() + ".",
                        "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }

            return b_fwDownload;
        }

        /// <summary>
        /// Blocks FX15 devices whose firmware version string has a number of 2 or less in its third
        /// and fourth characters. Example: characters "02" give 2 and block the download, "03"
        /// gives 3 and passes. Third-party devices are skipped, and each blocked device gets a
        /// warning.
        /// </summary>
        private bool _FwCheckIsNotOldFx15(List<JALBERIO.FXCommProN2.Client.IN2Device> selDev)
        {
            bool b_fwDownload = true;
            // check if old FX15
            for (int i = 0; i <= (selDev.Count - 1); i++)
            {
                if (!(selDev[i] is JALBERIO.FXCommProN2.Client.I3rdPartyDevice))
                {
                    bool b_isFx15 = JALBERIO.FXCommProN2.Client.Firmware.FwUtils.IsFx15((selDev[i] as JALBERIO.FXCommProN2.Client.IFxDevice).FamilyID);

                    if (b_isFx15 && Convert.ToInt32((selDev[i] as JALBERIO.FXCommProN2.Client.IFxDevice).FwVersion.Substring(2, 2)) <= 2)
                    {
                        b_fwDownload = false;

                        MessageBox.Show(Utils.GetGenericConstFromResx(_rsM, "OLD_FX15_FW_UPD_NOT_ALLOWED"),
                            "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
            }
            return b_fwDownload;
        }

        /// <summary>
        /// The four checks run in order, each only if the previous one passed, so warnings come
        /// from one check at most. When all pass, the wizard starts unless the selection is empty
        /// or a pass-through device must first be detached, and watch polling is restarted in
        /// either case.
        /// </summary>
        private void btDownloadFw_Click()
        {
            List<JALBERIO.FXCommProN2.Client.IN2Device> selDev = this._UINetMngr.SelectedDevices;
            Boolean b_FwMultiselectAllowed = false;
            Boolean b_fwAddressesOk = false;
            Boolean b_fwSpeedOk = false;
            Boolean b_FwNotOldFx15 = false;

            b_FwMultiselectAllowed = this._FwCheckMultiselectAllowed(selDev);

            if (b_FwMultiselectAllowed)
            b_fwAddressesOk = this._FwCheckAddresses(selDev);

            if (b_fwAddressesOk)
                b_fwSpeedOk = this._FwCheckDownloadSpeed(selDev);

            if (b_fwSpeedOk)
                b_FwNotOldFx15 = this._FwCheckIsNotOldFx15(selDev);

            // everything ok - go ahead with the download
            if (b_FwNotOldFx15)
            {
                if (selDev.Count != 0 && !this.IsDetachRequired(selDev))
                {
                    this._StartDownloadFwWizard(selDev);
                }

                this._client.StartWatchPolling();
            }
        }

        private void btDownloadApd_Click()
        {
            // Application download has none of the firmware checks; only an empty selection or an
            // attached pass-through device stops it, and watch polling is restarted regardless.
            List<JALBERIO.FXCommProN2.Client.IN2Device> selDev = this._UINetMngr.SelectedDevices;
            if (selDev.Count != 0 && !this.IsDetachRequired(selDev))
            {
                this._StartDownloadWizard(selDev);
            }

            this._client.StartWatchPolling();
        }

        private void btUploadApplication()
        {
            // Uses the first selected device only. The file types offered come from the device's
            // file system, and with none nothing is shown. After OK with at least one file, the
            // upload dialog gets a one-device list and the logger callback.
            if (this._UINetMngr.SelectedDevices[0] is JALBERIO.FXCommProN2.Client.IFxDevice)
            {
                JALBERIO.FXCommProN2.Client.IFxDevice dev = (JALBERIO.FXCommProN2.Client.IFxDevice)this._UINetMngr.SelectedDevices[0];

                List<eJalberioFileTypeID> listFtid = new List<eJalberioFileTypeID>();
            
                foreach (KeyValuePair<eJalberioFileTypeID, string> kvp in dev.FileSystem.SupportedFileType)
                {
                    listFtid.Add(kvp.Key);
                }

                if (listFtid.Count != 0)
                {
                    frmFileSelection frmDlg = new frmFileSelection(KEY_FILESEL_TITLE_UPLOAD, this._rsM, listFtid, false);
                    frmDlg.Owner = this;
                    if (frmDlg.ShowDialog() == DialogResult.OK)
                    {
                        Application.DoEvents();
                    
                        if (frmDlg.FilesList != null && frmDlg.FilesList.Count != 0)
                        {
                            List<JALBERIO.FXCommProN2.Client.IN2Device> dwlDevices = new List<JALBERIO.FXCommProN2.Client.IN2Device>();
                            dwlDevices.Add(dev);
                            frmUploadProgress frmUpload = new frmUploadProgress(ref this._client, this._rsM, this._AddMessageToLogger, dwlDevices, frmDlg.FilesList);
                            frmUpload.Owner = this;
                            frmUpload.ShowDialog();
                        }
                    }
                }
            }
        }

        private void btUnpack_Click()
        {
            // Any exception from UnpackSkin becomes the unzip error message.
            try
            {
                this._client.UnpackSkin();
            }
            catch
            {
                MessageBox.Show(this._rsM.GetString("KEY_DWN_PRG_STATE_UNZIP_ERROR"),
                    this._rsM.GetString(KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// This method changes some option related to the SessionManager and XML file 
        /// </summary>       
        private void btSettings_Click()
		{
            this._UISessionMngr.ChangeSettings();
        }

        private void cmdExploreProf_Click()
		{
            // Acts only when exactly one device is selected. FX devices are explored only while
            // running (WORKING): an explored device without a PRN profile reloads directly, and
            // anything else asks for an apd or prn file. Other devices ask for a prn file. A false
            // result, a profile mismatch, a missing profile and, for FX devices, an IO error each
            // show their own message.
            if (this._UINetMngr.SelectedDevicesNumber == 1)
            {
                string fileToExplore;
                JALBERIO.FXCommProN2.Client.IN2Device SelectedDevice = this._UINetMngr.SelectedDevices[0];

                if (SelectedDevice is JALBERIO.FXCommProN2.Client.IFxDevice)
                {
                    this.openFileDialog.Filter = "Apd files (*.apd)|*.apd|Prn files (*.prn)|*.prn";

                    JALBERIO.FXCommProN2.Client.IFxDevice dev = (JALBERIO.FXCommProN2.Client.IFxDevice)SelectedDevice;
                    if (dev.FxStatus == JALBERIO.FXCommProN2.Client.eRunMode.WORKING)
                    {
                        //execute automatic explore profile
                        if (dev.IsExplored && !(dev.N2Profile is JALBERIO.FXCommProN2.Client.IPRNCommProN2Profile))
                        {
                            this._UIProfMngr.LoadCommProN2Profile(dev);
                        }
                        else if (this.openFileDialog.ShowDialog() == DialogResult.OK)
                        {
                            Application.DoEvents();
                            fileToExplore = this.openFileDialog.FileName;
                            this.Cursor = Cursors.WaitCursor;
                            try
                            {
                                if (SelectedDevice.ExploreProfile(fileToExplore))
                                {
                                    this._UIProfMngr.LoadCommProN2Profile(SelectedDevice);
                                    // The logged name is the text after the last backslash; for
                                    // example, C:\data\app.apd gives app.apd.
                                    string fileName = fileToExplore.Substring(fileToExplore.LastIndexOf("\\") + 1);
                                    this._UILoggerMngr.AddLineToLogger(SelectedDevice.Name + " " + this._rsM.GetString("KEY_LOGGER_EXPLORED") + " - " + fileName);
                                }
                                else
                                {
                                    MessageBox.Show(this._rsM.GetString("KEY_MSGBOX_ERROR_ERRLOADAPD"),
                                        this._rsM.GetString(KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                            }
                            catch (ProfileExploringException ex)
                            {
                                if (ex.ExploreError == eExploreProfileCheckFailure.MismatchedFamilyTypeAndId)
                                {
                                    MessageBox.Show(Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_PROFILE_MISMATCH),
                                        Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                }
                                else
                                {
                                    MessageBox.Show(Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_NO_PROFILE),
                                        Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                }
                            }
                            catch (ApplicationDownloadException)
                            {
                                MessageBox.Show(Utils.GetTextFromKey(this._rsM, KEY_DWN_PRG_ERR_IO),
                                    Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            }
                        }
                    }
                }
                else
                {
                    this.openFileDialog.Filter = "Prn files (*.prn)|*.prn";
                    if (this.openFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        fileToExplore = this.openFileDialog.FileName;
                        this.Cursor = Cursors.WaitCursor;
                        try
                        {
                            if (SelectedDevice.ExploreProfile(fileToExplore))
                            {	
                                this._UIProfMngr.LoadCommProN2Profile(SelectedDevice as JALBERIO.FXCommProN2.Client.I3rdPartyDevice);//conversion
                                this._UILoggerMngr.AddLineToLogger(SelectedDevice.Name + " " + this._rsM.GetString("KEY_LOGGER_EXPLORED"));
                            }
                            else
                            {
                                MessageBox.Show(this._rsM.GetString("KEY_MSGBOX_ERROR_ERRLOADAPD"),
                                    this._rsM.GetString(KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                        catch (ProfileExploringException ex)
                        {
                            if (ex.ExploreError == eExploreProfileCheckFailure.MismatchedFamilyTypeAndId)
                            {
                                MessageBox.Show(Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_PROFILE_MISMATCH),
                                    Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            }
                            else
                            {
                                MessageBox.Show(Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_NO_PROFILE),
                                    Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            }
                        }
                    }
                }
            }

            // Reached on every path that ends normally, restoring the cursor that was set to wait
            // during exploring.
            this.Cursor = Cursors.Default;
        }

        private void cmdSaveLogFile()
        {
            SaveFileDialog diag = new SaveFileDialog();
            diag.Filter = "Txt File|*.txt";
            diag.Title = this._rsM.GetString("KEY_LOGGER_SAVEFILEDIALOG_HEADER");
            diag.ShowDialog();
            // An empty FileName after the dialog is taken as cancel.
            if (diag.FileName != "")
            {
                this._UILoggerMngr.UISaveLoggerContent(diag.FileName);
                this._UILoggerMngr.AddLineToLogger(this._rsM.GetString("KEY_LOGGER_LOGSAVED"));
            }
        }

		private void btAbout_Click()
		{
			AboutForm aboutForm = new AboutForm(this._rsM);
			aboutForm.Owner = this;
			aboutForm.ShowDialog();
		}

		private void btLaunchSkin()
        {
            // Takes the first selected device as an FX device. Watch polling stops while the skin
            // loads; the client is told which device is skinned, the previous skin plugin is
            // disposed, and polling starts again whether or not the new skin was accepted.
            JALBERIO.FXCommProN2.Client.IFxDevice dev = (JALBERIO.FXCommProN2.Client.IFxDevice)this._UINetMngr.SelectedDevices[0];
            OpenFileDialog diag = new OpenFileDialog();
            diag.Filter = "Skin Files (*.skc)|*.skc";
            if (diag.ShowDialog() == DialogResult.OK)
            {
                this._client.StopWatchPolling();
                Application.DoEvents();
                if (diag.FileName != "")
                {
                    this._client.SetSkinnedDevice(dev);

                    if (this._skinPlugin != null)
                        this._skinPlugin.Dispose();

                    try
                    {
                        _skinPlugin = new SkinPlugIn(ref dev, diag.FileName, this._rsM, _currentMeasureSystem);
                    }
                    catch (InvalidSkinException ise)
                    {
                        // A wrong skin file gets its own message; any other skin error gets a
                        // generic one.
                        if (ise.ErrorType == eSkinError.WrongSkinFile)
                        {
                            MessageBox.Show(this._rsM.GetString("KEY_MSGBOX_SKIN_ERROR1"), this._rsM.GetString("KEY_MSGBOX_SKIN_TITLE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                        else
                        {
                            MessageBox.Show(this._rsM.GetString("KEY_MSGBOX_SKIN_ERROR2"), this._rsM.GetString("KEY_MSGBOX_SKIN_TITLE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }

                    this._client.StartWatchPolling();
                }
            }
        }

        private void btOpenSubnet()
        {
            // Acts only when the first selected device is a master. The subnet group is added to
            // the network view before the wizard shows, and it is removed again for any result
            // other than OK, with the connection-based timeouts restored. The wizard reports
            // settings changes through _OpenSubnetSettingsChanged.
            Boolean disableSaveSession = false;
            frmPassthruWizard subNetFrm = null;

            List<JALBERIO.FXCommProN2.Client.IN2Device> selDev = this._UINetMngr.SelectedDevices;
            if (selDev.Count != 0 && selDev[0] is JALBERIO.FXCommProN2.Client.IFxMasterDevice)
            {
                subNetFrm = new frmPassthruWizard(ref this._client, this._rsM, selDev[0] as JALBERIO.FXCommProN2.Client.IFxMasterDevice, this._client.CurrentN2NetworkInterface, new SettingsCallback(_OpenSubnetSettingsChanged));

                this._UILoggerMngr.AddLineToLogger(this._rsM.GetString(KEY_LOGGER_OPENSUBNET_REQUEST) + " " + selDev[0].Name + " ");

                subNetFrm.Owner = this;
                this._UINetMngr.AddSubnet(selDev[0] as JALBERIO.FXCommProN2.Client.IFxMasterDevice);
                subNetFrm.ShowDialog();

                switch (subNetFrm.Result)
                {
                    case eResult.OK:
                        this._UILoggerMngr.AddLineToLogger(selDev[0].Name + " " + this._rsM.GetString(KEY_LOGGER_OPENSUBNET_OK));
                        this._UISessionMngr.ProtectedMode4Settings = true;
                        break;
                    case eResult.Cancelled:
                        this._UILoggerMngr.AddLineToLogger(selDev[0].Name + " " + this._rsM.GetString(KEY_LOGGER_OPENSUBNET_CANCELLED));
                        this._UINetMngr.CloseSubnetGroup();
                        disableSaveSession = true;
                        this._CloseSubnetSettingsChanged();
                        break;
                    case eResult.Failed:
                        this._UILoggerMngr.AddLineToLogger(selDev[0].Name + " " + this._rsM.GetString(KEY_LOGGER_OPENSUBNET_FAILED));
                        this._UINetMngr.CloseSubnetGroup();
                        disableSaveSession = true;
                        this._CloseSubnetSettingsChanged();
                        break;
                    default:
                        this._UINetMngr.CloseSubnetGroup();
                        this._CloseSubnetSettingsChanged();
                        disableSaveSession = true;
                        break;
                }

                // disableSaveSession is passed as the Enabled value: after OK both Load and Save
                // Session are disabled, and after any other result both are enabled.
                this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_SAVE_SESSION, disableSaveSession);
                this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_LOAD_SESSION, disableSaveSession);
            }
        }

        private void btCloseSubnet()
        {
            // Closes the subnet of the first selected master and drops the watches of every
            // discovered device from the standard view and the client. Session items are enabled
            // and timeouts restored even when no master was selected.
            List<JALBERIO.FXCommProN2.Client.IN2Device> devices = this._UINetMngr.SelectedDevices;
            if (devices.Count != 0 && devices[0] is JALBERIO.FXCommProN2.Client.IFxMasterDevice)
            {
                this._client.CloseSubNet(devices[0] as JALBERIO.FXCommProN2.Client.IFxMasterDevice, false);
                foreach (JALBERIO.FXCommProN2.Client.IN2Device dev in this._UINetMngr.DiscoveredDevices)
                {
                    foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in this._UIWatchMngr.GetStandardPointsByDevice(dev.N2Address))
                    {
                        this._UIWatchMngr.RemoveWatchFromStandardView(p);
                    }
                    this._client.RemoveWatchByDevice(dev);
                }
                this._UINetMngr.CloseSubnetGroup();
                this._UIProfMngr.ClearCommProN2Profile();
                this._UILoggerMngr.AddLineToLogger(devices[0].Name + " " + this._rsM.GetString(KEY_LOGGER_CLOSESUBNET));
            }

            this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_SAVE_SESSION, true);
            this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_LOAD_SESSION, true);
            this._CloseSubnetSettingsChanged();
        }

        /// <summary>
        /// Wizard callback: a true result switches to the Fast timeout with 5 retries and protected
        /// settings; false changes nothing.
        /// </summary>
        private void _OpenSubnetSettingsChanged(bool result)
        {
            if (result)
            {
                this._UISessionMngr.ChangeTimeoutAndRetries(NetworkTimeout.Fast, 5);
                this._UISessionMngr.ProtectedMode4Settings = true;
            }
        }

        /// <summary>
        /// Same table as in btShowConn_Click, keyed on the client's connection type and applied
        /// only while an interface is open: Ethernet Slow/5 and dial-up DialUp/4 with protection,
        /// all others Medium/3.
        /// </summary>
        private void _CloseSubnetSettingsChanged()
        {
            if (this._client.CurrentN2NetworkInterface != null && this._client.CurrentN2NetworkInterface.IsOpened)
            {
                switch (this._client.ConnectionType)
                {
                    case ConnectionType.Ethernet:
                        this._UISessionMngr.ChangeTimeoutAndRetries(NetworkTimeout.Slow, 5);
                        this._UISessionMngr.ProtectedMode4Settings = true;
                        break;
                    case ConnectionType.DialUpConnection:
                        this._UISessionMngr.ChangeTimeoutAndRetries(NetworkTimeout.DialUp, 4);
                        this._UISessionMngr.ProtectedMode4Settings = true;
                        break;
                    default:
                        this._UISessionMngr.ChangeTimeoutAndRetries(NetworkTimeout.Medium, 3);
                        break;
                }
            }
        }

        /// <summary>
        /// Attach and detach act on the first selected device, and only when it is a pass-through
        /// device.
        /// </summary>
        private void btAttachDevice()
        {
            List<JALBERIO.FXCommProN2.Client.IN2Device> devices = this._UINetMngr.SelectedDevices;
            if (devices != null && devices.Count != 0 && devices[0] is JALBERIO.FXCommProN2.Client.IPassThroughDevice)
            {
                this._client.SubNet_AttachDevice(devices[0] as JALBERIO.FXCommProN2.Client.IPassThroughDevice);
            }
        }

        private void btDetachDevice()
        {
            List<JALBERIO.FXCommProN2.Client.IN2Device> devices = this._UINetMngr.SelectedDevices;
            if (devices != null && devices.Count != 0 && devices[0] is JALBERIO.FXCommProN2.Client.IPassThroughDevice)
            {
                this._client.SubNet_DetachDevice(devices[0] as JALBERIO.FXCommProN2.Client.IPassThroughDevice);
            }
        }

		#endregion

		#region FxCommPro Callbacks

        private void _client_ProgressBarUpdateEvent(object sender, ProgressBarEventArgs pbea)
        {
            // Only scan progress is used, and only while the scanning dialog from ScanByRange is
            // shown.
            switch (pbea.Message)
            {
                case ProcedureType.Scan:
                    if (this._frmWaitForScan != null)
                    {
                        if (this._frmWaitForScan.Visible)
                        {
                            this._frmWaitForScan.SetProgressBarValue(pbea.ProgressBarValue);
                        }
                    }
                    break;
                default:
                    break;
            }   

        }
	    
        private void _client_AddedDevicesEvent(object sender, DevicesEventArgs dea)
		{
            // Devices on an opened subnet go into the subnet group; all others go through
            // AddedDevices, which also logs them and updates the menus.
            if (!dea.SubNetDevices)
                this.AddedDevices(dea.Devices);
            else
            {
            	foreach (JALBERIO.FXCommProN2.Client.IN2Device dev in dea.Devices)
                	this._UINetMngr.AddSubNetDeviceItem(dev);
            }
		}

		/// <summary>
		/// Also called when a session loads. It restores the cursor that ScanByRange set, adds and
		/// logs each device, logs a line when the list is empty, and otherwise enables Save Session
		/// only on an N2 connection. The form's close button is enabled at the end.
		/// </summary>
		private void AddedDevices(List<JALBERIO.FXCommProN2.Client.IN2Device> devices)
        {
            Cursor = Cursors.Default;

            foreach (JALBERIO.FXCommProN2.Client.IN2Device dev in devices)
            {
                this._UINetMngr.AddDeviceItem(dev);
                this._UILoggerMngr.AddLineToLogger(dev.Name + " " + this._rsM.GetString("KEY_LOGGER_DISCOVERED") + " ");
            }

            if (devices.Count == 0)
            {
                this._UILoggerMngr.AddLineToLogger(this._rsM.GetString("KEY_LOGGER_NODEVFOUND"));
            }
            else
            {
                bool isEnabled = this._connType == ConnectionType.N2Connection ? true : false;
                this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_SAVE_SESSION, isEnabled);
            }
            JALBERIO.UI.Forms.CloseButtonUtility.Enable(this);
        }

        private void _client_ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs cscea)
		{
            // Only a failed connection attempt is handled: the user is told, and the connection is
            // closed without a prompt.
            eConnectionStatusChanged status = cscea.Status;
			switch (status)
			{
				case eConnectionStatusChanged.ConnectionAttemptFailed:
                    MessageBox.Show(Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_WAIT_FOR_REDIAL), "", MessageBoxButtons.OK, MessageBoxIcon.Information);
					this.bCloseConn_Click(false);
					break;
				default:
					break;
			}
		}
        
        /// <summary>
        /// This method handles the special profile operations after Scan & Profile Exploration
        /// </summary>
        private void _client_OperationResultEvent(object sender, WorkerEventArgs wea)
        {
            // Scan: closing the scanning dialog ends the modal wait in ScanByRange. TimeSynch: the
            // result is logged. Reading an application from a device lifts the session's settings
            // protection, while reading one from a file sets it.
            switch (wea.ProcedureType)
            {
                case ProcedureType.Scan:
                    if (this._frmWaitForScan != null)
                    {
                        if (this._frmWaitForScan.Visible)
                        {
                            this._frmWaitForScan.Close();
                            this._frmWaitForScan = null;
                        }
                    }
                    break;
                case ProcedureType.TimeSynch:
                    string msg = "";
                    if (wea.Result == ProcedureResult.Success)
                    {
                        msg = Utils.GetTextFromKey(this._rsM, KEY_LOGGER_TIMESYNCH_OK);
                    }
                    else
                    {
                        msg = Utils.GetTextFromKey(this._rsM, KEY_LOGGER_TIMESYNCH_ERROR);
                    }
                    this._AddMessageToLogger(msg);
                    break;
                case ProcedureType.ApllicationReadFromDevice:
                    this._UISessionMngr.ProtectedMode4Settings = false;
                    break;
                case ProcedureType.ApplicationReadFromFile:
                    this._UISessionMngr.ProtectedMode4Settings = true;
                    break;
                default:
                    break;
            }
        }

        void UISessionMngr_LoadSessionExecuteEvent(object sender, Client.Session.SessMgrLoadExecuteEventArgs ea)
        {
            // Rebuilds the connected state from a loaded session in the same order as
            // btShowConn_Click: connection type, interface, menus, log line. If the interface is
            // open, the session's network values go to the client and the loaded devices are
            // added. Templates are then reapplied to devices that have a profile and removed from
            // those that don't, and the client's watches with Standard or Both visualisation are
            // shown.
            this._connType = this._client.ConnectionType;

            this._UINetMngr.AddInterface(this._client.CurrentN2NetworkInterface, this._client.ConnectionType);
            this._updateUIAfterConnect(this._client.CurrentN2NetworkInterface);
            this._UILoggerMngr.AddLineToLogger(this._client.ConnectionType + " " + this._rsM.GetString("KEY_LOGGER_ON") + " " + this._client.CurrentN2NetworkInterface.Name.ToString() + " " + this._rsM.GetString("KEY_LOGGER_OPENED") + " ");

            if (this._client.CurrentN2NetworkInterface != null && this._client.CurrentN2NetworkInterface.IsOpened)
            {
                this._client.SetNetworkParameters(this._UISessionMngr.Timeout, this._UISessionMngr.Retries);
                // The event data must be a SessMgrLoadDevicesEventArgs; otherwise the casts throw
                // InvalidCastException.
                this.AddedDevices(new List<JALBERIO.FXCommProN2.Client.IN2Device>(((Client.Session.SessMgrLoadDevicesEventArgs)ea).Devices));
                foreach (JALBERIO.FXCommProN2.Client.IN2Device dev in ((Client.Session.SessMgrLoadDevicesEventArgs)ea).Devices)
                    if (this._UIWatchMngr.UIWatchTemplateMngr.IsDeviceAppliedOnTemplate(dev.N2Address))
                    {
                        if (dev.N2Profile != null)
                            this._UIWatchMngr.ApplyWatchTemplate(dev as JALBERIO.FXCommProN2.Client.IFxDevice);
                        else
                            this._UIWatchMngr.RemoveWatchTemplate(dev as JALBERIO.FXCommProN2.Client.IFxDevice);
                    }

                foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point point in this._client.WatchList)
                {
                    if (point.WatchVisualization == eWatchVisualization.Standard || point.WatchVisualization == eWatchVisualization.Both)
                    {
                        this._UIWatchMngr.AddWatchToStandardView(point);
                    }
                }
                if (this._UIWatchMngr.UIWatchTemplateMngr.ExistTemplate)
                {
                    this._UIWatchMngr.SortWatchTemplate();
                }
            }
        }

		private void _doSplash()
        {  
            JALBERIO.UI.Controls.SplashDialog splash = new JALBERIO.UI.Controls.SplashDialog(this._cultureInfo);
            string[] version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString().Split('.');

            splash.ToolVersion = Utils.GetTextFromKey(this._rsM, "KEY_SPLASH_VERSION") + version[0] + "." + version[1] + "." + version[2];
            splash.Copyright = Utils.GetTextFromKey(this._rsM, "KEY_SPLASH_COPYRIGHT");
            splash.Rights = Utils.GetTextFromKey(this._rsM, "KEY_SPLASH_RIGHTS");
            splash.ToolImage = Properties.Resources.Splash;
            splash.OpacityTimeout = 10;
            splash.SplashTimeout = 4000;

            // ShowDialog blocks this thread until the splash closes or the constructor aborts the
            // thread.
            splash.ShowDialog();
        }

        private void _updateNetworkCongestionBar()
        {
            // Every WORKER_SATURATION_VALUE (100) ms, the client's worker occupancy, or 0 without
            // an interface, is pushed to SetWorkerBarValue. The abort from MainUI_FormClosing
            // arrives as a ThreadAbortException and ends the loop.
            try
            {
			    while (this.bUpdateNetCongestionBar)
			    {
				    Thread.Sleep(WORKER_SATURATION_VALUE);
                    if (this._client.CurrentN2NetworkInterface != null)
                    {
					    this.SetWorkerBarValue(this._client.WorkerOccupancyPercent);
				    }
				    else
				    {
					    this.SetWorkerBarValue(0);
				    }
			    }
            }
            catch (ThreadAbortException)
            {
                this.bUpdateNetCongestionBar = false;
            }
        }

		/// <summary>
		/// Called from the congestion thread. Invoke blocks that thread until the UI thread has run
		/// the update, so while the saturation message box is open no further updates are made.
		/// </summary>
		private void SetWorkerBarValue(int val)
		{
			//InvokeRequired required compares the thread ID of the
			//calling thread to the thread ID of the creating thread.
			//If these threads are different, it returns true.
			if (this.InvokeRequired)
			{
				SetWorkerBarValueCallback d = new SetWorkerBarValueCallback(SetWorkerBarValue);
				this.Invoke(d, new object[] { val });
			}
			else
			{
                // The bar shows the client's occupancy read again at this point, while the
                // saturation logic below uses val.
                DevComponents.DotNetBar.BaseItem wpbStatus = _GetStatusBarControlByKey("wpbStatus");
                if (wpbStatus is DevComponents.DotNetBar.ProgressBarItem)
                {
					((DevComponents.DotNetBar.ProgressBarItem)wpbStatus).Value = this._client.WorkerOccupancyPercent;
                    ((DevComponents.DotNetBar.ProgressBarItem)wpbStatus).Text = this._client.WorkerOccupancyPercent.ToString() + "%";
                }

                // Hysteresis: at exactly 100, operations are blocked and one warning is shown;
                // between 85 and 99 nothing changes; below 85, operations are allowed again and a
                // later 100 warns again. Example: the sequence 100, 90, 80 gives blocked, still
                // blocked, allowed.
                if (!this._bMessageActive && (val == WORKER_SATURATION_VALUE))
				{
			    	this.bCanDoOperation = false;
                    this._bMessageActive = true;
			    	MessageBox.Show(this._rsM.GetString("KEY_MSGBOX_ERROR_NETWORKSATURATION"), 
						this._rsM.GetString("KEY_MSGBOX_WARNING"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                else if (val < 85)
                {
                    this._bMessageActive = false;
				    this.bCanDoOperation = true;
                }
                //set the Update Network Congestion back active
                this.bUpdateNetCongestionBar = true;
			}
		}

		/// <summary>
		/// Firmware download. After the dialog, and only while the interface is still open: unless
		/// cancelled, a single online device gets its profile reloaded. Every selected device then
		/// loses its standard, template and client watches, online devices get their firmware
		/// version reset and details refreshed, and the profile view is cleared. Device and watch
		/// polling restart last.
		/// </summary>
		private void _StartDownloadFwWizard(List<JALBERIO.FXCommProN2.Client.IN2Device> selDev)
		{
			using (FrmDownloadAppProgress downloadForm = new FrmDownloadAppProgress(selDev, this._AddMessageToLogger, this._rsM, ref _client, true, true))
			{
				downloadForm.Owner = this;
				DialogResult dlgResult = downloadForm.ShowDialog();

                if (this._client.CurrentN2NetworkInterface != null && this._client.CurrentN2NetworkInterface.IsOpened)
                {
                    if (dlgResult != System.Windows.Forms.DialogResult.Cancel)
                    {
                        // 4 single device update info in profile manager
                        if (selDev.Count == 1 && (selDev[0].NetworkStatus != NetworkStatus.Offline))
                        {
                            this._UIProfMngr.LoadCommProN2Profile(selDev[0]);
                        }
					
                        // remove eventually  devices from the watchin and standard view
                        
                        foreach (JALBERIO.FXCommProN2.Client.IN2Device dev in selDev)
                        {
                            List<JALBERIO.FXCommProN2.Client.ICommProN2Point> listPoints = this._UIWatchMngr.GetStandardPointsByDevice(dev.N2Address.ToString());

                            foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in listPoints)
                            {
                                this._UIWatchMngr.RemoveWatchFromStandardView(p);
                            }
                            if (this._UIWatchMngr.UIWatchTemplateMngr.IsDeviceAppliedOnTemplate(dev.N2Address))
                                this._UIWatchMngr.RemoveWatchTemplate(dev as JALBERIO.FXCommProN2.Client.IFxDevice);
                            this._client.RemoveWatchByDevice(dev);
                            if (dev.NetworkStatus != NetworkStatus.Offline)
                            {
                                // Reset device FW version, the IN2Device will be updated by explore profile event
                                dev.ReSetFwVersion();
                                this._UIDetailsMngr.UpdateDetails(dev);
                            }
                        }
                        this._UIProfMngr.ClearCommProN2Profile();
                    }

                    this._client.StartDevicesPolling();
                    this._client.StartWatchPolling();
                }
			}
		}

        private void _StartDownloadWizard(List<JALBERIO.FXCommProN2.Client.IN2Device> selDevs)
        {
            // Application download, with IOM download allowed according to the configuration.
            // Polling restarts first here. Unless the dialog was cancelled, a single selected
            // device gets its profile reloaded, and only the devices the dialog reports as
            // downloaded lose their watches.
            using (FrmDownloadAppProgress downloadForm = new FrmDownloadAppProgress(selDevs, this._AddMessageToLogger, this._rsM, ref _client, false, this._enableIomAppDownload))
            {
              	downloadForm.Owner = this;
                DialogResult dlgResult = downloadForm.ShowDialog();

                if (this._client.CurrentN2NetworkInterface != null && this._client.CurrentN2NetworkInterface.IsOpened)
                {
                    this._client.StartDevicesPolling();
                    this._client.StartWatchPolling();

                    if (dlgResult != System.Windows.Forms.DialogResult.Cancel)
                    {
                        if (selDevs.Count == 1)
                        {
                            this._UIProfMngr.LoadCommProN2Profile(selDevs[0]);
                        }

                        // remove eventually devices from the watch and standard view
                        foreach (JALBERIO.FXCommProN2.Client.IN2Device dev in downloadForm.DownloadedDevices)
						{
							// remove device watches in standard view
							List<JALBERIO.FXCommProN2.Client.ICommProN2Point> listPoints = this._UIWatchMngr.GetStandardPointsByDevice(dev.N2Address.ToString());
							foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in listPoints)
							{
								this._UIWatchMngr.RemoveWatchFromStandardView(p);
							}
							
							// remove device watches and device from custom view
							if (this._UIWatchMngr.UIWatchTemplateMngr.IsDeviceAppliedOnTemplate(dev.N2Address))
							{
								this._UIWatchMngr.RemoveWatchTemplate(dev as JALBERIO.FXCommProN2.Client.IFxDevice);
							}
							
							// remove watches from client
							this._client.RemoveWatchByDevice(dev);
						}
                        this._UIProfMngr.ClearCommProN2Profile();
                    }
                }

                downloadForm.Dispose();
            }
        }

		private void ScanByRange(int StartAddr, int StopAddr)
		{
			// AddDevice with a range starts the scan, then the modal scanning dialog blocks here
			// until _client_OperationResultEvent closes it. Its title is the looked-up text plus
			// the range; for example, 1 and 20 append " (1 - 20)". AddedDevices resets the wait
			// cursor.
			this._client.AddDevice(StartAddr, StopAddr, this._client.CurrentN2NetworkInterface);
			
			this.Cursor = Cursors.WaitCursor;
			
			string strScanText = Utils.GetTextFromKey(this._rsM, MainUI.KEY_SCANNING_FORM_NAME);
			string strScanTextTmp = strScanText;
			strScanText = strScanTextTmp + " (" + StartAddr.ToString() + " - " + StopAddr.ToString() + ")";

			
			this._frmWaitForScan = new frmScanning(strScanText);
			this._frmWaitForScan.Owner = this;
			this._frmWaitForScan.ShowDialog();
		}

		#endregion

		#region Private Methods
		/// <summary>
		/// Disconnected state: only Load Session, Load Watch Template, Exit, Open Connection,
		/// Unpack Skin, Settings and About are enabled in the menus, and Open Connection, Settings
		/// and About on the toolbar. Plugins and firmware recovery are disabled. Used at start and
		/// after each disconnect.
		/// </summary>
		private void _SetUI_DefaultValue()
		{
            this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_LOAD_SESSION, true);
            this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_SAVE_SESSION, false);
            this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_LOAD_WATCH_TEMPLATE, true);
            this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_SAVE_WATCH_TEMPLATE, false);
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_FILE, (int)eMnuBarFile.KEY_MNUBAR_FILE_EXIT, true);

            //Connection Toolbar & Menu Entries
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_CONNECTION, (int)eMnuBarConnection.KEY_MNUBAR_CONNECTION_OPEN, true);
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_CONNECTION, (int)eMnuBarConnection.KEY_MNUBAR_CONNECTION_CLOSE, false);


            // Network Toolbar & Menu Entry
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_NETWORK, (int)eMnuBarNetwork.KEY_MNUBAR_NETWORK_SCAN, false);
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_NETWORK, (int)eMnuBarNetwork.KEY_MNUBAR_NETWORK_AUTOSCAN, false);

            // Tools Menu & Settings Menu Entries
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_TOOLS, (int)eMnuBarSettings.KEY_MNUBAR_TOOLS_UNPACK_SKIN, true);
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_TOOLS, (int)eMnuBarSettings.KEY_MNUBAR_TOOLS_SETTINGS_CHANGE, true);
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_TOOLS, (int)eMnuBarSettings.KEY_MNUBAR_TOOLS_FW_RECOVERY, false);

            //Plugins Menu entries
            this._setPluginsState(false);

            // About Menu entry
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_ABOUT, (int)eMnuBarAbout.KEY_MNUBAR_ABOUT_ABOUT, true);

            
            //Disable ToolBars
            //Toolbar : Connection 
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Connection, (int)eToolBarConnection.KEY_TOOLBAR_OPEN_CONNECTION, true);
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Connection, (int)eToolBarConnection.KEY_TOOLBAR_CLOSE_CONNECTION, false);

            // Network Toolbar
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Network, (int)eToolBarNetwork.KEY_TOOLBAR_NETWORK_SCAN, false);
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Network, (int)eToolBarNetwork.KEY_TOOLBAR_NETWORK_AUTOSCAN, false);

            // Generic Toolbar
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Generic, (int)eToolBarGeneric.KEY_TOOLBAR_GENERIC_SETTINGS, true);
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Generic, (int)eToolBarGeneric.KEY_TOOLBAR_GENERIC_ABOUT, true);
		}

        private void _updateUIAfterConnect(JALBERIO.FXCommProN2.Server.Interfaces.IN2NetworkInterface iface)
        {
            // Save Session needs an N2 connection and at least one device in the network view.
            bool isEnabled = this._connType == ConnectionType.N2Connection && this._UINetMngr.DeviceItemNumber != 0 ? true : false ;
            this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_SAVE_SESSION, isEnabled);

            //Disable the Connection Toolbar & Menu Entries
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_CONNECTION, (int)eMnuBarConnection.KEY_MNUBAR_CONNECTION_OPEN, false);
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_CONNECTION, (int)eMnuBarConnection.KEY_MNUBAR_CONNECTION_CLOSE, true);

            // Enable the Tools Menu & About Menu Entries
            this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_TOOLS, (int)eMnuBarSettings.KEY_MNUBAR_TOOLS_FW_RECOVERY, true);
            this._setPluginsState(true);

            // Enable or Disable the Network Related Entries depending on the connection type
            if (iface.LogicalAddress == null)
            {
                this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_NETWORK, (int)eMnuBarNetwork.KEY_MNUBAR_NETWORK_SCAN, true);
                this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_NETWORK, (int)eMnuBarNetwork.KEY_MNUBAR_NETWORK_AUTOSCAN, true);

                // Enable Scanning toolbar icons
                this._ToolBar_SetSubMenuItemStatus(eToolBar.Network, (int)eToolBarNetwork.KEY_TOOLBAR_NETWORK_SCAN, true);
                this._ToolBar_SetSubMenuItemStatus(eToolBar.Network, (int)eToolBarNetwork.KEY_TOOLBAR_NETWORK_AUTOSCAN, true);
            }
            else
            {
                this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_NETWORK, (int)eMnuBarNetwork.KEY_MNUBAR_NETWORK_SCAN, false);
                this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_NETWORK, (int)eMnuBarNetwork.KEY_MNUBAR_NETWORK_AUTOSCAN, false);

                // Disable Scanning toolbar icons
                this._ToolBar_SetSubMenuItemStatus(eToolBar.Network, (int)eToolBarNetwork.KEY_TOOLBAR_NETWORK_SCAN, false);
                this._ToolBar_SetSubMenuItemStatus(eToolBar.Network, (int)eToolBarNetwork.KEY_TOOLBAR_NETWORK_AUTOSCAN, false);
            }
            
            
            // Enable Close Connection toolbar icons
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Connection, (int)eToolBarConnection.KEY_TOOLBAR_OPEN_CONNECTION, false);
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Connection, (int)eToolBarConnection.KEY_TOOLBAR_CLOSE_CONNECTION, true);
            
            // change status icon
            DevComponents.DotNetBar.BaseItem lbStatusConn = _GetStatusBarControlByKey("lbStatusConn");
            // A missing or differently typed status item is skipped by the type test.
            if (lbStatusConn is DevComponents.DotNetBar.LabelItem)
            {
                ((DevComponents.DotNetBar.LabelItem)lbStatusConn).Icon = Properties.Resources.ball_green;
                ((DevComponents.DotNetBar.LabelItem)lbStatusConn).Text = this._rsM.GetString("KEY_MAINUI_STATUSBAR_STATUS_CONNECTED");
            }
        }

        /// <summary>
        /// Resets menus and toolbar to the default state, shows the red not-connected status and
        /// empties the connection type label.
        /// </summary>
        private void _updateUIAfterDisconnect()
        {
            this._SetUI_DefaultValue();

            DevComponents.DotNetBar.BaseItem lbStatusConn = _GetStatusBarControlByKey("lbStatusConn");
            if (lbStatusConn is DevComponents.DotNetBar.LabelItem)
            {
                ((DevComponents.DotNetBar.LabelItem)lbStatusConn).Icon = Properties.Resources.ball_red;
                ((DevComponents.DotNetBar.LabelItem)lbStatusConn).Text = this._rsM.GetString("KEY_MAINUI_STATUSBAR_STATUS_NOTCONNECTED");
            }

            DevComponents.DotNetBar.BaseItem lbStatusConnType = _GetStatusBarControlByKey("lbStatusConnType");
            if (lbStatusConnType is DevComponents.DotNetBar.LabelItem)
            {
                ((DevComponents.DotNetBar.LabelItem)lbStatusConnType).Text = "";
            }           
        }

		private void _updateSessionMenuItem(eMnuBarFile item, bool enabled)
		{
			this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_FILE, (int)item, enabled);
		}


        /// <summary>
        /// Disables every toolbar button; used when no network interface is installed.
        /// </summary>
        private void _disableToolbarIcons()
        {
            foreach (List<DevComponents.DotNetBar.ButtonItem> li in this._ToolBars)
                foreach (DevComponents.DotNetBar.ButtonItem bi in li)
                    bi.Enabled = false;
        } 

        /// <summary>
        /// This method gestures all the menu and toolbar icons used inside the MainUI
        /// HERE we manage the optimization of network operations 
        /// </summary>
        /// <param name="Args"></param>
        private void PerformOperation(object sender, UIOperationEventArgs Args)
        {
            // Central dispatcher for manager requests. Pending window messages are processed
            // first, and nothing runs while bCanDoOperation is false, which means while the
            // network is saturated. Unknown operation types are ignored.
            JALBERIO.FXCommProN2.Client.IFxDevice dev = null;

            Application.DoEvents();

            if (this.bCanDoOperation)
			{
                switch (Args.OperationType)
                {
                    #region profile based menu

                    case eUIOperationType.DeviceAdd:
                        // With no interface yet, adding a device means opening a connection first.
                        if (this._client.CurrentN2NetworkInterface == null)
                        {
                            this.btShowConn_Click();
                        }
                        else
                        {
                            this.btScan_Click();
                        }
                        break;
                    case eUIOperationType.DeviceRemove:
                        this.btRemove_Click();
                        // SessionManager: when all device are removed set Save session is disabled  
                        this._updateSessionMenuItem(eMnuBarFile.KEY_MNUBAR_SAVE_SESSION, !(this._UINetMngr.DeviceItemNumber == 0));
                        break;
                    case eUIOperationType.DeviceRename:
                        this.btRename_Click();
                        break;
                    case eUIOperationType.DeviceDetails:
                        // Refreshes whichever kind of details is currently on display.
                        if (this._UIDetailsMngr.isDisplayingDeviceDetails)
                        {
                            this._UIDetailsMngr.Refresh(eUIOperationType.DeviceDetails);
                        }
                        else
                        {
                            this._UIDetailsMngr.Refresh(eUIOperationType.PointDetails);
                        }
                        break;
                    case eUIOperationType.DeviceStatusChanged:
                        // Only the first device of the event is handled. Offline: its watched
                        // points stop polling, their watches are marked invalid and its profile is
                        // cleared. Online with a profile: polling restarts and the watches become
                        // valid. Online without a profile, for an FX device: its watches are
                        // removed through _removeDeviceAppIdMismatch.
                        UIDeviceOperationEventArgs devArgs = (UIDeviceOperationEventArgs)Args;
                        List<JALBERIO.FXCommProN2.Client.ICommProN2Point> listPoints = this._UIWatchMngr.GetAllPointsByDevice(devArgs.Devices[0].N2Address);
                        this._UIDetailsMngr.UpdateDetails(devArgs.Devices[0]);

                        if (devArgs.Devices[0].NetworkStatus == NetworkStatus.Offline)
                        {
                            if (listPoints != null && listPoints.Count > 0)
                            {
                                foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point point in listPoints)
                                {
                                    this._client.DisableWatchPolling(point);
                                }
                                this._UIWatchMngr.InvalidateWatchesByDevice(devArgs.Devices[0]);
                            }
                            // device disconnected -> we empty the point list
                            this._UIProfMngr.ClearCommProN2Profile(devArgs.Devices[0].N2Address);
                        }
                        else
                        {
                            if (devArgs.Devices[0].N2Profile != null)
                            {
                                if (listPoints != null && listPoints.Count > 0)
                                {
                                    foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point point in listPoints)
                                    {
                                        this._client.EnableWatchPolling(point);
                                    }
                                    this._UIWatchMngr.ValidateWatchesByDevice(devArgs.Devices[0]);
                                }
                            }
                            else
                            {
                                if (devArgs.Devices[0] is JALBERIO.FXCommProN2.Client.IFxDevice)
                                {
                                    _removeDeviceAppIdMismatch(devArgs.Devices[0] as JALBERIO.FXCommProN2.Client.IFxDevice);
                                }
                            }
                        }
                        this._UIProfMngr.ContextMenuIsEnabled = true;
                        break;
                    #endregion

                    #region watch manager based menu (template)

                    case eUIOperationType.DefineTemplate:
                        // Uses the first selected device, exploring it first if needed; if it is
                        // still not explored, the command ends. Otherwise every device's template
                        // watches are removed before the new template is defined, so the new
                        // template starts with no device applied.
                        dev = (JALBERIO.FXCommProN2.Client.IFxDevice)this._UINetMngr.SelectedDevices[0];
                        if (!dev.IsExplored)
                        {
                            this.cmdExploreProf_Click();
                        }
                        if (dev.IsExplored)
                        {
                            foreach (JALBERIO.FXCommProN2.Client.IN2Device device in this._client.Devices)
                            {
                                if (this._UIWatchMngr.UIWatchTemplateMngr.IsDeviceAppliedOnTemplate(device.N2Address))
                                    this._removeDeviceAndWatchesFromTemplate(device);
                            }                           
                            this._UIWatchMngr.DefineWatchTemplate(dev);
                        }
                        break;

                    case eUIOperationType.ApplyTemplate:
                        // Each selected device is explored if needed and then receives the
                        // template, and the template view is sorted once afterwards. Without an
                        // applicable template, an information message is shown instead.
                        if (this._UIWatchMngr.UIWatchTemplateMngr.TemplateCanBeApplied)
                        {
                            foreach (JALBERIO.FXCommProN2.Client.IN2Device d in this._UINetMngr.SelectedDevices)
                            {
                                dev = (JALBERIO.FXCommProN2.Client.IFxDevice)d;
                                if (!dev.IsExplored)
                                {
                                    this.cmdExploreProf_Click();
                                }
                                if (dev.IsExplored)
                                {
                                    this._UIWatchMngr.ApplyWatchTemplate(dev);
                                }
                            }
                            this._UIWatchMngr.SortWatchTemplate();
                            
                        }
                        else MessageBox.Show(Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_SAVE_TEMPLATE_TEXT),
                                Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_SAVE_TEMPLATE_TITLE), MessageBoxButtons.OK, MessageBoxIcon.Information);
                        break;

                    case eUIOperationType.RemoveTemplate:
                        dev = (JALBERIO.FXCommProN2.Client.IFxDevice)this._UINetMngr.SelectedDevices[0];
                        this._UIWatchMngr.RemoveWatchTemplate(dev);
                        break;

                    #endregion

                    #region point or template operations

                    case eUIOperationType.PointDetails:
                        this._UIDetailsMngr.Refresh(eUIOperationType.PointDetails);
                        break;

                    case eUIOperationType.PointRead:
                        this._UIOperationReadPoint((UIPointOperationEventArgs)Args);
                        break;
                        
                    case eUIOperationType.PointWrite:
                        this._UIOperationWritePoint((UIPointOperationEventArgs)Args);
                        break;
                        
                    case eUIOperationType.PointOverride:
                        this._UIOperationOverridePoint((UIPointOperationEventArgs)Args);
                        break;

                    case eUIOperationType.PointRelease:
                        this._UIOperationReleasePoint((UIPointOperationEventArgs)Args);
                        break;

                    case eUIOperationType.CustomPointEdit:
                        this._UIOperationEditCustomPoint((UIPointOperationEventArgs)Args);
                        break;

                    case eUIOperationType.WatchAdd:
                    // Both single and every-watch adds go to the tab currently selected in the
                    // watch view.
                    case eUIOperationType.EveryWatchAdd:
                        this._UIOperationWatchAdd( ((UIPointOperationEventArgs)Args).Points, this._UIWatchMngr.SelectedTab);
                        break;

                    case eUIOperationType.WatchRemove:
                    case eUIOperationType.EveryWatchRemove:
                        // From the profile view, the given points leave the selected tab. From the
                        // watch view's Standard tab, the watch view's own selection is used
                        // instead of the event points. On other tabs, only the client watch of
                        // points that no view still holds is dropped.
                        if (sender == this._UIProfMngr)
                            this._UIOperationWatchRemove(((UIPointOperationEventArgs)Args).Points, this._UIWatchMngr.SelectedTab);
                        else
                        {
                            if (this._UIWatchMngr.SelectedTab == eWatchTabs.Standard)
                                this._UIOperationWatchRemove(this._UIWatchMngr.SelectedPoints, eWatchTabs.Standard);
                            else
                            {
                                foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in ((UIPointOperationEventArgs)Args).Points)
                                {
                                    if (!this._UIWatchMngr.Contains(p))
                                    {
                                        this._client.RemoveWatch(p);
                                    }
                                }
                            }
                        }
                        break;

                    case eUIOperationType.WatchChangePointPoll:
                        this._UIOperationWatchChangePointPollRate(((UIPointOperationEventArgs)Args).Points);
                        break;

                    case eUIOperationType.PollingTemplatePoint:
                        this._pollingTemplatePoint(((UIPointOperationEventArgs)Args).Points);                        
                        break;

                    #endregion

                    #region watch menu

                    case eUIOperationType.LoadWatchTemplate:
                        this._UIWatchMngr.LoadWatchTemplate();
                        break;

                    case eUIOperationType.SaveWatchTemplate:
                        this._UIWatchMngr.SaveWatchTemplate();
                        break;

                    case eUIOperationType.ClearWatchTemplate:
                        		// Each device's template points are dropped before the template
                        		// itself is cleared.
                        		foreach (JALBERIO.FXCommProN2.Client.IN2Device device in ((UIDeviceOperationEventArgs)Args).Devices)
			                		this._removeDeviceAndWatchesFromTemplate(device);
                        		this._UIWatchMngr.ClearWatchTemplate();
                        break;

                        case eUIOperationType.RemoveWatchedDevice:
                        		foreach (JALBERIO.FXCommProN2.Client.IN2Device device in ((UIDeviceOperationEventArgs)Args).Devices)
			                		this._removeDeviceAndWatchesFromTemplate(device);
                        break;

                        
                    case eUIOperationType.ExportDeviceWatchData:
                        this._UIWatchMngr.ExportWatchData();
                        break;

                    #endregion

                    #region file & applications

                    case eUIOperationType.DownloadFw:
                        this.btDownloadFw_Click();
                        break;

                    case eUIOperationType.DownloadStdApplication:
                    case eUIOperationType.DownloadPlusApplication:
                        this.btDownloadApd_Click();
                        break;

                    case eUIOperationType.UploadApplication:
                        this.btUploadApplication();
                        break;

                    case eUIOperationType.StartApp:
                        // Start and stop act on the first selected device, only when it is a
                        // master, and log the command.
                        List<JALBERIO.FXCommProN2.Client.IN2Device> https = this._UINetMngr.SelectedDevices;
                        if (https[0] is JALBERIO.FXCommProN2.Client.IFxMasterDevice)
                        {
                            this._client.ForceApplicationRunStatus(https[0] as JALBERIO.FXCommProN2.Client.IFxMasterDevice, eForceApplicationStatus.Start);
                            this._UILoggerMngr.AddLineToLogger(this._rsM.GetString(KEY_LOGGER_START_APP) + " " + https[0].Name + " ");
                        }
                        break;

                    case eUIOperationType.StopApp:
                        List<JALBERIO.FXCommProN2.Client.IN2Device> bootstraps = this._UINetMngr.SelectedDevices;
                        if (bootstraps[0] is JALBERIO.FXCommProN2.Client.IFxMasterDevice)
                        {
                            this._client.ForceApplicationRunStatus(bootstraps[0] as JALBERIO.FXCommProN2.Client.IFxMasterDevice, eForceApplicationStatus.Stop);
                            this._UILoggerMngr.AddLineToLogger(this._rsM.GetString(KEY_LOGGER_STOP_APP) + " " + bootstraps[0].Name + " ");
                        }
                        break;

                    case eUIOperationType.ExploreProfile:
                        //let's load the EDE/PRN explorer
                        this.cmdExploreProf_Click();
                        //and then update infos in the details info
                        this._UIDetailsMngr.Refresh(eUIOperationType.DeviceDetails);
                        break;

                    case eUIOperationType.UploadTrend:
                        this._UIOperationTrendUpload();
                        break;

                    #endregion

                    #region subnet & passthrough menu

                    case eUIOperationType.OpenSubNet:
                        this.btOpenSubnet();
                        break;

                    case eUIOperationType.CloseSubNet:
                        this.btCloseSubnet();
                        break;

                    case eUIOperationType.AttachDevice:
                        this.btAttachDevice();
                        break;

                    case eUIOperationType.DetachDevice:
                        this.btDetachDevice();
                        break;
                    #endregion

                    #region time synchronization operation

                    case eUIOperationType.SendTimeSynch:
                        this._UIOperationSendTimeSynchToSelectedDevices();
                        break;

                    #endregion

                    #region generic menu, logger & details manager
    
                    case eUIOperationType.LoggerClear:
                        this._UILoggerMngr.ClearLogger();
                        break;
                        
                    case eUIOperationType.LoggerSave:
                        this.cmdSaveLogFile();
                        break;

                    case eUIOperationType.ChangeSettings:
                        this._uiOperationSettings(((UISettingsOperationEventArgs)Args).Settings);
                        break;

                    case eUIOperationType.CloseConnection:
                        // A close requested by the session manager happens without a warning; from
                        // any other sender it is announced as a lost connection.
                        if (sender == this._UISessionMngr)
                        {
                            this._CloseConnection(this, false);
                        }
                        else
                        {
                            this._CloseConnection(this, true);
                        }
                        break;

                    #endregion

                    case eUIOperationType.GraphicCommissioning:
                        this.btLaunchSkin();
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Returns true at the first pass-through device that is still attached, after a warning;
        /// the download commands then skip the wizard. An empty list returns false.
        /// </summary>
        private bool IsDetachRequired(List< JALBERIO.FXCommProN2.Client.IN2Device > selDev ) 
                                        // returns true if detach required
        {
            for (int i=0; i < selDev.Count; i++)
            {
                if ((selDev[i] is JALBERIO.FXCommProN2.Client.IPassThroughDevice) && (selDev[i].IsAttached))
                {
                    MessageBox.Show(_rsM.GetString(MainUI.KEY_PASSTHROUGH_DETACH_NEEDED),
                        _rsM.GetString(MainUI.KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Warning);

                    return true;
                }
            }

            return false;
        }

		/// <summary>
		/// Delegates used to marshal calls onto the UI thread through Invoke.
		/// </summary>
		private delegate void AddLineToLoggerCallback(string sLine);
		private delegate void SetWorkerBarValueCallback(int val);
		private delegate void CloseConnectionCallback(Form frm, bool showWarning);


		private void _CloseConnection(Form frm, bool showWarning)
		{
			// Marshals onto the thread of frm. After the connection is closed, all forms that frm
			// owns are disposed, which ends any dialog still open on it.
			if (frm.InvokeRequired)
			{
				CloseConnectionCallback d = new CloseConnectionCallback(this._CloseConnection);
				frm.Invoke(d, new object[] { frm, showWarning });
			}
			else
			{
				if (showWarning)
				{
                    MessageBox.Show(Utils.GetTextFromKey(this._rsM, KEY_MSGBOX_CONNECTION_LOST),
					 	"", MessageBoxButtons.OK, MessageBoxIcon.Information);
				}

				this.bCloseConn_Click(false);
				if (frm.OwnedForms != null)
				{
					foreach (Form f in frm.OwnedForms)
					{
						f.Dispose();
					}
				}
				// Under Mono a modal dialog enables its owner again only when it is closed, not
				// when it is disposed.
				frm.Enabled = true;
			}
		}

		#endregion

		#region Watch or Template Operation Handlers

		private void _UIOperationReadPoint(UIPointOperationEventArgs Args)
		{
			// Custom points and multi-point reads go straight to the client. A single standard
			// point first drops the client watch of the previously read point unless the watch
			// view holds it, and is then read and remembered. Example: reading A and then B
			// removes A's watch unless A is in the watch view.
			if (!(Args.Points[0] is ICommProCustomPoint))
			{
				if (Args.Points.Count == 1)
				{
					if (this._previousSelectedPoint != null)
					{
						bool InWatchView = this._UIWatchMngr.Contains(this._previousSelectedPoint);
						if (!InWatchView)
						{
							this._client.RemoveWatch(this._previousSelectedPoint);
						}
					}
					this._client.ReadN2Point(Args.Points);
					this._previousSelectedPoint = Args.Points[0];
				}
				else
				{
					this._client.ReadN2Point(Args.Points);
				}
			}
			else
			{
				this._client.ReadN2Point(Args.Points);
			}
		}

        private void _UIOperationReadTemplatePoint(UIPointOperationEventArgs Args)
		{
            this._client.ReadN2TemplatePoint(Args.Points, 6);
		}

		private void _UIOperationWritePoint(UIPointOperationEventArgs Args)
		{
            // The editor is built for the first point. After OK, the value goes to all points of
            // the request, and a false return shows an error.
            JALBERIO.Common.Items.IItemEditor wrEditor = this._getItemEditor(Args);
			wrEditor.ShowEditor();
			if (wrEditor.DialogResult == System.Windows.Forms.DialogResult.OK)
			{
				if (!this._client.WriteN2Point(Args.Points, wrEditor.Value))
				{
                    MessageBox.Show(this._rsM.GetString("KEY_MSGBOX_ERROR_ERRWRTPOINT"),
                        this._rsM.GetString(KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
		}

		private void _UIOperationOverridePoint(UIPointOperationEventArgs Args)
		{
            // Same flow as writing, but the value is sent as an override.
            JALBERIO.Common.Items.IItemEditor ovrEditor = this._getItemEditor(Args);
			ovrEditor.ShowEditor();
			if (ovrEditor.DialogResult == System.Windows.Forms.DialogResult.OK)
			{
				if (!this._client.OverrideN2Point(Args.Points, ovrEditor.Value ))
				{
					MessageBox.Show(this._rsM.GetString("KEY_MSGBOX_ERROR_ERROVRPOINT"),
                        this._rsM.GetString(KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
		}

        private void _UIOperationEditCustomPoint(UIPointOperationEventArgs Args)
        {
            // The UI thread waits 500 ms before the editor is built. The edited value is written,
            // and a failure shows the override error text.
            Thread.Sleep(500);
            JALBERIO.Common.Items.IItemEditor ovrEditor = this._getItemEditor(Args);
            ovrEditor.ShowEditor();

            if (ovrEditor.DialogResult == DialogResult.OK)
            {
                if (!this._client.WriteN2Point(Args.Points, ovrEditor.Value))
                {
                    MessageBox.Show(this._rsM.GetString("KEY_MSGBOX_ERROR_ERROVRPOINT"),
                        this._rsM.GetString(KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

		private void _UIOperationReleasePoint(UIPointOperationEventArgs Args)
		{
			this._client.ReleaseN2Point(Args.Points);
		}

        private JALBERIO.Common.Items.IItemEditor _getItemEditor(UIPointOperationEventArgs Args)
        {
            JALBERIO.Common.Items.IItem item = null;
            // Only the first point decides the editor. PRN points get a new item built from their
            // long name and type, with the current value copied in; other points use their own
            // Item. The editor follows the current measure system.
            JALBERIO.FXCommProN2.Client.ICommProN2Point point = Args.Points[0];

            if (point.IsPRNPoint)
            {
                item = JALBERIO.Common.Items.ItemBuilder.Build(point.LongName, point.Type);
                item.Value = point.Value;
            }
            else
            {
                item = point.Item;
            }

            JALBERIO.UI.Editors.EditorFactory efc = new JALBERIO.UI.Editors.EditorFactory();

            JALBERIO.Common.Items.IItemEditor itemEditor = efc.CreateEditor(this._currentMeasureSystem, item);

            return itemEditor;
        }

        private JALBERIO.Common.Types.IValue _GetEditFormValue(JALBERIO.FXCommProN2.Client.ICommProN2Point Point)
		{
			JALBERIO.Common.Types.IType type = Point.Type;
			JALBERIO.Common.Types.IValue val = null;       
            // Returns the point's value when it is reliable; when it is not, the type's invalid
            // value if the type has one, otherwise null.
            if (!Point.IsReliable)
            {
                if (type.HasInvalid)
                {
                    val = type.Invalid;
				}
			}
			else
			{
				val = Point.Value;
			}
			return val;
		}

		#endregion

		#region Config Implementations

		private void _uiOperationSettings(Settings settings)
		{
            // Applies settings from the session manager. The scan range and units are stored and
            // passed on, and the network parameters and device polling rate go to the client.
            // Every watched row gets the new point polling rate, replacing rates that were set per
            // point.
            this._autoScanFrom = settings.AutoScanRangeFrom;
            this._autoScanTo = settings.AutoScanRangeTo;
            this._currentMeasureSystem = settings.UnitOfMeasure;

            this._UIDetailsMngr.SetMeasurementSystem(this._currentMeasureSystem);
            this._UIWatchMngr.SetMeasurementSystem(this._currentMeasureSystem);

            //sets the new timeout & retries params in FxClient Settings
            this._client.SetNetworkParameters(settings.Timeout, settings.Retries);
            //sets the device and point polling rates in FxClient Settings
            this._client.SetDevicePollingRate(settings.DevicePollRate);
            foreach (WatchedPointDataRow watchedPointRow in this._UIWatchMngr.Rows)
            {
                this._client.SetWatchPollingRate(watchedPointRow.Point, settings.PointPollRate);
                this._UIWatchMngr.RefreshWatch(watchedPointRow.Point);
            }
		}

        private void _removeDeviceAppIdMismatch(JALBERIO.FXCommProN2.Client.IFxDevice dev)
        {
            // Marshals to the UI thread with Invoke, then removes the device's watches from the
            // standard view, its template and the client.
            if (this.InvokeRequired)
            {
                RemoveDeviceAppIdMismatchCallBack d = new RemoveDeviceAppIdMismatchCallBack(this._removeDeviceAppIdMismatch);
                this.Invoke(d, new object[] { dev });
            }
            else
            {            
                List<JALBERIO.FXCommProN2.Client.ICommProN2Point> listPoints = this._UIWatchMngr.GetStandardPointsByDevice(dev);
                foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in listPoints)
                {
                    this._UIWatchMngr.RemoveWatchFromStandardView(p);
                }
                if (this._UIWatchMngr.UIWatchTemplateMngr.IsDeviceAppliedOnTemplate(dev.N2Address))
                    this._UIWatchMngr.RemoveWatchTemplate(dev);
                this._client.RemoveWatchByDevice(dev);
            }
        }

		private delegate void RemoveDeviceAppIdMismatchCallBack(JALBERIO.FXCommProN2.Client.IFxDevice dev);

        private void _removeDeviceAndWatchesFromTemplate(JALBERIO.FXCommProN2.Client.IN2Device device)
        {
		// The template points are collected before RemoveWatchTemplate runs; afterwards, each one
		// loses its client watch only if no watch view still holds it.
		List<JALBERIO.FXCommProN2.Client.ICommProN2Point> listPoints = this._UIWatchMngr.GetTemplatePointsByDevice(device.N2Address);
	                this._UIWatchMngr.RemoveWatchTemplate(device as JALBERIO.FXCommProN2.Client.IFxDevice);
	                foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in listPoints)
	                {
		                if (!this._UIWatchMngr.Contains(p))
		                {
			                this._client.RemoveWatch(p);
		                }
	                }
	}	

        private void _pollingTemplatePoint(List<JALBERIO.FXCommProN2.Client.ICommProN2Point> PointsList)
        {
            // After AddWatch, the session point polling rate is set only for points that are
            // absent from the client's WatchList.
            this._client.AddWatch(PointsList);
            foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in PointsList)
            {
                if (!this._client.WatchList.Contains(p))
                {
                    this._client.SetWatchPollingRate(p, this._UISessionMngr.PointPollingRate);
                }
            }
        }

        private void _UIOperationWatchAdd(List<JALBERIO.FXCommProN2.Client.ICommProN2Point> PointsList, eWatchTabs selTab)
        {
            // Every added point gets the session point polling rate and then appears in the
            // Standard or Custom view, whichever is selected; other tabs add nothing to a view.
            this._client.AddWatch(PointsList);

            foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in PointsList)
            {
                this._client.SetWatchPollingRate(p, this._UISessionMngr.PointPollingRate);

                if (selTab == eWatchTabs.Standard)
                {
                    this._UIWatchMngr.AddWatchToStandardView(p);
                }
                else if (selTab == eWatchTabs.Custom)
                {
                    this._UIWatchMngr.AddWatchToTemplateView(p);
                }
            }
        }

        private void _UIOperationWatchRemove(List<JALBERIO.FXCommProN2.Client.ICommProN2Point> PointsList, eWatchTabs selTab)
		{
			// A point leaves the client only when no watch view holds it any more, so a point
			// shown in both views keeps polling after leaving one of them.
			foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in PointsList)
			{
                if (selTab == eWatchTabs.Standard)
				{
                    this._UIWatchMngr.RemoveWatchFromStandardView(p);
				}
				else if (selTab == eWatchTabs.Custom)
				{
					this._UIWatchMngr.RemoveWatchFromTemplateView(p);
				}
				
				if (!this._UIWatchMngr.Contains(p))
				{
					this._client.RemoveWatch(p);
				}
			}
		}

		private void _UIOperationWatchChangePointPollRate(List<JALBERIO.FXCommProN2.Client.ICommProN2Point> PointsList)
		{
            FrmChgPtPollRate ftpr = null;

            // Several points open the dialog without a preset rate, and one point opens it with
            // its current rate. OK applies the chosen rate to every point and refreshes its row.
            if (PointsList.Count > 1)
            {
                ftpr = new FrmChgPtPollRate(this._rsM);
            }
            else
            {
                ftpr = new FrmChgPtPollRate(this._rsM, PointsList[0].PollingRate);
            }

            ftpr.Owner = this;
			ftpr.ShowDialog();
			if (ftpr.DialogResult == DialogResult.OK)
			{
				foreach (JALBERIO.FXCommProN2.Client.ICommProN2Point p in PointsList)
				{
					this._client.SetWatchPollingRate(p, ftpr.PointPollRate);
					this._UIWatchMngr.RefreshWatch(p);
				}
			}
		}

		private void _UIOperationSendTimeSynchToSelectedDevices()
		{
            // One request covers all selected devices. A sent line is logged per device, and the
            // outcome is logged later by _client_OperationResultEvent.
            List<JALBERIO.FXCommProN2.Client.IN2Device> selDev = this._UINetMngr.SelectedDevices;

            this._client.SendTimeSynchronization(selDev);

			for (int i=0; i<selDev.Count;i++)
			{
                this._AddMessageToLogger(selDev[i].Name  + " " + Utils.GetTextFromKey(this._rsM, KEY_LOGGER_TIMESYNCH_SENT));
			}
		}

		private void _UIOperationTrendUpload()
		{
			// The options dialog comes first; only OK starts the upload dialog with the chosen
			// trend options.
			frmTrendUpload frmTUpload = new frmTrendUpload(ref this._client, _rsM, this._UINetMngr.SelectedDevices);
			frmTUpload.Owner = this;
			if (frmTUpload.ShowDialog() == DialogResult.OK)
			{
				frmUploadProgress frmUpload = new frmUploadProgress(ref _client, _rsM, new LogThisMessageCallback(this._AddMessageToLogger), frmTUpload.TrendOptions);
				frmUpload.Owner = this;
				frmUpload.ShowDialog();
			}

        }
        #endregion

        #region  Menu & ToolBar Primitives

        private void MenuOrToolBarItemClicked(string ItemName)
		{
            // Names carry a menu or toolbar prefix; removing its length from the front gives the
            // enum name, e.g. _mnuBarKEY_MNUBAR_FILE gives KEY_MNUBAR_FILE. Menu and toolbar
            // entries for the same command lead to the same handler, and unmatched names are
            // ignored.
            if (ItemName.Contains(MENU_BAR_ITEM_PREFIX))
                ItemName = ItemName.Substring(MENU_BAR_ITEM_PREFIX.Length);
            else if (ItemName.Contains(TOOL_BAR_ITEM_PREFIX))
                ItemName = ItemName.Substring(TOOL_BAR_ITEM_PREFIX.Length);

            // Opening the File menu updates Save Watch Template according to whether the template
            // can be saved.
            if (ItemName == eMnuBar.KEY_MNUBAR_FILE.ToString())
                this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_FILE, (int)eMnuBarFile.KEY_MNUBAR_SAVE_WATCH_TEMPLATE, this._UIWatchMngr.UIWatchTemplateMngr.TemplateCanBeSaved);
            else
            {
                if (ItemName == eMnuBarFile.KEY_MNUBAR_LOAD_SESSION.ToString())
			        this.btnLoadSession_Click();

                else if (ItemName == eMnuBarFile.KEY_MNUBAR_SAVE_SESSION.ToString())
			        this.btnSaveSession_Click();

                else if (ItemName == eMnuBarFile.KEY_MNUBAR_LOAD_WATCH_TEMPLATE.ToString())
			        this.btnLoadWatchTemplate_Click();

                else if (ItemName == eMnuBarFile.KEY_MNUBAR_SAVE_WATCH_TEMPLATE.ToString())
			        this.btnSaveWatchTemplate_Click();

                else if (ItemName == eMnuBarFile.KEY_MNUBAR_FILE_EXIT.ToString())
			        this.Close();

                else if (ItemName == eMnuBarConnection.KEY_MNUBAR_CONNECTION_OPEN.ToString()
                        || ItemName == eToolBarConnection.KEY_TOOLBAR_OPEN_CONNECTION.ToString())
			        this.btShowConn_Click();

                else if (ItemName == eMnuBarConnection.KEY_MNUBAR_CONNECTION_CLOSE.ToString()
                        || ItemName == eToolBarConnection.KEY_TOOLBAR_CLOSE_CONNECTION.ToString())
				    this.bCloseConn_Click(true);
			
                else if (ItemName == eMnuBarNetwork.KEY_MNUBAR_NETWORK_SCAN.ToString()
                        || ItemName == eToolBarNetwork.KEY_TOOLBAR_NETWORK_SCAN.ToString())
				    this.btScan_Click();

                else if (ItemName == eMnuBarNetwork.KEY_MNUBAR_NETWORK_AUTOSCAN.ToString()
                        || ItemName == eToolBarNetwork.KEY_TOOLBAR_NETWORK_AUTOSCAN.ToString())
                    this.btAutoScan_Click();

                else if (ItemName == eMnuBarDeviceApplication.KEY_MNUBAR_DEVICE_APPLICATION_DOWNLOAD.ToString()
                        || ItemName == "btDownloadApd")
                    this.btDownloadApd_Click();
            
                else if (ItemName == eMnuBarSettings.KEY_MNUBAR_TOOLS_UNPACK_SKIN.ToString())
                    this.btUnpack_Click();

                else if (ItemName == eMnuBarSettings.KEY_MNUBAR_TOOLS_SETTINGS_CHANGE.ToString()
                        || ItemName == eToolBarGeneric.KEY_TOOLBAR_GENERIC_SETTINGS.ToString())
				    this.btSettings_Click();
               
                else if (ItemName == eMnuBarSettings.KEY_MNUBAR_TOOLS_FW_RECOVERY.ToString())
                {
                    // Firmware recovery needs an open interface; otherwise a warning is shown and
                    // nothing else happens.
                    if (this._client.CurrentN2NetworkInterface == null || (false == this._client.CurrentN2NetworkInterface.IsOpened))
                    {
                        MessageBox.Show(Utils.GetGenericConstFromResx(this._rsM, "CONNECTION_CLOSED"),
                            "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                    FrmFwRecovery frmfwRecovery = new FrmFwRecovery(this._rsM, this._client.CurrentN2NetworkInterface, this._client);
                    frmfwRecovery.ShowDialog(this);
                }
                else if (ItemName == eMnuBarAbout.KEY_MNUBAR_ABOUT_ABOUT.ToString()
                        || ItemName == eToolBarGeneric.KEY_TOOLBAR_GENERIC_ABOUT.ToString())
                    this.btAbout_Click();

                else if (this._pluginExists(ItemName))
                {
                    // Plugin items are named after their assembly, so the stripped name is what
                    // _pluginExists finds. A null plugin raises ApplicationException, and plugin
                    // errors are rethrown to the caller.
                    IN2Plugin plugin = this._loadAndLaunchPlugin(ItemName);
                    if (plugin == null)
                    {
                        throw new ApplicationException("Failed _loadAndLaunchPlugin");
                    }
                    try
                    {
                        plugin.Show(this._client.IN2ClientPlugin, true, _cultureInfo);
                    }
                    catch (IN2PluginException)
                    {
                        throw;
                    }
                }
            }
		}

		private void FxCommProInit()
		{
            // Order matters: the client comes first because the managers need it, and the template
            // manager is then shared with the network and profile managers. The bars come after
            // the managers because the status bar hands the logger its combo box. The congestion
            // thread starts once the status item it updates exists, the default menu state needs
            // the bars, and interfaces are queried last.
            this.bCanDoOperation = true;

			bool res = false;
			string sXmlDbPath = string.Empty;

			//while initializing all controls are already initialized
			try
			{
				// _debugMode picks the compatibility file path that matches how _detectXMLDBPath
				// found the folder.
				if (this._debugMode)
				{
                    sXmlDbPath = this._dbDataPath + FXDEVICE_COMP_FILE_PATH_DEBUG;
				}
				else
				{
                    sXmlDbPath = this._dbDataPath + FXDEVICE_COMP_FILE_PATH;
				}

                // ENABLE_APP_COMPATIBILITY_CHECK is read as a boolean from the application
                // settings; Convert.ToBoolean gives false for an absent setting.
                this._client = new N2Client(sXmlDbPath, Convert.ToBoolean(System.Configuration.ConfigurationManager.AppSettings.Get("ENABLE_APP_COMPATIBILITY_CHECK")));
                this._client.AddedDevicesEvent += new AddedDevicesHandler(this._client_AddedDevicesEvent);
                this._client.ProgressBarUpdateEvent += new ProgressBarHandler(this._client_ProgressBarUpdateEvent);
                this._client.ConnectionStatusChanged += new ConnectionStatusChangedHandler(this._client_ConnectionStatusChanged);
                this._client.OperationResultEvent += new OperationResultHandler(this._client_OperationResultEvent);

				res = true;
			}
			catch (FileNotFoundException fnfex)
			{
				// A missing database file is reported with its name and closes the form without
				// the exit prompt; the rest of the setup is skipped.
				res = false;
				StringBuilder sb = new StringBuilder(this._rsM.GetString("KEY_MISSING_DATABASE_FILE"));
				sb.Append(fnfex.FileName);
                MessageBox.Show(this._rsM.GetString("KEY_INIZIALIZATION_FAILED"), sb.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Error);
                this._forceShutDown = true;
                this.Close();
			}
			
			if (res)
			{
                this._enableIomAppDownload = Convert.ToBoolean(System.Configuration.ConfigurationManager.AppSettings.Get("ENABLE_IOM_APP_DOWNLOAD"));

				this._UINetMngr = new UINetworkManager(this.Size, this._layMan, this._rsM, this._client, this._imgBuilder, 
                                new LogThisMessageCallback(this._AddMessageToLogger), 
                                new EnableNetworkButtonCallback(this._EnableNetworkButton), this._enableIomAppDownload);
				this._UINetMngr.SelectedItemEvent += new SelectedItemHandler(this._UINetMngr_SelectedItemEvent);
				this._UINetMngr.PerformOperationEvent += new UIOperationHandler(this._UINetMngr_PerformOperationEvent);

				this._UIProfMngr = new UIProfileManager(this.Size, this._layMan, this._rsM, this._imgBuilder);
				this._UIProfMngr.SelectedItemEvent += new SelectedItemHandler(this._UIProfMngr_SelectedItemEvent);
				this._UIProfMngr.PerformOperationEvent += new UIOperationHandler(this._UIProfMngr_PerformOperationEvent);

                this._UIWatchMngr = new UIWatchManager(this.Size, this._layMan, this._rsM, this._imgBuilder);
				this._UIWatchMngr.SelectedItemEvent += new SelectedItemHandler(this._UIWatchMngr_SelectedItemEvent);
				this._UIWatchMngr.PerformOperationEvent += new UIOperationHandler(this._UIWatchMngr_PerformOperationEvent);

                // Requests from the template manager use the watch manager's handler, so they also
                // reach PerformOperation, with the template manager as sender.
                this._UIWatchMngr.UIWatchTemplateMngr.PerformOperationEvent += new UIOperationHandler(this._UIWatchMngr_PerformOperationEvent);

				this._UIDetailsMngr = new UIDetailsManager(this.Size, this._layMan, this._rsM, this._TestTeamVersionEnabled);

				this._UILoggerMngr = new UILoggerManager(this.Size, this._layMan, this._rsM);
				this._UILoggerMngr.PerformOperationEvent += new UIOperationHandler(this._UILoggerMngr_PerformOperationEvent);

                this._UISessionMngr = new UISessionManager(this._rsM, this._layMan, this._UINetMngr, this._UIWatchMngr, this._client);
                this._UISessionMngr.PerformOperationEvent += new UIOperationHandler(this._sessionMngr_PerformOperationEvent);
                this._UISessionMngr.LoadSessionExecuteEvent += new EventHandler<Client.Session.SessMgrLoadExecuteEventArgs>(UISessionMngr_LoadSessionExecuteEvent);
                this._UISessionMngr.InitStartupValues();

                this._UINetMngr.SetWatchTemplateManager(this._UIWatchMngr.UIWatchTemplateMngr);
                this._UIProfMngr.SetWatchTemplateManager(this._UIWatchMngr.UIWatchTemplateMngr);

                this._CreateFxCommProMenuBar();
                this._CreateFxCommProToolBar();
				this._CreateFxCommProStatusBar();
                // The flag is set before the thread starts, so its loop runs.
                this.bUpdateNetCongestionBar = true;
			    this.NetCongestionBarThread = new Thread(new ThreadStart(this._updateNetworkCongestionBar));
			    this.NetCongestionBarThread.Start();

				//Set UI Visibility to default values
                this._SetUI_DefaultValue();
				
				this._UILoggerMngr.AddLineToLogger(this._rsM.GetString("KEY_LOGGER_TOOLSTART"));
				
				this._layMan.Show();
				this.Focus();
				Application.DoEvents();

                // Queried after the window is shown. With no interface installed, the toolbars and
                // the network context menu are disabled, an error is shown and the form closes;
                // since _forceShutDown stays false, closing goes through the exit prompt.
                this._installedInterfaces = this._client.GetNetworkInterfaces();

				int numRes = this._installedInterfaces.Count;
                    
				if (numRes > 0)
				{
					this._UINetMngr.EnableContextMenu = true;
				}
				else
				{
					this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_CONNECTION, (int)eMnuBarConnection.KEY_MNUBAR_CONNECTION_OPEN, true);		
					this._disableToolbarIcons();
					this._UINetMngr.EnableContextMenu = false;
                    MessageBox.Show(this._rsM.GetString("KEY_MAINUI_MSGBOX_NOSERIAL"), this._rsM.GetString(KEY_MSGBOX_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    this.Close();
				}
			}
		}

		/// <summary>
		/// Builds the top items in eMnuBar order and their sub items in the order of the matching
		/// enum. Every sub item starts disabled and is enabled later by _SetUI_DefaultValue or
		/// _updateUIAfterConnect. Plugin items follow the built-in Tools items.
		/// </summary>
		private void _CreateFxCommProMenuBar()
		{
            //Main Menus & SubMenus
            this._MenuBar = new List<DevComponents.DotNetBar.ButtonItem>();
            DevComponents.DotNetBar.ButtonItem bi = null;
            string key = "";

            key = eMnuBar.KEY_MNUBAR_FILE.ToString();
            bi = new DevComponents.DotNetBar.ButtonItem(MENU_BAR_ITEM_PREFIX + key, Utils.GetTextFromKey(this._rsM, key));
			this._MenuBar.Add(bi);

            // subitems
            {
			    bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarFile.KEY_MNUBAR_LOAD_SESSION.ToString(), Properties.Resources.Load, true));
			    bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarFile.KEY_MNUBAR_SAVE_SESSION.ToString(), Properties.Resources.save, false));
                bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarFile.KEY_MNUBAR_LOAD_WATCH_TEMPLATE.ToString(), Properties.Resources.Load, true));
			    bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarFile.KEY_MNUBAR_SAVE_WATCH_TEMPLATE.ToString(), Properties.Resources.save, false));
			    bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarFile.KEY_MNUBAR_FILE_EXIT.ToString(), null, true));
            }

            key = eMnuBar.KEY_MNUBAR_CONNECTION.ToString();
			bi = new DevComponents.DotNetBar.ButtonItem(MENU_BAR_ITEM_PREFIX + key, Utils.GetTextFromKey(this._rsM, key));
			this._MenuBar.Add(bi);

            // subitems
            {
			    bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarConnection.KEY_MNUBAR_CONNECTION_OPEN.ToString(), Properties.Resources.web_connect, false));
                bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarConnection.KEY_MNUBAR_CONNECTION_CLOSE.ToString(), Properties.Resources.delete, false));
            }

            key = eMnuBar.KEY_MNUBAR_NETWORK.ToString();
			bi = new DevComponents.DotNetBar.ButtonItem(MENU_BAR_ITEM_PREFIX + key, Utils.GetTextFromKey(this._rsM, key));
			this._MenuBar.Add(bi);

            // subitems
            {
                bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarNetwork.KEY_MNUBAR_NETWORK_SCAN.ToString(), Properties.Resources.search, false));
                bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarNetwork.KEY_MNUBAR_NETWORK_AUTOSCAN.ToString(), Properties.Resources.favorits, false));
            }

            key = eMnuBar.KEY_MNUBAR_TOOLS.ToString();
            bi = new DevComponents.DotNetBar.ButtonItem(MENU_BAR_ITEM_PREFIX + key, Utils.GetTextFromKey(this._rsM, key));
			this._MenuBar.Add(bi);

            // subitems
            {
                bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarSettings.KEY_MNUBAR_TOOLS_UNPACK_SKIN.ToString(), Properties.Resources.unpack.ToBitmap(), false));
			    bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarSettings.KEY_MNUBAR_TOOLS_SETTINGS_CHANGE.ToString(), Properties.Resources.exec, false));
			    // Visibility of the firmware recovery item comes from
			    // FwUtils.FwBootProtectedAnyone.
			    bool allowed = JALBERIO.FXCommProN2.Client.Firmware.FwUtils.FwBootProtectedAnyone();
			    bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarSettings.KEY_MNUBAR_TOOLS_FW_RECOVERY.ToString(), Properties.Resources.recover, false, allowed));

                if (PluginManager.AvailablePlugins != null)
                {
                    bool firstmenu = true;
                    DevComponents.DotNetBar.ButtonItem menu;
                    // Each plugin gets its icon from the Config folder under the program when that
                    // file exists, scaled to 16 by 16, and the settings icon otherwise; the first
                    // plugin starts a new group.
                    foreach (PluginDataInfo data in PluginManager.AvailablePlugins)
                    {
                        Image icon;
                        if (System.IO.File.Exists(Application.StartupPath + "\\Config\\" + data.Icon))
                        {
                            System.Drawing.Icon pluginIcon = new Icon(Application.StartupPath + "\\Config\\" + data.Icon);
                            icon = new Bitmap(pluginIcon.ToBitmap(), 16, 16);
                        }
                        else
                        {
                            icon = Properties.Resources.exec;
                        }
                        menu = this._CreateSubMenuItem(data.Assembly, icon, firstmenu, true, data.Name);
                        bi.SubItems.Add(menu);

                        if (firstmenu)
                        {
                            firstmenu = false;
                        }
                    }
                }
            }

            key = eMnuBar.KEY_MNUBAR_VIEW.ToString();
			bi = new DevComponents.DotNetBar.ButtonItem(MENU_BAR_ITEM_PREFIX + key, Utils.GetTextFromKey(this._rsM, key));
			this._MenuBar.Add(bi);

            key = eMnuBar.KEY_MNUBAR_ABOUT.ToString();
			bi = new DevComponents.DotNetBar.ButtonItem(MENU_BAR_ITEM_PREFIX + key, Utils.GetTextFromKey(this._rsM, key));
			this._MenuBar.Add(bi);

            // subitems
            {
                bi.SubItems.Add(this._CreateSubMenuItem(eMnuBarAbout.KEY_MNUBAR_ABOUT_ABOUT.ToString(), Properties.Resources.about, false));
            }

			//create the window items submenu
			string viewMenuKey = Utils.GetTextFromKey(this._rsM, eMnuBarView.KEY_MNUBAR_VIEW_WINDOWS.ToString());
            // The View menu gets no sub items here; the layout manager receives its index (4)
            // together with the window list text.
            const int WIN_STYLE_MENU_ID = (int)eMnuBar.KEY_MNUBAR_VIEW;

			this._layMan.AddMenuBar(this._MenuBar, viewMenuKey, WIN_STYLE_MENU_ID); 
		}

		/// <summary>
		/// This function creates a submenu item for the Main Window Menu Bar.
        /// This menu item will appear under one of the main window menu items
		/// </summary>
		/// <param name="ItemKey">The Item name prefixed with "ItemKey" will be assigned to the created Link Label. This is essential to identify the selected Window Menu SubItem</param>
		/// <param name="btnImage">The image displayed at the left of the menu item</param>
        /// <param name="beginGroup">Indicates if this menu item should be preceeded by a line separator</param>
		/// <returns>Returns the created window menu subitem </returns>
        private DevComponents.DotNetBar.ButtonItem _CreateSubMenuItem(string ItemKey, Image btnImage, bool BeginGroup, bool visible)
		{
			// These overloads take the item text from the resource key; the three-argument one
			// also makes the item visible.
			return this._CreateSubMenuItem(ItemKey, btnImage, BeginGroup, visible, Utils.GetTextFromKey(this._rsM, ItemKey));
		}

        private DevComponents.DotNetBar.ButtonItem _CreateSubMenuItem(string ItemKey, Image btnImage, bool BeginGroup)
        {
            return this._CreateSubMenuItem(ItemKey, btnImage, BeginGroup, true, Utils.GetTextFromKey(this._rsM, ItemKey));
        }

        private DevComponents.DotNetBar.ButtonItem _CreateSubMenuItem(string ItemKey, Image btnImage, bool BeginGroup, bool visible, string Description)
		{
            // create button item of the sub menu
            DevComponents.DotNetBar.ButtonItem bi = new DevComponents.DotNetBar.ButtonItem(MENU_BAR_ITEM_PREFIX + ItemKey, Description);

			bi.Enabled = false;
			bi.Visible = visible;
            bi.BeginGroup = BeginGroup;

            if (btnImage != null)
            {
                bi.Image = btnImage;
            }

            return bi;
		}

        private void _MnuBar_SetSubMenuItemStatus(eMnuBar MenuBar, int ItemIdx, bool State)
        {
            // There is no range check, so the index must exist in the sub items of that top item.
            this._MenuBar[(int)MenuBar].SubItems[ItemIdx].Enabled = State;
        }

		private void _CreateFxCommProToolBar()
		{
            // Three groups in eToolBar order: Connection, Network, Generic. At the end they are
            // handed to the layout manager in reverse order, each at position 0.
            this._ToolBars = new List<List<DevComponents.DotNetBar.ButtonItem>>();

            List<DevComponents.DotNetBar.ButtonItem> li;
            string key = "";

            // Toolbar : Group Connection 

            li = new List<DevComponents.DotNetBar.ButtonItem>();
            key = eToolBarConnection.KEY_TOOLBAR_OPEN_CONNECTION.ToString();
            li.Add(this._CreateButtonItem(key, Properties.Resources.web_connect));

            key = eToolBarConnection.KEY_TOOLBAR_CLOSE_CONNECTION.ToString();
            li.Add(this._CreateButtonItem(key, Properties.Resources.delete));
            this._ToolBars.Add(li);
         

            // Toolbar : Group Network 

            li = new List<DevComponents.DotNetBar.ButtonItem>();
            key = eToolBarNetwork.KEY_TOOLBAR_NETWORK_SCAN.ToString();
            li.Add(this._CreateButtonItem(key, Properties.Resources.search));
       
            key = eToolBarNetwork.KEY_TOOLBAR_NETWORK_AUTOSCAN.ToString();
            li.Add(this._CreateButtonItem(key, Properties.Resources.favorits));
            this._ToolBars.Add(li);


            // Toolbar : Group Generic

            li = new List<DevComponents.DotNetBar.ButtonItem>();
            key = eToolBarGeneric.KEY_TOOLBAR_GENERIC_SETTINGS.ToString();
            li.Add(this._CreateButtonItem(key, Properties.Resources.exec));
            key = eToolBarGeneric.KEY_TOOLBAR_GENERIC_ABOUT.ToString();
            li.Add(this._CreateButtonItem(key, Properties.Resources.about));
            this._ToolBars.Add(li);


            // finally handle the Toolbars
            for (int i = this._ToolBars.Count - 1; i >= 0; i--)
                this._layMan.AddToolBar(0, this._ToolBars[i]);
		}

        /// <summary>
        /// Toolbar buttons use the toolbar prefix, show the same text as label and tooltip, and
        /// start disabled.
        /// </summary>
        private DevComponents.DotNetBar.ButtonItem _CreateButtonItem(string ItemKey, Image btnImage)
		{
            // create button item of the sub menu
            DevComponents.DotNetBar.ButtonItem bi = new DevComponents.DotNetBar.ButtonItem(TOOL_BAR_ITEM_PREFIX + ItemKey, Utils.GetTextFromKey(this._rsM, ItemKey));
			bi.Image = btnImage;
            bi.Tooltip = Utils.GetTextFromKey(this._rsM, ItemKey);
			bi.Enabled = false;

            return bi;
		}

        private void _ToolBar_SetSubMenuItemStatus(eToolBar ToolBar, int ItemIdx, bool State)
        {
            // Calls made before _CreateFxCommProToolBar has run, or for an empty group, do
            // nothing.
            if (this._ToolBars != null && this._ToolBars.Count > 0)
            {
                List<DevComponents.DotNetBar.ButtonItem> bis = this._ToolBars[(int)ToolBar];
                if (bis != null && bis.Count > 0)
                {
                    bis[ItemIdx].Enabled = State;
                }
            }
        }

		private void _CreateFxCommProStatusBar()
		{
            // Three sections at 45, 25 and 25 percent of the bar: the logger combo with save and
            // clear buttons, the congestion label and progress bar, and the connection status and
            // type labels. Each item is also recorded so it can be found by name later.
            this._StatusBarBaseItems = new List<DevComponents.DotNetBar.BaseItem>();
            List<KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>> li = 
                                new List<KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>>();
         
            DevComponents.DotNetBar.LabelItem lbLogger = new DevComponents.DotNetBar.LabelItem("lbLogger", "Logger");
            lbLogger.Text = "";

            DevComponents.DotNetBar.ComboBoxItem cmbLogger = new DevComponents.DotNetBar.ComboBoxItem("cmbLogger", "");

            cmbLogger.Name = "cmbLogger";
            // The logger manager gets this combo box as its output control.
            this._UILoggerMngr.SetControlReference(cmbLogger);

            li.Add(new KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>(cmbLogger, eDimension.Percentage_95));

            // button with save Logger Option
            DevComponents.DotNetBar.ButtonItem btnSave = new DevComponents.DotNetBar.ButtonItem();
            btnSave.Image = Properties.Resources.save;
            btnSave.Tooltip = Utils.GetTextFromKey(this._rsM, KEY_LOGGER_SAVE);
            btnSave.Click += new EventHandler(this.btnSave_Click);

            li.Add(new KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>(btnSave, eDimension.Percentage__5));
            
            // button with delete Logger Option
            DevComponents.DotNetBar.ButtonItem btnClear = new DevComponents.DotNetBar.ButtonItem();
            btnClear.Image = Properties.Resources.trash;
            btnClear.Tooltip = Utils.GetTextFromKey(this._rsM, KEY_LOGGER_CLEAR);
            btnClear.Click += new EventHandler(this.btnClear_Click);
            li.Add(new KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>(btnClear, eDimension.Percentage__5));

            this._AddStatusBarToLayoutManager(li, eDimension.Percentage_45);

            // **********************************************************************
            li = new List<KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>>();

            DevComponents.DotNetBar.LabelItem lbWorkerPbarName = new DevComponents.DotNetBar.LabelItem("lbWorkerPbarName", this._rsM.GetString("KEY_MAINUI_STATUSBAR_NETCONGESTION"));
            lbWorkerPbarName.Width = 150;
            lbWorkerPbarName.Name = "lbWorkerPbarName";
            lbWorkerPbarName.PaddingLeft = 10;
            lbWorkerPbarName.PaddingRight = 10;
            li.Add(new KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>(lbWorkerPbarName, eDimension.Percentage_40));
           
            DevComponents.DotNetBar.ProgressBarItem wpbStatus = new DevComponents.DotNetBar.ProgressBarItem();
			// Found later by this name in SetWorkerBarValue.
			wpbStatus.Name = "wpbStatus";
			wpbStatus.Step = 1;
			wpbStatus.TextVisible = true;

            li.Add(new KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>(wpbStatus, eDimension.Percentage_60));

            this._AddStatusBarToLayoutManager(li, eDimension.Percentage_25);


            // **********************************************************************
            li = new List<KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>>();

            // lbStatusConn and lbStatusConnType are looked up by these names after connecting and
            // disconnecting.
            DevComponents.DotNetBar.LabelItem lbStatusConn = new DevComponents.DotNetBar.LabelItem("lbStatusConn", this._rsM.GetString("KEY_MAINUI_STATUSBAR_STATUS_NOTCONNECTED"));
            lbStatusConn.Width = 150;
            lbStatusConn.PaddingLeft = 5;
            lbStatusConn.PaddingRight = 5;
            lbStatusConn.Icon = Properties.Resources.ball_red;
            li.Add(new KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>(lbStatusConn, eDimension.Percentage_40));

            DevComponents.DotNetBar.LabelItem lbStatusConnType = new DevComponents.DotNetBar.LabelItem("lbStatusConnType", "          ");
            lbStatusConnType.Name = "lbStatusConnType";
            lbStatusConn.Width = 150;
            li.Add(new KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>(lbStatusConnType, eDimension.Percentage_60));

            this._AddStatusBarToLayoutManager(li, eDimension.Percentage_25);
		}

        private void _AddStatusBarToLayoutManager(List<KeyValuePair<DevComponents.DotNetBar.BaseItem, eDimension>> StatusBarControlsList, eDimension StatusBarDimension)
        {
            // Items are recorded for _GetStatusBarControlByKey before the layout manager places
            // them.
            for (int i = 0; i < StatusBarControlsList.Count; i++)
                this._StatusBarBaseItems.Add(StatusBarControlsList[i].Key);
            this._layMan.AddStatusBar(StatusBarControlsList, StatusBarDimension);
        }

        private DevComponents.DotNetBar.BaseItem _GetStatusBarControlByKey(string Key)
        {
            // Linear search by Name: the first match wins, and an unknown key returns null, which
            // callers skip through their type tests.
            for (int i = 0; i < this._StatusBarBaseItems.Count; i++)
                if (this._StatusBarBaseItems[i].Name == Key)
                    return this._StatusBarBaseItems[i];
            return null;
        }

		private void btnClear_Click(object sender, EventArgs e)
		{
			this._UILoggerMngr.ClearLogger();
		}

		private void btnSave_Click(object sender, EventArgs e)
		{
            // The status bar save button calls the save without a file name, unlike the logger
            // save command, which asks for a file first.
            this._UILoggerMngr.UISaveLoggerContent();
		}

        private void _AddMessageToLogger(string Message)
		{
            // Passed as logging callback to managers and progress dialogs. Calls made before the
            // logger manager exists are dropped, and calls from other threads are marshalled with
            // Invoke.
            if (this._UILoggerMngr != null)
			{
				// InvokeRequired required compares the thread ID of the
				// calling thread to the thread ID of the creating thread.
				// If these threads are different, it returns true.
				if(this.InvokeRequired)
				{
					AddLineToLoggerCallback d = new AddLineToLoggerCallback(this._AddMessageToLogger);
					this.Invoke(d, new object[] { Message });
				}
				else
				{
                    this._UILoggerMngr.AddLineToLogger(Message);
			    }
            }
        }

		private void _EnableNetworkButton(bool enable)
		{
            // Called by the network manager; only the toolbar buttons change, and the Network menu
            // entries keep their state.
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Network, (int)eToolBarNetwork.KEY_TOOLBAR_NETWORK_SCAN, enable);
            this._ToolBar_SetSubMenuItemStatus(eToolBar.Network, (int)eToolBarNetwork.KEY_TOOLBAR_NETWORK_AUTOSCAN, enable);
		}

        #region PLUGINS Suppport
        private IN2Plugin _loadAndLaunchPlugin(string assemblyPath)
        {
            // The plugin comes from N2FxVmaPluginMaker, whatever assemblyPath is given.
            IN2Plugin plugin = null;
            N2PluginMaker maker = new JALBERIO.FxCommProN2.FxVMAPlugin.N2FxVmaPluginMaker();
            plugin = maker.Make();

            return plugin;
        }

        private void _setPluginsState(bool enabled)
        {
            if (PluginManager.AvailablePlugins != null)
            {
                // Plugin items start after the last built-in Tools item. The loop leaves startFrom
                // at the highest eMnuBarSettings value plus one, 3 here, so with two plugins,
                // items 3 and 4 are switched.
                int startFrom = -1;
                //Find out where the plugin-oriented menu items start
                foreach (int item in Enum.GetValues(typeof(eMnuBarSettings)))
                {
                    startFrom = item + 1;
                }
                if (startFrom >= 0)
                {
                    for (int counter = startFrom; counter < this._MenuBar[(int)eMnuBar.KEY_MNUBAR_TOOLS].SubItems.Count; counter++)
                    {
                        this._MnuBar_SetSubMenuItemStatus(eMnuBar.KEY_MNUBAR_TOOLS, counter, enabled);
                    }
                }
            }
        }

        private bool _pluginExists(string ItemName)
        {
            // True when a plugin's Assembly equals the stripped item name; false when no plugins
            // are listed.
            bool ret = false;
            if (PluginManager.AvailablePlugins != null)
            {
                foreach (PluginDataInfo data in PluginManager.AvailablePlugins)
                {
                    if (data.Assembly == ItemName)
                    {
                        ret = true;
                        break;
                    }
                }
            }
            return ret;
        }

        #endregion

        private void _detectXMLDBPath()
        {
            // Two candidates are tried in order: the Data folder under the program's base
            // directory (normal mode), then the folder in the XMLDB setting (_debugMode true). A
            // missing setting gives null, for which Directory.Exists returns false. If neither
            // exists, a DirectoryNotFoundException leaves the constructor.
            bool detected = false;

            // try default db path
            string basePath = AppDomain.CurrentDomain.BaseDirectory;
            try
            {
                string testPathName = basePath + @"\" + XML_DATA_PATH + @"\";
                if (Directory.Exists(testPathName))
                {
                    this._dbDataPath = testPathName; // use the default path
                    this._debugMode = false;
                    detected = true;
                }
            }
            catch (DirectoryNotFoundException)
            {
                detected = false;
            }

            // try installation db path
            if (!detected)
            {
                try
                {
                    string testPathName = System.Configuration.ConfigurationManager.AppSettings.Get("XMLDB");
                    if (Directory.Exists(testPathName))
                    {
                        this._dbDataPath = testPathName; // use the installation path
                        this._debugMode = true;
                        detected = true;
                    }
                }
                catch (DirectoryNotFoundException)
                {
                    detected = false;
                }
            }

            // exception if none of them works
            if (!detected)
            {
                throw new DirectoryNotFoundException("Fx CommPro N2 Database folder Could not be Found");
            }
            return;
        }
        #endregion
    }
}
