using System;
using System.Diagnostics;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using System.Resources;

using JALBERIO.PlugIns.LON.FXPlugIn;
using JALBERIO.Network.LON;
using JALBERIO.PlugIns.LON.Common;

using JALBERIO.Common;
using JALBERIO.Common.AsynchEngine;
using JALBERIO.UI;
using JALBERIO.FX.Common;

using DevComponents.DotNetBar;

namespace JALBERIO.PlugIns.LON.FXPlugIn 
{
	public class CommGalvoZoPlugInMainForm : System.Windows.Forms.Form, IMemoryDumper
	{
        #region Constants

        // alert strings
        private const string STR_CANNOT_CLOSE_PLUG_IN			= "The plug-in cannot be closed since a blocking operation is in progress!\nClose it anyway?";

        private const string STR_STATUS_MSG_READY				= "Ready";
        private const string STR_DEV_STATUS_ABSENT              = "Absent";
        private const string STR_DEV_STATUS_APPL_UNCONFIG       = "Unconfigured";
        private const string STR_DEV_STATUS_NO_APPL_UNCONFIG    = "Applicationless";
        private const string STR_DEV_STATUS_CFG_ONLINE          = "On line";
        private const string STR_DEV_STATUS_CFG_OFFLINE         = "Hard Off line";
        private const string STR_DEV_STATUS_SOFT_OFFLINE        = "Soft Off line";
        private const string STR_DEV_STATUS_CFG_BYPASS          = "Configured Bypass";
        private const string STR_DEV_STATUS_UNKNOWKN            = "Unspecified: ";
        private const string STR_DEV_STATUS_CHANGED				= "Device status changed to ";
        private const string STR_RELOADING_PROFILE_STARTING		= "Reload device profile started...";
        private const string STR_RELOADING_PROFILE_COMPLETED    = "Reload profile completed";
        private const string STR_RELOADING_PROFILE_FAILED       = "Reload profile failed!";
        private const string STR_RELOADING_PROFILE_INPROGRESS   = "Reloading profile in progress..";
        private const string STR_FAILED_TO_UPLOAD_FILE_SYSTEM_CAPTION = "Error uploading";
        private const string STR_FAILED_TO_UPLOAD_FILE_SYSTEM_TEXT    = "Failed to upload file system, verify your target directory";
        private const string STR_OK_UPLOAD_FILE_SYSTEM_TEXT_FRM1	    = "File system upload completed. Files are available in {0}.";
        private const string STR_OK_TO_UPLOAD_FILE_SYSTEM_CAPTION	    = "Upload file system completed";

        private const string STR_DOWNLOAD_APP_REQUEST           = "Download request for file ";
        private const string STR_DOWNLOAD_APP_SKIPPED           = "Download request skipped";
        private const string STR_DOWNLOAD_APP_INPROGRESS        = "Download application in progress";
        private const string STR_DOWNLOAD_FW_REQUEST            = "Download FW request for file ";
        private const string STR_DOWNLOAD_FW_SKIPPED            = "Download FW request skipped";
        private const string STR_DOWNLOAD_FW_INPROGRESS         = "Download firmware in progress";
        private const string STR_DOWNLOAD_NOT_SUPPORTED			= "Download application/profile not supported by this device";
        private const string STR_ARE_YOU_SURE_TO_EXIT			= "Are you sure you want to exit?";
        private const string STR_CONFIRM_EXIT					= "Confirm exit";

        // menues

        protected const string STR_DNB_MENU_ACTION                  = "mnuAction";
        protected const string  STR_DNB_MENU_APPLICATION             = "mnuApplication";
        protected const string STR_DNB_MENU_CHANGE_STATUS_APPLESS	= "mnuChangeStatusAppless";
        protected const string STR_DNB_MENU_FTP						= "mnuFTP";

        protected const string STR_DNB_MENU_NETWORK_CONGESTION		= "mnuNetworkCongestion";
        protected const string STR_DNB_MENU_MEMORY_DUMP				= "mnuMemoryDump";
	    protected const string STR_DNB_MENU_RENAME_DEVICE			= "mnuRenameDevice";
        protected const string  STR_DNB_MENU_FIRMWARE                = "mnuFirmware";


        // controls
        protected const string STR_DNB_STATUS_ICON                  = "statusIcon";
        protected const string  STR_DNB_PROGRESSBAR                  = "progressBar";
        protected const string  STR_DNB_STATUS_MESSAGE               = "statusMessage";
        protected const string  STR_DNB_PROGRESS_LABEL               = "percLb";
        protected const string   STR_DNB_NEURONID_LABEL               = "neuronID";

        protected const string   STR_STATUS_NEURON_ID_STR_1           = "NeuronID: {0}";

        // device status icon
        private enum IconListNames
		{
			DEVICE_ABSENT			= 0,
            DEVICE_UNCONFIG			= 1,
            DEVICE_APP_LESS			= 2,
            DEVICE_ON_LINE			= 3,
            DEVICE_SOFT_OFF_LINE	= 4,
            DEVICE_HARD_OFF_LINE	= 5,
            DEVICE_BYPASS			= 6,
			DEVICE_UNKNOWN			= 7
		}
      #endregion  
        /// <summary>
        /// How many ticks the program waits before giving up to
        /// receive node status info
        /// </summary>
        private const int MAX_TICKS_BEFORE_UNKNOWN = 10;

        private const string STR_UI_DEVICE_PROFILE_CHANGING = "Device network profile is changing";
        private const string STR_UI_DEVICE_PROFILE_CHANGED = "Device network profile changed";
        private const string STR_UI_DOWNLOADING = "Downloading...";
        private const string STR_UI_READY = "Ready";


        #region NON-Designer code

        // Friend stuff
		#region FRIENDS AND CONTROLS

		#region CONTROLS

		private System.Windows.Forms.ListView nodeInfoLV;
		private System.Windows.Forms.ColumnHeader chItem;
		private System.Windows.Forms.ColumnHeader chValue;
	
		protected DevComponents.DotNetBar.DockSite barLeftDockSite;
		protected DevComponents.DotNetBar.DockSite barRightDockSite;
		protected DevComponents.DotNetBar.DockSite barTopDockSite;
		protected DevComponents.DotNetBar.DockSite barBottomDockSite;

		protected DevComponents.DotNetBar.TabControl tabControl;
		protected DevComponents.DotNetBar.TabControlPanel tabControlPanel1;
		protected DevComponents.DotNetBar.TabItem tabItemMain;

		protected DevComponents.DotNetBar.PanelEx mainInfoPanel;
		protected DevComponents.DotNetBar.PanelEx mainTabPanel1;

		private DevComponents.DotNetBar.TabItem logTabItem;
		private DevComponents.DotNetBar.TabControlPanel logTabControlPanel;
		private DevComponents.DotNetBar.PanelEx panelEx2;
		private JALBERIO.UI.EventsLogControl plugInLog;
		private DevComponents.DotNetBar.PanelEx logCmdPanel;
		private System.Windows.Forms.Button logPrintBt;
		private System.Windows.Forms.Button logClearBt;
		private System.Windows.Forms.Button logSaveAsBt;
		private System.Windows.Forms.TrackBar logDetailLevel;
		protected DevComponents.DotNetBar.DotNetBarManager dotNetBarManager;

		#endregion //CONTROLS

		#endregion //FRIENDS AND CONTROLS

		#region CLASS ATTRIBUTES

		private int _progressValue=0;
		private string _statusMessageString;
		private Color _statusMessageColor;

		#endregion //CLASS ATTRIBUTES

        protected CommGalvoZoPlugInMainForm()
        {
            InitializeComponent();
            _uiInvoker = new UIInvoker(this);
            _uiInvoker.mode = UIInvoker.Mode.CalledFromOutside;
        }

        // ordinary properties
        protected LonNodeStatus deviceStatus
        {
            get { return _deviceStatus; }
            set
            {
                _deviceStatus = value;
                if (_bClosingAuthorized) return;
                _uiUpdateStatus(this, _deviceStatus);
            }
        }

        // write-only properties mapped to UI updating

        private void _uiUpdateStatus(object sender, LonNodeStatus locNodeStatus)
        {
            // Calls from other threads are queued by method name on _uiInvoker. The name string
            // must stay equal to this method's name. Queued calls run from uiTimer_Tick, so they
            // take effect within about a second, and only while the form is visible.
            if (InvokeRequired)
            {
                _uiInvoker.addRequest(this, "_uiUpdateStatus", new object[] { sender, locNodeStatus });
            }
            else
            {
                LabelItem statusLabel = (LabelItem)dotNetBarManager.GetItem(STR_DNB_STATUS_ICON, true);
                // Each known node state chooses a caption and an icon. Any other value shows its
                // raw state after "Unspecified: ".
                switch (locNodeStatus.nodeState)
                {
                    case LonNodeState.NODE_ABSENT:
                        statusLabel.Text = STR_DEV_STATUS_ABSENT;
                        statusLabel.ImageIndex = (int)IconListNames.DEVICE_ABSENT;
                        break;
                    case LonNodeState.NODE_UNCONFIG:
                        statusLabel.Text = STR_DEV_STATUS_APPL_UNCONFIG;
                        statusLabel.ImageIndex = (int)IconListNames.DEVICE_UNCONFIG;
                        break;
                    case LonNodeState.NODE_APPLILESS:
                        statusLabel.Text = STR_DEV_STATUS_NO_APPL_UNCONFIG;
                        statusLabel.ImageIndex = (int)IconListNames.DEVICE_APP_LESS;
                        break;
                    case 4:
                        statusLabel.Text = STR_DEV_STATUS_CFG_ONLINE;
                        statusLabel.ImageIndex = (int)IconListNames.DEVICE_ON_LINE;
                        break;
                    case 12:
                        statusLabel.Text = STR_DEV_STATUS_SOFT_OFFLINE;
                        statusLabel.ImageIndex = (int)IconListNames.DEVICE_SOFT_OFF_LINE;
                        break;
                    case 6:
                        statusLabel.Text = STR_DEV_STATUS_CFG_OFFLINE;
                        statusLabel.ImageIndex = (int)IconListNames.DEVICE_HARD_OFF_LINE;
                        break;
                    case 0x8C:
                        statusLabel.Text = STR_DEV_STATUS_CFG_BYPASS;
                        statusLabel.ImageIndex = (int)IconListNames.DEVICE_BYPASS;
                        break;
                    default:
                        statusLabel.Text = STR_DEV_STATUS_UNKNOWKN + locNodeStatus.nodeState.ToString();
                        statusLabel.ImageIndex = (int)IconListNames.DEVICE_UNKNOWN;
                        break;


                }
            }
        }

        protected int progressValue
		{
			get { return _progressValue; }
			set 
			{
		 		_progressValue = value;
                if (_bClosingAuthorized) return;
				_uiUpdateProgressValue(this,_progressValue);
			}
		}

        /// <summary>
        /// Same queued marshalling as _uiUpdateStatus, so the method name in the string must match.
        /// </summary>
        private void _uiUpdateProgressValue(object sender,int progressValue)
		{
			if (InvokeRequired)
			{
				_uiInvoker.addRequest(this,"_uiUpdateProgressValue",new object[] { sender,progressValue });
			}
			else
			{	
				ProgressBarItem ctrl = (ProgressBarItem)dotNetBarManager.GetItem(STR_DNB_PROGRESSBAR, true);
				ctrl.Value = progressValue;
				// A value of 0 or less clears the percentage text with blanks. For example, 0
				// shows nothing and 35 shows "35%".
				string str="   ";
				if ( progressValue > 0)
					str=String.Format("{0}%",progressValue);

				LabelItem perc = (LabelItem)dotNetBarManager.GetItem(STR_DNB_PROGRESS_LABEL, true);
				perc.Text = str;
			}
		}

        private string statusMessageString
        {
            set
            {
                _statusMessageString = value;
                if (_bClosingAuthorized) return;
                _uiUpdateStatusMessageString(this, value);
            }
        }

		private void _uiUpdateStatusMessageString(object sender,string messageString)
		{
			if (InvokeRequired)
			{
				_uiInvoker.addRequest(this,"_uiUpdateStatusMessageString",new object[] { sender,messageString});
			}
			else
			{	
				LabelItem label = (LabelItem)dotNetBarManager.GetItem(STR_DNB_STATUS_MESSAGE, true);
				label.Text = messageString;
			}
		}
		
		private Color statusMessageColor
		{
			get 
            {
                // After closing has been authorized, this reads as Color.Empty so no caller acts
                // on a stale color.
                if (_bClosingAuthorized) return Color.Empty;
                return _statusMessageColor; 
            }
			set 
			{
		 		_statusMessageColor = value;
                if (_bClosingAuthorized) return;
				_uiUpdateStatusMessageColor(this,value);
			}
		}

		private void _uiUpdateStatusMessageColor(object sender,Color color)
		{
			if (InvokeRequired)
			{
				_uiInvoker.addRequest(this,"_uiUpdateStatusMessageColor",new object[] { sender,color});
			}
			else
			{	
				LabelItem prog = (LabelItem)dotNetBarManager.GetItem(STR_DNB_STATUS_MESSAGE, true);
				prog.ForeColor = color;
			}
		}


		protected void uiSetMenuItemEnable(string menuItem,bool enabled)
        {
            // The name must exist in the bar definition. The cast assumes the item is a
            // ButtonItem.
            ButtonItem item = (ButtonItem)dotNetBarManager.GetItem(menuItem, true);
            item.Enabled = enabled;
        }

        protected void uiSetMenuItemVisible(string menuItem, bool visible)
        {
            ButtonItem item = (ButtonItem)dotNetBarManager.GetItem(menuItem, true);
            item.Visible = visible;
        }

        private string neuronID
        {
            set
            {
                _uiUpdateNeuronID(this, value);
            }
        }

        /// <summary>
        /// Sets the label text as "NeuronID: " followed by the value, queued when called from
        /// another thread.
        /// </summary>
        private void _uiUpdateNeuronID(object sender, string locNeuronID)
        {
            if (InvokeRequired)
            {
                _uiInvoker.addRequest(this, "_uiUpdateNeuronID", new object[] { sender, locNeuronID });
            }
            else
            {
                LabelItem neuronIDlb = (LabelItem)dotNetBarManager.GetItem(STR_DNB_NEURONID_LABEL, true);
                neuronIDlb.Text = string.Format(STR_STATUS_NEURON_ID_STR_1, locNeuronID);
            }
        }

        #region SYSTEM-MANACED CODE
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ImageList imageList;

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CommGalvoZoPlugInMainForm));
			this.dotNetBarManager = new DevComponents.DotNetBar.DotNetBarManager(this.components);
			this.barBottomDockSite = new DevComponents.DotNetBar.DockSite();
			this.imageList = new System.Windows.Forms.ImageList(this.components);
			this.barLeftDockSite = new DevComponents.DotNetBar.DockSite();
			this.barRightDockSite = new DevComponents.DotNetBar.DockSite();
			this.barTopDockSite = new DevComponents.DotNetBar.DockSite();
			this.tabControl = new DevComponents.DotNetBar.TabControl();
			this.tabControlPanel1 = new DevComponents.DotNetBar.TabControlPanel();
			this.mainInfoPanel = new DevComponents.DotNetBar.PanelEx();
			this.nodeInfoLV = new System.Windows.Forms.ListView();
			this.chItem = new System.Windows.Forms.ColumnHeader();
			this.chValue = new System.Windows.Forms.ColumnHeader();
			this.mainTabPanel1 = new DevComponents.DotNetBar.PanelEx();
			this.tabItemMain = new DevComponents.DotNetBar.TabItem(this.components);
			this.logTabControlPanel = new DevComponents.DotNetBar.TabControlPanel();
			this.panelEx2 = new DevComponents.DotNetBar.PanelEx();
			this.plugInLog = new JALBERIO.UI.EventsLogControl();
			this.logCmdPanel = new DevComponents.DotNetBar.PanelEx();
			this.logPrintBt = new System.Windows.Forms.Button();
			this.logClearBt = new System.Windows.Forms.Button();
			this.logSaveAsBt = new System.Windows.Forms.Button();
			this.logDetailLevel = new System.Windows.Forms.TrackBar();
			this.logTabItem = new DevComponents.DotNetBar.TabItem(this.components);
			((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
			this.tabControl.SuspendLayout();
			this.tabControlPanel1.SuspendLayout();
			this.mainInfoPanel.SuspendLayout();
			this.logTabControlPanel.SuspendLayout();
			this.panelEx2.SuspendLayout();
			this.logCmdPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.logDetailLevel)).BeginInit();
			this.SuspendLayout();
			// 
			// dotNetBarManager
			// 
			this.dotNetBarManager.AllowUserBarCustomize = false;
			this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
			this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC);
			this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA);
			this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV);
			this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX);
			this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ);
			this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Del);
			this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Ins);
			this.dotNetBarManager.BottomDockSite = this.barBottomDockSite;
			this.dotNetBarManager.DefinitionName = "CommGalvoZoPlugInMainForm.dotNetBarManager.xml";
			this.dotNetBarManager.Images = this.imageList;
			this.dotNetBarManager.LeftDockSite = this.barLeftDockSite;
			this.dotNetBarManager.ParentForm = this;
			this.dotNetBarManager.RightDockSite = this.barRightDockSite;
			this.dotNetBarManager.TopDockSite = this.barTopDockSite;
			this.dotNetBarManager.ItemClick += new System.EventHandler(this.dotNetBarManager_ItemClick);
			// 
			// barBottomDockSite
			// 
			this.barBottomDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
			this.barBottomDockSite.BackgroundImageAlpha = ((byte)(255));
			this.barBottomDockSite.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.barBottomDockSite.Location = new System.Drawing.Point(0, 571);
			this.barBottomDockSite.Name = "barBottomDockSite";
			this.barBottomDockSite.Size = new System.Drawing.Size(774, 20);
			this.barBottomDockSite.TabIndex = 3;
			this.barBottomDockSite.TabStop = false;
			// 
			// imageList
			// 
			this.imageList.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
			this.imageList.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// barLeftDockSite
			// 
			this.barLeftDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
			this.barLeftDockSite.BackgroundImageAlpha = ((byte)(255));
			this.barLeftDockSite.Dock = System.Windows.Forms.DockStyle.Left;
			this.barLeftDockSite.Location = new System.Drawing.Point(0, 22);
			this.barLeftDockSite.Name = "barLeftDockSite";
			this.barLeftDockSite.Size = new System.Drawing.Size(0, 549);
			this.barLeftDockSite.TabIndex = 0;
			this.barLeftDockSite.TabStop = false;
			// 
			// barRightDockSite
			// 
			this.barRightDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
			this.barRightDockSite.BackgroundImageAlpha = ((byte)(255));
			this.barRightDockSite.Dock = System.Windows.Forms.DockStyle.Right;
			this.barRightDockSite.Location = new System.Drawing.Point(774, 22);
			this.barRightDockSite.Name = "barRightDockSite";
			this.barRightDockSite.Size = new System.Drawing.Size(0, 549);
			this.barRightDockSite.TabIndex = 1;
			this.barRightDockSite.TabStop = false;
			// 
			// barTopDockSite
			// 
			this.barTopDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
			this.barTopDockSite.BackgroundImageAlpha = ((byte)(255));
			this.barTopDockSite.Dock = System.Windows.Forms.DockStyle.Top;
			this.barTopDockSite.Location = new System.Drawing.Point(0, 0);
			this.barTopDockSite.Name = "barTopDockSite";
			this.barTopDockSite.Size = new System.Drawing.Size(774, 22);
			this.barTopDockSite.TabIndex = 2;
			this.barTopDockSite.TabStop = false;
			// 
			// tabControl
			// 
			this.tabControl.CanReorderTabs = true;
			this.tabControl.Controls.Add(this.tabControlPanel1);
			this.tabControl.Controls.Add(this.logTabControlPanel);
			this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl.Location = new System.Drawing.Point(0, 22);
			this.tabControl.Name = "tabControl";
			this.tabControl.SelectedTabFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
			this.tabControl.SelectedTabIndex = 0;
			this.tabControl.Size = new System.Drawing.Size(774, 549);
			this.tabControl.TabIndex = 4;
			this.tabControl.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox;
			this.tabControl.Tabs.Add(this.tabItemMain);
			this.tabControl.Tabs.Add(this.logTabItem);
			// 
			// tabControlPanel1
			// 
			this.tabControlPanel1.Controls.Add(this.mainInfoPanel);
			this.tabControlPanel1.Controls.Add(this.mainTabPanel1);
			this.tabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControlPanel1.DockPadding.All = 1;
			this.tabControlPanel1.Location = new System.Drawing.Point(0, 26);
			this.tabControlPanel1.Name = "tabControlPanel1";
			this.tabControlPanel1.Size = new System.Drawing.Size(774, 523);
			this.tabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((System.Byte)(142)), ((System.Byte)(179)), ((System.Byte)(231)));
			this.tabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(((System.Byte)(223)), ((System.Byte)(237)), ((System.Byte)(254)));
			this.tabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.tabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(((System.Byte)(59)), ((System.Byte)(97)), ((System.Byte)(156)));
			this.tabControlPanel1.Style.BorderSide = ((DevComponents.DotNetBar.eBorderSide)(((DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right) 
				| DevComponents.DotNetBar.eBorderSide.Bottom)));
			this.tabControlPanel1.Style.GradientAngle = 90;
			this.tabControlPanel1.TabIndex = 1;
			this.tabControlPanel1.TabItem = this.tabItemMain;
			// 
			// mainInfoPanel
			// 
			this.mainInfoPanel.Controls.Add(this.nodeInfoLV);
			this.mainInfoPanel.Dock = System.Windows.Forms.DockStyle.Right;
			this.mainInfoPanel.Location = new System.Drawing.Point(309, 1);
			this.mainInfoPanel.Name = "mainInfoPanel";
			this.mainInfoPanel.Size = new System.Drawing.Size(464, 521);
			this.mainInfoPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.mainInfoPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.mainInfoPanel.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
			this.mainInfoPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.mainInfoPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.mainInfoPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.mainInfoPanel.Style.GradientAngle = 90;
			this.mainInfoPanel.TabIndex = 3;
			// 
			// nodeInfoLV
			// 
			this.nodeInfoLV.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						 this.chItem,
																						 this.chValue});
			this.nodeInfoLV.Dock = System.Windows.Forms.DockStyle.Fill;
			this.nodeInfoLV.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.nodeInfoLV.Location = new System.Drawing.Point(0, 0);
			this.nodeInfoLV.Name = "nodeInfoLV";
			this.nodeInfoLV.Size = new System.Drawing.Size(464, 521);
			this.nodeInfoLV.TabIndex = 8;
			this.nodeInfoLV.View = System.Windows.Forms.View.Details;
			// 
			// chItem
			// 
			this.chItem.Text = "Info";
			this.chItem.Width = 190;
			// 
			// chValue
			// 
			this.chValue.Text = "Value";
			this.chValue.Width = 260;
			// 
			// mainTabPanel1
			// 
			this.mainTabPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mainTabPanel1.Location = new System.Drawing.Point(1, 1);
			this.mainTabPanel1.Name = "mainTabPanel1";
			this.mainTabPanel1.Size = new System.Drawing.Size(772, 521);
			this.mainTabPanel1.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.mainTabPanel1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.mainTabPanel1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
			this.mainTabPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.mainTabPanel1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.mainTabPanel1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.mainTabPanel1.Style.GradientAngle = 90;
			this.mainTabPanel1.TabIndex = 2;
			// 
			// tabItemMain
			// 
			this.tabItemMain.AttachedControl = this.tabControlPanel1;
			this.tabItemMain.Name = "tabItemMain";
			this.tabItemMain.Text = "Main";
			// 
			// logTabControlPanel
			// 
			this.logTabControlPanel.Controls.Add(this.panelEx2);
			this.logTabControlPanel.Controls.Add(this.logCmdPanel);
			this.logTabControlPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.logTabControlPanel.DockPadding.All = 1;
			this.logTabControlPanel.Location = new System.Drawing.Point(0, 26);
			this.logTabControlPanel.Name = "logTabControlPanel";
			this.logTabControlPanel.Size = new System.Drawing.Size(774, 523);
			this.logTabControlPanel.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((System.Byte)(142)), ((System.Byte)(179)), ((System.Byte)(231)));
			this.logTabControlPanel.Style.BackColor2.Color = System.Drawing.Color.FromArgb(((System.Byte)(223)), ((System.Byte)(237)), ((System.Byte)(254)));
			this.logTabControlPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.logTabControlPanel.Style.BorderColor.Color = System.Drawing.Color.FromArgb(((System.Byte)(59)), ((System.Byte)(97)), ((System.Byte)(156)));
			this.logTabControlPanel.Style.BorderSide = ((DevComponents.DotNetBar.eBorderSide)(((DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right) 
				| DevComponents.DotNetBar.eBorderSide.Bottom)));
			this.logTabControlPanel.Style.GradientAngle = 90;
			this.logTabControlPanel.TabIndex = 2;
			this.logTabControlPanel.TabItem = this.logTabItem;
			// 
			// panelEx2
			// 
			this.panelEx2.Controls.Add(this.plugInLog);
			this.panelEx2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelEx2.Location = new System.Drawing.Point(96, 1);
			this.panelEx2.Name = "panelEx2";
			this.panelEx2.Size = new System.Drawing.Size(677, 521);
			this.panelEx2.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.panelEx2.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.panelEx2.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
			this.panelEx2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.panelEx2.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.panelEx2.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.panelEx2.Style.GradientAngle = 90;
			this.panelEx2.TabIndex = 18;
			this.panelEx2.Text = "panelEx2";
			// 
			// plugInLog
			// 
			this.plugInLog.BackColor = System.Drawing.SystemColors.Control;
			this.plugInLog.Dock = System.Windows.Forms.DockStyle.Fill;
			this.plugInLog.EventWidth = 372;
			this.plugInLog.levelVisible = false;
			this.plugInLog.Location = new System.Drawing.Point(0, 0);
			this.plugInLog.maximumVisibleEventLevel = 3;
			this.plugInLog.Name = "plugInLog";
			this.plugInLog.Size = new System.Drawing.Size(677, 521);
			this.plugInLog.TabIndex = 17;
			this.plugInLog.TimeWidth = 116;
			this.plugInLog.TypeWidth = 100;
			// 
			// logCmdPanel
			// 
			this.logCmdPanel.Controls.Add(this.logPrintBt);
			this.logCmdPanel.Controls.Add(this.logClearBt);
			this.logCmdPanel.Controls.Add(this.logSaveAsBt);
			this.logCmdPanel.Controls.Add(this.logDetailLevel);
			this.logCmdPanel.Dock = System.Windows.Forms.DockStyle.Left;
			this.logCmdPanel.Location = new System.Drawing.Point(1, 1);
			this.logCmdPanel.Name = "logCmdPanel";
			this.logCmdPanel.Size = new System.Drawing.Size(95, 521);
			this.logCmdPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.logCmdPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.logCmdPanel.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
			this.logCmdPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.logCmdPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.logCmdPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.logCmdPanel.Style.GradientAngle = 90;
			this.logCmdPanel.TabIndex = 17;
			// 
			// logPrintBt
			// 
			this.logPrintBt.BackColor = System.Drawing.SystemColors.ControlLight;
			this.logPrintBt.Location = new System.Drawing.Point(8, 48);
			this.logPrintBt.Name = "logPrintBt";
			this.logPrintBt.Size = new System.Drawing.Size(72, 23);
			this.logPrintBt.TabIndex = 0;
			this.logPrintBt.Text = "Print";
			this.logPrintBt.Visible = false;
			this.logPrintBt.Click += new System.EventHandler(this.logPrintBt_Click);
			// 
			// logClearBt
			// 
			this.logClearBt.BackColor = System.Drawing.SystemColors.ControlLight;
			this.logClearBt.Location = new System.Drawing.Point(8, 152);
			this.logClearBt.Name = "logClearBt";
			this.logClearBt.Size = new System.Drawing.Size(72, 23);
			this.logClearBt.TabIndex = 0;
			this.logClearBt.Text = "Clear";
			this.logClearBt.Click += new System.EventHandler(this.logClearBt_Click);
			// 
			// logSaveAsBt
			// 
			this.logSaveAsBt.BackColor = System.Drawing.SystemColors.ControlLight;
			this.logSaveAsBt.Location = new System.Drawing.Point(8, 16);
			this.logSaveAsBt.Name = "logSaveAsBt";
			this.logSaveAsBt.Size = new System.Drawing.Size(72, 23);
			this.logSaveAsBt.TabIndex = 0;
			this.logSaveAsBt.Text = "Save As...";
			this.logSaveAsBt.Click += new System.EventHandler(this.logSaveAsBt_Click);
			// 
			// logDetailLevel
			// 
			this.logDetailLevel.BackColor = System.Drawing.SystemColors.Control;
			this.logDetailLevel.Location = new System.Drawing.Point(24, 192);
			this.logDetailLevel.Maximum = 5;
			this.logDetailLevel.Name = "logDetailLevel";
			this.logDetailLevel.Orientation = System.Windows.Forms.Orientation.Vertical;
			this.logDetailLevel.Size = new System.Drawing.Size(45, 104);
			this.logDetailLevel.TabIndex = 5;
			this.logDetailLevel.Scroll += new System.EventHandler(this.logDetailLevel_scroll);
			// 
			// logTabItem
			// 
			this.logTabItem.AttachedControl = this.logTabControlPanel;
			this.logTabItem.Name = "logTabItem";
			this.logTabItem.Text = "Log";
			// 
			// CommGalvoZoPlugInMainForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(774, 591);
			this.Controls.Add(this.tabControl);
			this.Controls.Add(this.barLeftDockSite);
			this.Controls.Add(this.barRightDockSite);
			this.Controls.Add(this.barTopDockSite);
			this.Controls.Add(this.barBottomDockSite);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.Name = "CommGalvoZoPlugInMainForm";
			this.Text = "Base CommGalvoZoPlugInForm";
			((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
			this.tabControl.ResumeLayout(false);
			this.tabControlPanel1.ResumeLayout(false);
			this.mainInfoPanel.ResumeLayout(false);
			this.logTabControlPanel.ResumeLayout(false);
			this.panelEx2.ResumeLayout(false);
			this.logCmdPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.logDetailLevel)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region CLASS ATTRIBUTES

		private CommGalvoZoPlugIn						_plugIn=null;
		private bool									_bClosingAuthorized=false;
		private System.Windows.Forms.Timer uiTimer;
        private JALBERIO.UI.UIInvoker _uiInvoker;
     
		private JALBERIO.PlugIns.LON.Common.NetworkDeviceInfoRetriever infoRetriever;

        private long _nodeStatusPendingRequestID=-1;
        private LonNodeStatus _nodeStatusLastRetrieved = null;
        private int _nodeStatusWaitTicksRemaining = MAX_TICKS_BEFORE_UNKNOWN;

        private LonNodeStatus _deviceStatus = LonNodeStatus.UNKNOWN;
        
        #endregion //CLASS ATTRIBUTES

        #endregion // NON-Designer code

        #region FORM-MANAGED CODE

        #region TOOLS 

        /// <summary>
        /// The address is cast to ushort, so only its low 16 bits reach the device. For example,
        /// 0x12345 reads from 0x2345. Returns null when there is no network engine.
        /// </summary>
        public byte[] readMemory(uint address, int length)
        {
            if (plugIn.networkEngine != null)
                return plugIn.networkEngine.blockingReadMemory((ushort)address, length);
            return null;
        }

        protected void setStatusMessage(string message, Color color)
        {
            setStatusMessage(message, color, EVENT_LOG_LEVEL.LEVEL_DETAILS);
        }
        protected void setStatusMessage(string message, int level)
        {
            setStatusMessage(message, Color.Empty, level);
        }

        /// <summary>
        /// Color.Empty leaves the current color unchanged. A null message is neither shown nor
        /// logged. Any other message is both shown and written to the log at logLevel.
        /// </summary>
        protected void setStatusMessage(string message, Color color, int logLevel)
        {
            if (color != Color.Empty)
                statusMessageColor = color;
            if (message != null)
            {
                statusMessageString = message;
                LogEvent(this, logLevel, message);
            }
        }

        protected void setStatusMessage(string message)
        {
            setStatusMessage(message, Color.Empty);
        }



        #endregion //TOOLS

        #region BASE FORM ACCESSOR

        /// <summary>
        /// Can be assigned only once and never to null. Assigning it also shows the neuron ID and
        /// creates the info retriever on the plug-in's network engine.
        /// </summary>
        protected CommGalvoZoPlugIn plugIn
        {
            get { return _plugIn; }
            set
            {
                if (_plugIn != null)
                    throw new System.InvalidOperationException("The plugIn property can be set only once");
                if (value == null)
                    throw new System.ArgumentException("The plug-in cannot be null");
                _plugIn = value;
                _attachPlugIn();
                infoRetriever = new NetworkDeviceInfoRetriever(_plugIn.networkEngine);
            }
        }
        #endregion //BASE ACCESSORS

        #region UI EVENTS HANDLER

        /// <summary>
        /// When the plug-in says it cannot close, the user chooses between keeping the form open
        /// and aborting everything. Once closing goes ahead, the timer stops before the closing
        /// flag is set. After that, property setters no longer update controls.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            DialogResult result;
            // ask the Plugin if we can close without bad effect
            if (!plugIn.canClose)
            {
                MessageBoxButtons buttons = MessageBoxButtons.YesNo;
                result = MessageBox.Show(this, STR_CANNOT_CLOSE_PLUG_IN, "Alert!", buttons,
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
            }
            else
            {
                result = DialogResult.Yes;
            }

            // if it is ok to close, abort downloads and stop plug-in running process

            if (result != DialogResult.Yes)
                e.Cancel = true;
            else
                _abortAll(); // abort running processes

            // call the default event handler
            if (!e.Cancel)
            {
                _stopTimer();
                _bClosingAuthorized = true;
            }

            base.OnClosing(e);
        }

        /// <summary>
        /// Disposing also aborts every running plug-in action, so a form disposed without closing
        /// does not leave device operations running.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                    components = null;
                }
                // abort all user actions
                _abortAll();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// The timer is created here rather than in the constructor, so polling starts only after
        /// the form loads. It drives status polling and queued UI updates every second.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            if (plugIn != null)
            {
                this.neuronID = plugIn.neuronID;
                this.Text += plugIn.neuronID;
            }

            progressValue = 0;
            statusMessageString = STR_UI_READY;


            uiTimer = new System.Windows.Forms.Timer();
            uiTimer.Tick += new EventHandler(uiTimer_Tick);
            uiTimer.Interval = 1000;
            uiTimer.Start();

        }        

        /// <summary>
        /// Like the _ui* methods, calls from other threads are queued by name and run on the next
        /// timer tick.
        /// </summary>
        protected void LogEvent(object sender, int logLevel, string message)
        {
            if (plugInLog.InvokeRequired)
            {
                _uiInvoker.addRequest(this, "LogEvent", new object[] { sender, logLevel, message });
            }
            else
            {
                plugInLog.addEvent(logLevel, message);
            }
        }

        /// <summary>
        /// Items are told apart by name as defined in the bar definition file. Names with no case,
        /// or with an empty case, do nothing.
        /// </summary>
        private void dotNetBarManager_ItemClick(object sender, EventArgs e)
        {
            DevComponents.DotNetBar.BaseItem item = (DevComponents.DotNetBar.BaseItem)sender;

            switch (item.Name)
            {
                case "mnuDwnlApp":
                    _handleDownloadApplication();
                    break;
                case "mnuDwnlFirmware":
                    _handleDownloadFirmware();
                    break;
                case "mnuQMHelp":
                    _handleHTMLHelp();
                    break;
                case "mnuQMTechBulletin":
                    break;
                case "mnuQMAbout":
                    _handleQMAbout();
                    break;
                case "mnuAppSave":
                    break;
                case "mnuFileExit":
                    Close();
                    break;
                case "mnuParamsDownload":
                    break;
                case "mnuParamsSave":
                    break;
                case "mnuRefreshProfile":
                    _handleRefreshProfile();
                    break;
                case "mnuResetDevice":
                    _handleResetDevice();
                    break;
                case "mnuWinkDevice":
                    _handleWinkDevice();
                    break;

                case STR_DNB_MENU_MEMORY_DUMP:
                    _handleMemoryDump();
                    break;
                case "mnuChangeStatusOnline":
                    _handleChangeStatus(LonNodeMode.ONLINE);
                    break;
                case STR_DNB_MENU_CHANGE_STATUS_APPLESS:                    
                    _handleChangeStatus(LonNodeMode.APPLESS);
                    break;
                case "mnuChangeStatusSoftOffline":                    
                    _handleChangeStatus(LonNodeMode.OFFLINE);
                    break;
                case "mnuChangeStatusHardOffline":                    
                    _handleChangeStatus(LonNodeMode.DISABLED);
                    break;
                case "mnuChangeStatusConfigured":                    
                    _handleChangeStatus(LonNodeMode.NORMAL);
                    break;
                case "mnuNodeStatus":
                    _handleNodeInfo();
                    break;
                case STR_DNB_MENU_NETWORK_CONGESTION:
                    _handleViewNetworkCongestion();
                    break;
                case "mnuFTPUploadFileSystem":
                    _handleFTPUploadFileSystem();
                    break;

            }
        }

    

        private void _handleHTMLHelp()
        {
            System.Windows.Forms.MessageBox.Show("TO BE IMPLEMENTED");
        }

    
        /// <summary>
        /// The dump form receives this form as its IMemoryDumper, so it reads through readMemory.
        /// </summary>
        private void _handleMemoryDump()
        {
            uiUpdateCommandStatus(EngineStatus.RUNNING_SHORT_COMMAND);

            MemoryDumpForm dumpForm = new MemoryDumpForm(this);
            dumpForm.Show();

            uiUpdateCommandStatus(EngineStatus.IDLE);
        }

        private void _handleNodeInfo()
        {
            uiUpdateCommandStatus(EngineStatus.RUNNING_SHORT_COMMAND);
            NodeInfoForm infoForm = new NodeInfoForm(plugIn.networkEngine);
            infoForm.RefreshFromNetwork();
            infoForm.Show();
            uiUpdateCommandStatus(EngineStatus.IDLE);
        }

        private void _handleViewNetworkCongestion()
        {
            NetworkCongestionMeterForm frm = new NetworkCongestionMeterForm(plugIn.networkEngine);
            frm.Show();
        }

        /// <summary>
        /// A cancelled folder dialog leaves the result at INTERNAL_ERROR, so cancelling also shows
        /// the failure message. Any exception from the upload is reported as FAILED.
        /// </summary>
        private void _handleFTPUploadFileSystem()
        {
            uiUpdateCommandStatus(EngineStatus.RUNNING_SHORT_COMMAND);

            // ask for the target directory
            FolderBrowserDialog dlg = new FolderBrowserDialog();
            dlg.ShowNewFolderButton = true;
            dlg.Description = "Select destination folder";
            LongOperationResult opResult = LongOperationResult.INTERNAL_ERROR;

            if (dlg.ShowDialog() == DialogResult.OK)
            {
                try
                {
                    opResult = plugIn.UploadFileSystem(dlg.SelectedPath);
                }
                catch (System.Exception)
                {
                    opResult = LongOperationResult.FAILED;
                }
            }

            if (opResult != LongOperationResult.SUCCESS)
                MessageBox.Show(STR_FAILED_TO_UPLOAD_FILE_SYSTEM_TEXT, STR_FAILED_TO_UPLOAD_FILE_SYSTEM_CAPTION,
                                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
            else
                MessageBox.Show(string.Format(STR_OK_UPLOAD_FILE_SYSTEM_TEXT_FRM1, dlg.SelectedPath), STR_OK_TO_UPLOAD_FILE_SYSTEM_CAPTION,
                                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
            uiUpdateCommandStatus(EngineStatus.IDLE);

        }

        /// <summary>
        /// reloadProfile only starts the work. EXECUTING means it is running, and the menu is
        /// re-enabled when PROFILE events or download events report the outcome.
        /// </summary>
        private void _handleRefreshProfile()
        {
            if (_plugIn != null)
            {
                try
                {
                    setStatusMessage(STR_RELOADING_PROFILE_STARTING, EVENT_LOG_LEVEL.LEVEL_ERRORS);
                    LongOperationResult opResult = _plugIn.reloadProfile(1, false);
                    if (opResult != LongOperationResult.IN_PROGRESS)
                        setStatusMessage(STR_RELOADING_PROFILE_FAILED, EVENT_LOG_LEVEL.LEVEL_ERRORS);
                    else
                    {
                        setStatusMessage(STR_RELOADING_PROFILE_INPROGRESS);
                        uiUpdateCommandStatus(EngineStatus.RUNNING_LONG_COMMAND);
                    }
                }
                catch (Exception ex)
                {
                    setStatusMessage(STR_RELOADING_PROFILE_FAILED, EVENT_LOG_LEVEL.LEVEL_ERRORS);
                    MessageBox.Show("The following error occurred while reloading the profile:\n" + ex.Message, "Failed to reload profile");
                    uiUpdateCommandStatus(EngineStatus.IDLE);
                }
            }
        }  
 
		/// <summary>
		/// Called once per timer tick, about once a second, and only while the plug-in reports no
		/// running operation. It keeps at most one status request outstanding. It applies the reply
		/// that arrived since the last tick, and reports UNKNOWN if no reply arrives within
		/// MAX_TICKS_BEFORE_UNKNOWN ticks.
		/// </summary>
		private void _updateNodeStatus()
		{
            LonNodeStatus retrievedStatus = null;

            // A pending ID of -1 means the callback has already delivered its result, so it is
            // safe to read it and to issue the next request.
            if (_nodeStatusPendingRequestID == -1) // there's not an outstanding request
            {
                if (_nodeStatusLastRetrieved != null)
                {
                    // Take the reply and clear it, so the same status is not applied twice. A
                    // reply also restarts the countdown.
                    retrievedStatus = _nodeStatusLastRetrieved;
                    _nodeStatusLastRetrieved = null;
                    _nodeStatusWaitTicksRemaining = MAX_TICKS_BEFORE_UNKNOWN;
                }

                // The lock pairs with the one in _asynchGetNodeStatusResult, which resets the
                // pending ID from the callback.
                lock (this) // to make this thread safe
                {
                    // start a new request
                    _nodeStatusPendingRequestID = plugIn.networkEngine.
                        asynchGetNodeStatus(
                        new AsynchRequestEvent(_asynchGetNodeStatusResult)
                        );
                }             

            }

            // No fresh reply this tick. Once the countdown has reached zero, the status is forced
            // to UNKNOWN.
            if (retrievedStatus == null)
            {
                if (_nodeStatusWaitTicksRemaining == 0)
                {
                    retrievedStatus = LonNodeStatus.UNKNOWN;
                }
                _nodeStatusWaitTicksRemaining--;
            }

            // Assigning deviceStatus refreshes the status label, and the change is logged; a tick
            // without a reply keeps the last status.
            if ( retrievedStatus != null && retrievedStatus != deviceStatus )
            {
                deviceStatus = retrievedStatus;
                plugInLog.addEvent(EVENT_LOG_LEVEL.LEVEL_ERRORS,STR_DEV_STATUS_CHANGED + retrievedStatus.ToString());
            }
            
        }

        /// <summary>
        /// Completion callback for asynchGetNodeStatus. It stores the result for the next timer
        /// tick instead of touching the UI.
        /// </summary>
        private void _asynchGetNodeStatusResult(object sender, long requestID, LongOperationResult opResult, object eventParameters)
        {
            Debug.Assert(requestID == _nodeStatusPendingRequestID);
      
            if (opResult == LongOperationResult.SUCCESS)
            {
                // A successful request with no payload is taken to mean that no device answered,
                // so it is recorded as ABSENT.
                if (eventParameters == null)
                    _nodeStatusLastRetrieved = LonNodeStatus.ABSENT;
                else
                    _nodeStatusLastRetrieved = (LonNodeStatus)eventParameters;
            }
            else
            {
                Debug.Assert(false,"getStatusFailed due to an exception");
            }


            // Clearing the pending ID last lets the next tick start a new request. This happens on
            // failure as well, so polling continues.
            lock (this) // to make it thread safe
            {
                _nodeStatusPendingRequestID = -1;
            }                

        }
        private void _handleChangeStatus(LonNodeMode mode)
        {
            uiUpdateCommandStatus(EngineStatus.RUNNING_SHORT_COMMAND);
            plugIn.networkEngine.blockingSetOperatingMode(mode);
            uiUpdateCommandStatus(EngineStatus.IDLE);
        }

        private void _handleResetDevice()
        {
            uiUpdateCommandStatus(EngineStatus.RUNNING_SHORT_COMMAND);
            plugIn.networkEngine.reset();
            uiUpdateCommandStatus(EngineStatus.IDLE);
        }

        private void _handleWinkDevice()
        {
            uiUpdateCommandStatus(EngineStatus.RUNNING_SHORT_COMMAND);            
            plugIn.networkEngine.wink();
            uiUpdateCommandStatus(EngineStatus.IDLE);
        }


        private void _handleQMAbout()
        {
            // check whether the plugin provides info by itself
            System.Windows.Forms.Form infoForm = ((CommGalvoZoPlugInInfo)plugIn.plugInType).AboutForm;
            if (infoForm != null)
                infoForm.Show();
            else
                MessageBox.Show("No about information available");
        }

        /// <summary>
        /// The dialog filter is built from the plug-in's extensions. For example, {"a","b"} gives
        /// "a files (*.a)|*.a|b files (*.b)|*.b". The first extension becomes the default, so at
        /// least one must be supplied.
        /// </summary>
        private void _handleDownloadApplication()
        {
            ILonPlugInInfo type = plugIn.plugInType;

            if (type.VariableProfileSupported || type.ApplicationDownloadSupported)
            {
                OpenFileDialog openFileDialog1 = new OpenFileDialog();

                //set supported filters


                string[] altExt = type.supportedApplicationExtensions;

                string filters = "";

                //compose filter strings

                for (int i = 0; i < altExt.Length; i++)
                {
                    filters += string.Format("{0} files (*.{0})|*.{0}", altExt[i]);
                    if (i != altExt.Length - 1)
                        filters += "|";
                }

                openFileDialog1.Filter = filters;
                openFileDialog1.FilterIndex = 1;
                openFileDialog1.Title = "Download application to controller";
                openFileDialog1.DefaultExt = "*." + altExt[0];
                openFileDialog1.CheckPathExists = true;

                DialogResult res = openFileDialog1.ShowDialog(this);
                switch (res)
                {

                    case DialogResult.OK:

                        setStatusMessage(STR_DOWNLOAD_APP_REQUEST + " " + openFileDialog1.FileName);

                        // Only a PERFORMED result keeps the action menu disabled. It is re-enabled
                        // by the DOWNLOAD_COMPLETED or DOWNLOAD_FAILED event.
                        DownloadResult result = plugIn.downloadApplication(openFileDialog1.FileName, 1,false);
                        if (result != DownloadResult.STARTED)
                            setStatusMessage(STR_DOWNLOAD_APP_SKIPPED);
                        else
                        {
                            setStatusMessage(STR_DOWNLOAD_APP_INPROGRESS);
                            uiUpdateCommandStatus(EngineStatus.RUNNING_LONG_COMMAND);
                        }

                        break;
                    default:
                        break;

                }
            }
            else
            {
                MessageBox.Show(STR_DOWNLOAD_NOT_SUPPORTED);
            }
        }

        /// <summary>
        /// Firmware files are limited to *.nxe. As with applications, the menu stays disabled until
        /// a download event arrives.
        /// </summary>
        private void _handleDownloadFirmware()
        {
            OpenFileDialog openFileDialog1 = new OpenFileDialog();

            //set supported filters

            string filters = "nxe files (*.nxe)|*.nxe";

            openFileDialog1.Filter = filters;
            openFileDialog1.FilterIndex = 1;
            openFileDialog1.Title = "Download firmware to controller";
            openFileDialog1.DefaultExt = "*.nxe";
            openFileDialog1.CheckPathExists = true;

            DialogResult res = openFileDialog1.ShowDialog(this);
            switch (res)
            {
                case DialogResult.OK:
                    setStatusMessage(STR_DOWNLOAD_FW_REQUEST + " " + openFileDialog1.FileName);

                    DownloadResult result = plugIn.downloadGWFirmware(openFileDialog1.FileName, 1,false);
                    if (result != DownloadResult.STARTED)
                        setStatusMessage(STR_DOWNLOAD_FW_SKIPPED);
                    else
                    {
                        setStatusMessage(STR_DOWNLOAD_FW_INPROGRESS);
                        uiUpdateCommandStatus(EngineStatus.RUNNING_LONG_COMMAND);
                    }

                    break;
                default:
                    break;

            }
        }              


        /// <summary>
        /// Short commands show a wait cursor and long ones an app-starting cursor. Both disable the
        /// action menu, and IDLE restores both.
        /// </summary>
        protected virtual void uiUpdateCommandStatus(EngineStatus engineStatus)
        {
            if (InvokeRequired)
                System.Diagnostics.Trace.WriteLine("uiUpdateCalled from a different thread TO BE FIXED");

            switch (engineStatus)
            {
                case EngineStatus.IDLE:
                    ((ButtonItem)dotNetBarManager.GetItem(STR_DNB_MENU_ACTION, true)).Enabled = true;
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                    break;
                case EngineStatus.RUNNING_SHORT_COMMAND:

                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    ((ButtonItem)dotNetBarManager.GetItem(STR_DNB_MENU_ACTION, true)).Enabled = false;
                    break;
                case EngineStatus.RUNNING_LONG_COMMAND:

                    this.Cursor = System.Windows.Forms.Cursors.AppStarting;
                    ((ButtonItem)dotNetBarManager.GetItem(STR_DNB_MENU_ACTION, true)).Enabled = false;
                    break;
            }
        }

        private void _attachPlugIn()
        {
            if (_plugIn.neuronID != null) this.neuronID = _plugIn.neuronID;
        }

        /// <summary>
        /// Handlers are attached when the form is shown and detached when it is hidden, so hidden
        /// forms get no progress or plug-in events. Removing a new delegate works because delegates
        /// compare equal by target and method.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);

            if (_plugIn != null)
            {
                if (this.Visible)
                {
                    _plugIn.progress += new EventHandler(_plugIn_progress);
                    _plugIn.lonPlugInEvent += new EventHandler(OnLonPlugInEvent);

                    _uiUpdateStatus(this, _deviceStatus);

                    _uiInitializeMenuItems();

                    // Advanced menu items stay hidden unless the plug-in settings enable hidden
                    // features.
                    if (!((CommGalvoZoPlugInInfo)plugIn.plugInType).Settings.EnableHiddenFeatures)
                        hideAdvancedFeatures();
                }
                else
                {
                    _plugIn.progress -= new EventHandler(_plugIn_progress);
                    _plugIn.lonPlugInEvent -= new EventHandler(OnLonPlugInEvent);
                }
            }
        }

        private void _detachPlugIn()
        {
        }


        private void _plugIn_progress(object sender, EventArgs e)
        {
            LonPlugInProgressEventArgs progrInfo = (LonPlugInProgressEventArgs)e;
            System.Diagnostics.Trace.WriteLine("progress fired=" + progrInfo.progress);
            progressValue = (int)progrInfo.progress;
            if (progrInfo.description != null)
            {
                setStatusMessage(progrInfo.description);
            }

        }

        /// <summary>
        /// DoEvents lets the form repaint while a long operation runs on the UI thread.
        /// </summary>
        private int _longOperationProgress(object sender, LongOperationProgressEventArgs progrDetails)
        {
            System.Diagnostics.Trace.WriteLine("explore progress=" + progrDetails.progress);
            setStatusMessage(progrDetails.actionDescr);
            progressValue = progrDetails.progress;

            // refresh UI
            Application.DoEvents();
            return 0;
        }

        /// <summary>
        /// Polling is skipped while a plug-in operation runs, but queued UI requests are still
        /// executed on every tick.
        /// </summary>
        private void uiTimer_Tick(object sender, EventArgs e)
        {
            if (!_bClosingAuthorized)
            {
                if (!IsDisposed)
                {
                    if (Visible)
                    {
                        if (plugIn == null)
                        {
                            // Without a plug-in the progress bar just cycles 0, 10, …, 90, 0.
                            progressValue = (progressValue + 10) % 100;
                            return;
                        }

                        if ( ! plugIn.operationRunning )
                        {
                            _updateNodeStatus();
                            refreshDeviceInfoFromNetwork();
                        }
                        _uiInvoker.executeAllQueuedAction();
                    }
                }
            }
        }

        /// <summary>
        /// Download outcomes return the UI to idle. Profile events only update the log and the
        /// status text.
        /// </summary>
        virtual protected void OnLonPlugInEvent(object sender, EventArgs e)
        {
            LonPlugInEventArgs plugInInfo = (LonPlugInEventArgs)e;

            switch (plugInInfo.action)
            {
                case LonPlugInOperationStatus.DOWNLOAD_PROGRESS:

                    setStatusMessage(STR_UI_DOWNLOADING);
                    break;

                case LonPlugInOperationStatus.DOWNLOAD_COMPLETED:

                    setStatusMessage("Download completed");
                    uiUpdateCommandStatus(EngineStatus.IDLE);
                    break;

                case LonPlugInOperationStatus.DOWNLOAD_FAILED:
                    LogEvent(this, EVENT_LOG_LEVEL.LEVEL_ERRORS, "Download failed!!");
                    setStatusMessage(STR_UI_READY);
                    uiUpdateCommandStatus(EngineStatus.IDLE);
                    break;

                case LonPlugInOperationStatus.PROFILE_CHANGED:
                    LogEvent(this, EVENT_LOG_LEVEL.LEVEL_UPDATES, STR_UI_DEVICE_PROFILE_CHANGED);
                    setStatusMessage(STR_RELOADING_PROFILE_COMPLETED);
                    break;


                case LonPlugInOperationStatus.PROFILE_CHANGING:
                    LogEvent(this, EVENT_LOG_LEVEL.LEVEL_ERRORS, STR_UI_DEVICE_PROFILE_CHANGING);
                    setStatusMessage("Profile changing...");
                    break;

                case LonPlugInOperationStatus.PROFILE_CORRUPTED:
                    setStatusMessage("Profile corrupted!", EVENT_LOG_LEVEL.LEVEL_ERRORS);
                    break;
                default:
                    setStatusMessage("unhandled message");
                    break;

            }

        }

        /// <summary>
        /// The application menu is disabled only when the plug-in supports neither application
        /// download nor variable profiles.
        /// </summary>
        private void _uiInitializeMenuItems()
        {
           if (plugIn != null)
           {
                // disable application install if not supported
                if (!plugIn.plugInType.ApplicationDownloadSupported 
                        && !plugIn.plugInType.VariableProfileSupported)
                {
                    uiSetMenuItemEnable(STR_DNB_MENU_APPLICATION, false);
                }
            }

        }

        private void hideAdvancedFeatures()
        {
            string[] items = {// SUPPORT

                             STR_DNB_MENU_CHANGE_STATUS_APPLESS,
                             STR_DNB_MENU_FTP,

                             // DEVELOPMENT

                             STR_DNB_MENU_NETWORK_CONGESTION,
                             STR_DNB_MENU_MEMORY_DUMP,
                             STR_DNB_MENU_RENAME_DEVICE
                             };

            for (int i = 0; i < items.Length; i++)
                uiSetMenuItemVisible(items[i], false);

        }

        /// <summary>
        /// Stops the timer first so no poll starts while the plug-in aborts.
        /// </summary>
        private void _abortAll()
        {
            _stopTimer();
            plugIn.AbortAll();
            _detachPlugIn();

        }

        /// <summary>
        /// Safe to call more than once, because the timer reference is cleared after disposal.
        /// </summary>
        private void _stopTimer()
        {
            // stop idle processing timer
            if (uiTimer != null)
            {
                uiTimer.Stop();
                uiTimer.Dispose();
                uiTimer = null;
            }

        }
        #endregion //UI EVENT HANDLER

        #region NETWORK ANCILLARY FUNCTIONS

        /// <summary>
        /// The list is rebuilt only when the retriever reports an update. Rows with a null or empty
        /// value are skipped.
        /// </summary>
        private void refreshDeviceInfoFromNetwork()
        {
            if (infoRetriever.AsynchUpdateDeviceInfo())
            {

                nodeInfoLV.Items.Clear();
                string[,] infoArray = infoRetriever.GetPrintableDeviceInfoDetails();
                for (int i = 0; i < infoArray.GetLength(0); i++)
                {
                    if (infoArray[i, 1] != null && infoArray[i, 1] != "")
                    {
                        ListViewItem item = new ListViewItem(new string[] { infoArray[i, 0], infoArray[i, 1] });
                        nodeInfoLV.Items.Add(item);
                    }
                }

            }
        }
        #endregion //NETWORK ANCILLARY FUNCTIONS
        #endregion //FORM-MANAGED CODE


        private void logSaveAsBt_Click(object sender, System.EventArgs e)
        {
            SaveFileDialog saveDlg = new SaveFileDialog();

            //set supported filters

            string filters = "log files (*.log)|*.log";

            saveDlg.Filter = filters;
            saveDlg.FilterIndex = 1;
            saveDlg.Title = "Save log to file";
            saveDlg.DefaultExt = "*.log";
            saveDlg.CheckPathExists = true;

            DialogResult res = saveDlg.ShowDialog(this);
            switch (res)
            {
                case DialogResult.OK:
                    plugInLog.LoggedEvents.saveTo(saveDlg.FileName);
                    break;
                default:
                    break;

            }

        }

        private void logPrintBt_Click(object sender, System.EventArgs e)
        {
        }

        private void logClearBt_Click(object sender, System.EventArgs e)
        {
            plugInLog.Clear();
        }

        /// <summary>
        /// The trackbar ranges from 0 to 5 and sets the highest event level that is shown.
        /// </summary>
        private void logDetailLevel_scroll(object sender, System.EventArgs e)
        {
            plugInLog.maximumVisibleEventLevel = logDetailLevel.Value;
        }



    }
}
