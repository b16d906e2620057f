/*
 * Runs the main window of a LON network tool. Through Engine.networkInterface it opens a chosen
 * network interface, lists the devices the interface reports, scans a domain, listens for service
 * pins and adds a device by its neuron ID. For a selected device it shows details read from the
 * network and launches that device's plug-in, updating its icon. Engine callbacks may arrive on
 * other threads: they are passed by method name to _uiInvoker, and the 500 ms Windows Forms timer
 * runs them on the UI thread via executeAllQueuedAction. The flags bInterfaceSelected,
 * bInterfaceOpened, bServicePinEnabled and nDeviceSelected are shared state that _updateUICmd
 * turns into menu availability, so every handler that changes one of them calls it afterwards.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Diagnostics;

using DevComponents.DotNetBar;
using JALBERIO.Network;
using JALBERIO.Network.LON;
using JALBERIO.Common;
using JALBERIO.Common.AsynchEngine;
using JALBERIO.PlugIns;
using JALBERIO.PlugIns.LON;
using JALBERIO.PlugIns.LON.Common;
using JALBERIO.UI;

using CommGalvoZoExpress;


namespace CommGalvoZoExpress {
    /// <summary>
    /// The form owns no device data of its own. Each ListViewItem's Tag holds the INetworkDevice it
    /// shows, and the Engine passed to the constructor holds the managed devices and plug-ins. The
    /// designer code places the controls, and the docking windows are attached at load time through
    /// dnbManager_ContainerLoadControl.
    /// </summary>
    public class CommGalvoZoExpressMainForm : System.Windows.Forms.Form{
        /// <summary>
        /// Message and format strings. A suffix such as FRM1 or FRM_2 gives how many string.Format
        /// placeholders the text expects, for example STR_INTERFACE_CONNECTED_FRM_2 takes the
        /// interface name and the host address.
        /// </summary>
        private const string STR_DEVICE_ADDED_TO_DISCOVERED_FRM1 = "Device neuronID={0} added to discovered collection";
        private const string STR_SERVICE_PIN_RECEIVED_FRM2 = "ServicePin received (neuronID={0}, programID={1})";
        private const string STR_OPEN_NETWORK_OK_FRM_1 = "Network interface {0} successfully opened.";
        private const string STR_OPEN_NETWORK_KO_FRM_1 = "Failed to open Network interface {0}.";
        private const string STR_VERIFY_NETWORK_ADAPTER = "Verify your network adapter.\n";
        private const string STR_OPEN_NETWORK_FAILED = "Failed to open Network interface";

        private const string STR_ABORTING_LONG_OPERATION = "Aborting....";
        private const string STR_FAILED_TO_LAUNCH_PLUG_IN = "Failed to launch plug-in";
        private const string STR_ACTION_ABORTED = "Action aborted";
        private const string STR_INTERFACE_CONNECTED_FRM_2 = "Connected to {0} ({1})";
        private const string STR_INTERFACE_CLOSED_FRM_1 = "Interface {0} closed";
        private const string STR_INTERFACE_DISCONNECTED = "Not connected";
        private const string STR_SCAN_NETWORK_COMPLETED = "Scan network completed";
        private const string STR_SCAN_NETWORK_ABORTED = "Scan network interrupted by the user";
        private const string STR_NETWORK_SCAN_STARTING_FRM_1 = "Starting network scan on domain:{0}.";
        private const string STR_OPEN_PLUG_INS_ON_DEVICE_TO_REMOVE = "In order to remove the devices, the active plug-ins will be closed.\nAre you sure?";
        private const string STR_BUSY_PLUG_INS_ON_DEVICE_TO_REMOVE = "Some plug-ins are busy in a long operation!. Closing it now may yield to device damage.\nClose it anyway?";
        private const string STR_CONFIRM_DEVICE_REMOVE = "Confirm device remove?";
        
        private const string STR_FAILED_TO_ADD_BY_NEURONID_FRM1 = "Failed to add device by NeuronID ({0}). The device either does not exist, it does to reply or it is already in the network view!";
        private const string STR_DEVICE_ADDED_BY_NEURONID_FRM1  = "AddByNeuronID NID={0} succeeded.";
        
        private const string STR_FAILED_TO_CHANGE_NETWORK_ADDRESS_FRM1 = "Failed to change network address to {0}.";
        private const string STR_OPERATION_FAILED = "Operation failed";
        private const string STR_WAITING_FOR_SERVICE_PIN = "Waiting for Service Pin...";
    
        private const string STR_PROFILE_CHANGING_FRM1 = "Profile of device {0} is changing due to a download or profile reload";
        private const string STR_PROFILE_CHANGED_FRM1 = "Profile of device {0} has changed.";
        private const string STR_DEVICE_BECOME_ABSENT_FRM1 = "Device {0} isn't anymore available!";
        private const string STR_GENERIC_DEVICE_COMM_ERROR = "Unexpected network error.\nVerify your device.\n";
        private const string STR_PROFILE_CORRUPTED_FRM1 = "The network profile of device {0} is corrupted!\nTry reloading or downloading the firmware again!";

        private const string STR_DETAILS_NETWORK_INTERFACE_ADDR    = "Network Interface Address (S.N)";
        private const string STR_DETAILS_NETWORK_INTERFACE_STATUS  = "Network Interface Status";
        private const string STR_DETAILS_NETWORK_INTERFACE_NAME    = "Network Interface Name";
        private const string STR_DETAILS_NETWORK_DOMAIN            = "Domain";

        private const string STR_NO_INTERFACE_SELECTED = "No interface selected";
        private const string STR_INTERFACE_STATUS_OPENED = "Opened";
        private const string STR_INTERFACE_STATUS_CLOSED = "Closed";

        private const string STR_CONFIRM_INTERFACE_CLOSE = "Confirm interface closure?";
        private const string STR_BUSY_PLUG_INS_INTERFACE_CLOSE = "There are some plug-ins busy in a complex operation.\nClosing the network interface will close all the open plug-ins!\nThis may cause device damage.\nAre you sure, you want to close?";
        private const string STR_OPEN_PLUG_INS_ON_INTERFACE_CLOSE = "Closing the network interface will close all the open plug-ins.\nAre you sure, you want to close?";

        private const string STR_BUSY_PLUG_INS_EXIST = "Some of the plug-in cannot be stopped now! Close it anyway?";
        private const string STR_CONFIRM_EXIT = "Confirm exit";
        private const string STR_ARE_YOU_SURE_TO_EXIT = "Are you sure you want to exit?";
    
        #region // Control's data members

        private DevComponents.DotNetBar.DotNetBarManager dnbManager;
        private DevComponents.DotNetBar.DockSite barLeftDockSite;
        private DevComponents.DotNetBar.DockSite barRightDockSite;
        private DevComponents.DotNetBar.DockSite barTopDockSite;
        private DevComponents.DotNetBar.DockSite barBottomDockSite;

        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.ListView devicesLV;
        private JALBERIO.UI.EventsLogControl eventsLogged;
        private System.Windows.Forms.ImageList imageList;
        
        /// <summary>
        /// Set once in the constructor and used by almost every handler for network access, plug-in
        /// control and configuration values such as HostAddress and NetworkDomain.
        /// </summary>
        private Engine Engine;
        /// <summary>
        /// Created in CalledFromOutside mode. Methods that detect InvokeRequired pass their own
        /// name and arguments to it, and _uiTimer_Tick later runs them through
        /// executeAllQueuedAction.
        /// </summary>
        private UIInvoker _uiInvoker;
        private System.Windows.Forms.ListView detailsViewLV;
        private System.Windows.Forms.ColumnHeader chItem;
        private System.Windows.Forms.ColumnHeader chValue;
        private System.Windows.Forms.ImageList icons;
  
        private System.Windows.Forms.Timer _uiTimer;
        /// <summary>
        /// Maps each plug-in info object from Engine.AvailablePlugIns to a PlugInInfoExtended
        /// holding its two image indices in imageList. _unsafeUpdateDeviceIcons reads it using the
        /// device's plugInInfo as the key.
        /// </summary>
        private Hashtable _plugInfoToMoreInfo;
    
        /// <summary>
        /// To hold temporary info about the device added by neuron id
        /// </summary>
        private string _beingAddedNeuronID;
        #endregion
    

        /// <summary>
        /// Wait dialog for long operations. Its Abort event is routed to
        /// _longOperation_abortRequested, and while it is visible, progress and log lines are
        /// echoed into it.
        /// </summary>
        private LongBlockingWait _waitDlg = null;

        #region // UI control
        /// <summary>
        /// The busy state is stored only as the cursor. The getter reports BUSY_WAIT exactly when
        /// the cursor is WaitCursor, and the setter also disables the whole form, so no menu can be
        /// clicked while busy. Any other enum value is ignored by the setter.
        /// </summary>
        public UIStatus uiStatus{
            get{ // avoid calling this too often behind.
                if(this.Cursor == Cursors.WaitCursor)
                    return UIStatus.BUSY_WAIT;
                else
                    return UIStatus.IDLE;
            }
            set{
                switch(value){
                    case UIStatus.IDLE:
                        this.Cursor = Cursors.Default;
                        this.Enabled = true;
                        break;
                    case UIStatus.BUSY_WAIT:
                        this.Cursor = Cursors.WaitCursor;
                        this.Enabled = false;
                        break;
                }
            }
        }

        /// <summary>
        /// Holds the id returned by asynchScan while a scan runs, and -1 otherwise. The abort
        /// handler uses it to decide whether AbortScan must also be called.
        /// </summary>
        private long _pendingScanRequestID = -1;
        public bool EnableAbort = true;

        /// <summary>
        /// Holds the id of the add-by-neuron-ID request still awaited, and -1 otherwise. It is read
        /// and written only under lock(this), so the completion callback can match its requestID
        /// against it.
        /// </summary>
        private long _pendingAsynchRequestID = -1;
        #endregion

        #region // command availability
        /// <summary>
        /// Command availability flags. _updateUICmd checks them in a fixed priority order: selected
        /// devices first, then service pin, open interface, selected interface, and finally
        /// nothing.
        /// </summary>
        private bool bInterfaceSelected = false;
        private bool bInterfaceOpened = false;
        private bool bServicePinEnabled = false;
        /// <summary>
        /// Written only by the details updaters: 0 for no selection, 1 for one device, and 3 for
        /// several. Readers only test &gt;0 and &lt;=1, so any value above 1 has the same effect.
        /// </summary>
        private int nDeviceSelected = 0;
        #endregion

        #region // Log facility internal constants
        /// <summary>
        /// Event log severities, where a lower number is more severe. The log control is set in the
        /// designer with maximumVisibleEventLevel = 5, so LOG_LEVEL_INFORMATION is the least severe
        /// level it displays.
        /// </summary>
        public int LOG_LEVEL_ERROR_CRITICAL =0;
        public int LOG_LEVEL_ERROR_GENERIC =1;
        public int LOG_LEVEL_WARNING_HIGH =2;
        public int LOG_LEVEL_WARNING_MEDIUM =3;
        public int LOG_LEVEL_WARNING_LOW =4;
        public int LOG_LEVEL_INFORMATION =5;
       	#endregion

		/// <summary>
		/// Builds the UI, records every available plug-in type with its icons, creates the wait
		/// dialog and the UI invoker, then starts the timer. The plug-in icon table must be filled
		/// before any device is listed, because _unsafeUpdateDeviceIcons looks entries up in it.
		/// </summary>
		public CommGalvoZoExpressMainForm(Engine engine) {
            InitializeComponent();

            Engine = engine;

            // more UI stuff
            
            dnbManager.PopupOpen += new PopupOpenEventHandler(dnbManager_PopupOpen);
            devicesLV.SelectedIndexChanged += new EventHandler(devicesLV_SelectionChanged);
            
            // Populate the available plug-in list

            foreach(ILonPlugInInfo plugInType in Engine.AvailablePlugIns){
                _addPlugInType(plugInType);
            }

            // The wait dialog is created once and only shown or hidden later. Its Abort event is
            // the only path to _longOperation_abortRequested.
            _waitDlg = new LongBlockingWait(this);
            _waitDlg.Abort += new System.EventHandler(this._longOperation_abortRequested);          
            
            // CalledFromOutside mode is set before the timer starts, so every tick works with a
            // fully configured invoker.
            _uiInvoker = new UIInvoker(this);
            _uiInvoker.mode = UIInvoker.Mode.CalledFromOutside;
            
            // run repetitive ui task such as the tooltip popup
            _startTimer();

            // The Load handler calls _startTimer again. _startTimer disposes any running timer
            // first, so only one timer is ever active.
            eventsLogged.EventWidth = 600;
        }

          
        /// <summary>
        /// Adds one plug-in type. Each icon file that exists is loaded and appended to imageList; a
        /// missing path or file falls back to index 0 for the inactive icon and index 1 for the
        /// active one. Hashtable.Add throws ArgumentException if the same plug-in info is added
        /// twice.
        /// </summary>
        private void  _addPlugInType(IPlugInInfo plugInType){ 
            if (_plugInfoToMoreInfo == null){
                _plugInfoToMoreInfo = new Hashtable();
            }

            string plugInIconNoPlugInActive = plugInType.getImagePath((ImageType.ICON));
            string plugInIconPlugInActive = plugInType.getImagePath((ImageType.ICON_ACTIVE));

            PlugInInfoExtended plugInInfoExt = new PlugInInfoExtended();
            
            if(plugInIconNoPlugInActive != null && File.Exists(plugInIconNoPlugInActive)){
                Icon defaultIcon  = new Icon(plugInIconNoPlugInActive);
                int iconIndex = addDynamicIcon(defaultIcon);
                plugInInfoExt.iconIndexNoPlugIn = iconIndex;
            }else{
                plugInInfoExt.iconIndexNoPlugIn = 0;
            }

            if( plugInIconPlugInActive != null && File.Exists(plugInIconPlugInActive)){
                Icon defaultIcon  = new Icon(plugInIconPlugInActive);
                int iconIndex = addDynamicIcon(defaultIcon);  
                plugInInfoExt.iconIndexPlugInActive =iconIndex;
            }else{
                plugInInfoExt.iconIndexPlugInActive =1;
            }

            _plugInfoToMoreInfo.Add(plugInType, plugInInfoExt);
        }


        // I have to have one single icon per device type
        private int addDynamicIcon(Icon newIcon){
            
            // The index of a newly added image equals the count before adding. For example, if
            // imageList already holds 5 images from the resources, the icon goes in at index 5 and
            // 5 is returned.
            int currCnt = this.imageList.Images.Count;

            this.imageList.Images.Add(newIcon);
            
            return currCnt;
        }

	
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			// Releases the designer components container, which owns dnbManager and both image
			// lists. The controls themselves are released by base.Dispose.
			if( disposing ) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CommGalvoZoExpressMainForm));
            this.dnbManager = new DevComponents.DotNetBar.DotNetBarManager(this.components);
            this.barBottomDockSite = new DevComponents.DotNetBar.DockSite();
            this.icons = new System.Windows.Forms.ImageList(this.components);
            this.barLeftDockSite = new DevComponents.DotNetBar.DockSite();
            this.barRightDockSite = new DevComponents.DotNetBar.DockSite();
            this.barTopDockSite = new DevComponents.DotNetBar.DockSite();
            this.devicesLV = new System.Windows.Forms.ListView();
            this.imageList = new System.Windows.Forms.ImageList(this.components);
            this.eventsLogged = new JALBERIO.UI.EventsLogControl();
            this.detailsViewLV = new System.Windows.Forms.ListView();
            this.chItem = new System.Windows.Forms.ColumnHeader();
            this.chValue = new System.Windows.Forms.ColumnHeader();
            this.SuspendLayout();
            // 
            // dnbManager
            // 
            this.dnbManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
            this.dnbManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC);
            this.dnbManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA);
            this.dnbManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV);
            this.dnbManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX);
            this.dnbManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ);
            this.dnbManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Del);
            this.dnbManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Ins);
            this.dnbManager.BottomDockSite = this.barBottomDockSite;
            this.dnbManager.DefinitionName = "CommGalvoZoExpress.dnbManager.xml";
            this.dnbManager.Images = this.icons;
            this.dnbManager.ImagesLarge = this.icons;
            this.dnbManager.ImagesMedium = this.icons;
            this.dnbManager.LeftDockSite = this.barLeftDockSite;
            this.dnbManager.ParentForm = this;
            this.dnbManager.RightDockSite = this.barRightDockSite;
            this.dnbManager.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
            this.dnbManager.TopDockSite = this.barTopDockSite;
            this.dnbManager.ContainerLoadControl += new System.EventHandler(this.dnbManager_ContainerLoadControl);
            this.dnbManager.ItemClick += new System.EventHandler(this.dnbManager_ItemClick);
            // 
            // barBottomDockSite
            // 
            this.barBottomDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            this.barBottomDockSite.BackgroundImageAlpha = ((System.Byte)(255));
            this.barBottomDockSite.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.barBottomDockSite.Location = new System.Drawing.Point(0, 386);
            this.barBottomDockSite.Name = "barBottomDockSite";
            this.barBottomDockSite.Size = new System.Drawing.Size(840, 139);
            this.barBottomDockSite.TabIndex = 3;
            this.barBottomDockSite.TabStop = false;
            // 
            // icons
            // 
            this.icons.ImageSize = new System.Drawing.Size(16, 16);
            this.icons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("icons.ImageStream")));
            this.icons.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // barLeftDockSite
            // 
            this.barLeftDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            this.barLeftDockSite.BackgroundImageAlpha = ((System.Byte)(255));
            this.barLeftDockSite.Dock = System.Windows.Forms.DockStyle.Left;
            this.barLeftDockSite.Location = new System.Drawing.Point(0, 49);
            this.barLeftDockSite.Name = "barLeftDockSite";
            this.barLeftDockSite.Size = new System.Drawing.Size(0, 337);
            this.barLeftDockSite.TabIndex = 0;
            this.barLeftDockSite.TabStop = false;
            // 
            // barRightDockSite
            // 
            this.barRightDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            this.barRightDockSite.BackgroundImageAlpha = ((System.Byte)(255));
            this.barRightDockSite.Dock = System.Windows.Forms.DockStyle.Right;
            this.barRightDockSite.Location = new System.Drawing.Point(538, 49);
            this.barRightDockSite.Name = "barRightDockSite";
            this.barRightDockSite.Size = new System.Drawing.Size(302, 337);
            this.barRightDockSite.TabIndex = 1;
            this.barRightDockSite.TabStop = false;
            // 
            // barTopDockSite
            // 
            this.barTopDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            this.barTopDockSite.BackgroundImageAlpha = ((System.Byte)(255));
            this.barTopDockSite.Dock = System.Windows.Forms.DockStyle.Top;
            this.barTopDockSite.Location = new System.Drawing.Point(0, 0);
            this.barTopDockSite.Name = "barTopDockSite";
            this.barTopDockSite.Size = new System.Drawing.Size(840, 49);
            this.barTopDockSite.TabIndex = 2;
            this.barTopDockSite.TabStop = false;
            // 
            // devicesLV
            // 
            this.dnbManager.SetContextMenuEx(this.devicesLV, "cmDev");
            this.devicesLV.Dock = System.Windows.Forms.DockStyle.Fill;
            this.devicesLV.Font = new System.Drawing.Font("Microsoft Sans Serif", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.devicesLV.LargeImageList = this.imageList;
            this.devicesLV.Location = new System.Drawing.Point(0, 49);
            this.devicesLV.Name = "devicesLV";
            this.devicesLV.Size = new System.Drawing.Size(538, 337);
            this.devicesLV.TabIndex = 4;
            // 
            // imageList
            // 
            this.imageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.imageList.ImageSize = new System.Drawing.Size(38, 38);
            this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
            this.imageList.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // eventsLogged
            // 
            this.eventsLogged.levelVisible = false;
            this.eventsLogged.Location = new System.Drawing.Point(72, 408);
            this.eventsLogged.maximumVisibleEventLevel = 5;
            this.eventsLogged.Name = "eventsLogged";
            this.eventsLogged.Size = new System.Drawing.Size(752, 80);
            this.eventsLogged.TabIndex = 5;
            // 
            // detailsViewLV
            // 
            this.detailsViewLV.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
                                                                                            this.chItem,
                                                                                            this.chValue});
            this.detailsViewLV.FullRowSelect = true;
            this.detailsViewLV.GridLines = true;
            this.detailsViewLV.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.detailsViewLV.Location = new System.Drawing.Point(568, 272);
            this.detailsViewLV.Name = "detailsViewLV";
            this.detailsViewLV.Size = new System.Drawing.Size(248, 72);
            this.detailsViewLV.TabIndex = 6;
            this.detailsViewLV.View = System.Windows.Forms.View.Details;
            // 
            // chItem
            // 
            this.chItem.Text = "Info";
            this.chItem.Width = 180;
            // 
            // chValue
            // 
            this.chValue.Text = "Value";
            this.chValue.Width = 517;
            // 
            // CommGalvoZoExpressMainForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(840, 525);
            this.Controls.Add(this.detailsViewLV);
            this.Controls.Add(this.eventsLogged);
            this.Controls.Add(this.devicesLV);
            this.Controls.Add(this.barLeftDockSite);
            this.Controls.Add(this.barRightDockSite);
            this.Controls.Add(this.barTopDockSite);
            this.Controls.Add(this.barBottomDockSite);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "CommGalvoZoExpressMainForm";
            this.Text = "MD20 LON Loader";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.CommGalvoZoExpressMainForm_Closing);
            this.Load += new System.EventHandler(this.CommGalvoZoExpressMainForm_Load);
            this.ResumeLayout(false);

        }
		#endregion

        /// <summary>
        /// Fills the interface list and sets the initial menu state. A restarted timer replaces the
        /// one started in the constructor.
        /// </summary>
        private void CommGalvoZoExpressMainForm_Load(object sender, System.EventArgs e)
        {
            _fillNetworkInterfaceCB();

            _updateUICmd();

            // run repetitive ui task such as the tooltip popup
            _startTimer();
        }
        ///////////////////////

        #region // some stuff to run ui tasks at regular intervals

        private void _stopTimer(){
            // Disposes the timer and clears the field, so calling this again or before any start
            // does nothing.
            if(_uiTimer != null){
                _uiTimer.Stop();
                _uiTimer.Dispose();
                _uiTimer = null;
            }
        }

        /// <summary>
        /// Every 500 ms the tick drains the UI invoker, so marshalled UI updates can lag by up to
        /// about half a second.
        /// </summary>
        private void _startTimer(){
            _stopTimer();

            _uiTimer = new System.Windows.Forms.Timer();
            _uiTimer.Interval = 500;

            _uiTimer.Tick += new EventHandler(_uiTimer_Tick);
            _uiTimer.Start();
        }

        #endregion


        #region // helper for some UI control
        /// <summary>
        /// Looks the item up by name in the dnbManager menu definition on every access. A cast
        /// failure throws if the named item is not a ComboBoxItem.
        /// </summary>
        private DevComponents.DotNetBar.ComboBoxItem InterfacesListCB{
            get{
                return ((DevComponents.DotNetBar.ComboBoxItem)dnbManager.GetItem("mnuInterfaceList"));
            }
        }
        /// <summary>
        /// Pushes a value into the pbMain progress bar item. The value comes straight from the
        /// progress updates, with no range check here.
        /// </summary>
        private int ProgressValue{
            set{
                DevComponents.DotNetBar.ProgressBarItem pb = ((DevComponents.DotNetBar.ProgressBarItem)dnbManager.GetItem("pbMain"));
                pb.Value = value;
            }
        }
        #endregion

        /// <summary>
        /// A null name array leaves the combo empty. Otherwise the names are appended in order and
        /// the first one is selected.
        /// </summary>
        private void _fillNetworkInterfaceCB(){

            string[] ifNames = Engine.networkInterface.AvailableNetworkInterfaces;
            
            if(ifNames!=null){
                ComboBoxItem cb = InterfacesListCB;
                for(int i=0; i<ifNames.Length; ++i){
                    cb.Items.Add(ifNames[i]);
                }
                // Selecting an index here does not set bInterfaceSelected. Only the
                // mnuInterfaceList branch of dnbManager_ItemClick sets it, so until then
                // _updateUICmd keeps Open disabled.
                if(ifNames.Length>0){
                    cb.SelectedIndex = 0;
                }
            }
        }

        #region // main menu handling

        /// <summary>
        /// Dispatches every menu, toolbar and context item click by the item's Name. Names that are
        /// not listed are ignored.
        /// </summary>
        private void dnbManager_ItemClick(object sender, EventArgs e){
            DevComponents.DotNetBar.BaseItem item = (DevComponents.DotNetBar.BaseItem)sender;
            
            switch(item.Name){
                case "mnuInterfaceOpen":
                    _handleInterfaceOpen();
                    // The service pin listener is turned on automatically only when the open
                    // succeeded, because bInterfaceOpened is set inside _handleInterfaceOpen.
                    if(bInterfaceOpened) _handleEnableServicePin(true);
                    return;
                    
                case "mnuInterfaceClose":
                    _handleInterfaceClose();
                    return;

                case "mnuInterfaceList":
                    _handleInterfaceList();
                    return;

                case "mnuFileCfg":
                    _handleFileCfg();
                    return;

                case "cmDevPlugIn":
                    _handleLaunchPlugIn();
                    return;;

                case "cmDevRemove":
                    _handleRemoveDevice();
                    return;;

                case "mnuNetworkRemoveAll":
                    _handleRemoveAllDevices();
                    return;;

                case "mnuNetworkFindPin":
                    _handleToggleServicePin();
                    return;

                case "mnuNetworkFindScan":
                    _handleNetworkScan();
                    return;
                
                case "mnuNetworkFindNeuron":
                    _handleAddNeuronID();
                    return;

                case "mnuFileUpdateCatalog":
                    _handleUpdateCatalog();
                    return;

                case "mnuFileExit":
                    _handleExitApplication();
                    return;

                case "mnuAvailablePlugIns":
                    _handleAvailablePlugIns();
                    return;

                case "mnuHelpAbout":
                    _handleHelpAbout();
                    break;
            }
        }
        #region // menu handler

        /// <summary>
        /// Opens the selected interface while the form is busy. On success it sets the host's
        /// logical address, lists the devices already known and subscribes to new discoveries. The
        /// finally block always restores idle, refreshes the menus and redraws the details pane,
        /// whatever the outcome.
        /// </summary>
        private void _handleInterfaceOpen(){
            ComboBoxItem cb = InterfacesListCB; 
            if(cb.SelectedIndex!=-1){

                string ifName = cb.SelectedItem.ToString();
                bool bNetIfOpen=false;
                bool bSetLogAddrOK = false;

                uiStatus = UIStatus.BUSY_WAIT;
                
                try{
                    // try to open the chosen network
                    bNetIfOpen = Engine.networkInterface.OpenNetwork(ifName, Engine.DBOpenMode);

                    // The flag follows the result of OpenNetwork. The catch block also clears it
                    // when the open did not succeed.
                    bInterfaceOpened = bNetIfOpen;
                    // If SetLogicalAddress or a later step throws after the open succeeded, the
                    // catch does nothing because bNetIfOpen is true. bSetLogAddrOK then stays
                    // false, so the finally block reports the address warning and shows "????" in
                    // place of the host address.
                    if(bNetIfOpen){// if the network opening went smoothly then add all the discovered devices
                        // set the logical address
                        bSetLogAddrOK = Engine.networkInterface.SetLogicalAddress(Engine.HostAddress);
                        
                        // Known devices are listed before the NetworkDeviceFound subscription is
                        // made, so devices reported earlier appear through _addKnownDevices and
                        // new ones through the event.
                        _addKnownDevices();
                        eventsLogged.addEvent(LOG_LEVEL_INFORMATION, string.Format(STR_OPEN_NETWORK_OK_FRM_1, ifName));
                        _setConnectionStatus(string.Format(STR_INTERFACE_CONNECTED_FRM_2, ifName , Engine.HostAddress),true);
                        Engine.networkInterface.NetworkDeviceFound += new NetworkDeviceFoundListener(networkInterface_NetworkDeviceFound);
                    }
                }catch(Exception ex){
                    // The error box is shown only when the open itself did not succeed. A failure
                    // after a successful open is logged as a warning in the finally block instead.
                    if(!bNetIfOpen){
                        MessageBox.Show(STR_VERIFY_NETWORK_ADAPTER + ex.Message,STR_OPEN_NETWORK_FAILED,MessageBoxButtons.OK,MessageBoxIcon.Error);
                        bInterfaceOpened = false;
                    }
                }finally{
                    // Three outcomes are possible: the open failed, which logs an error and sets
                    // the status to disconnected; the open succeeded but the address change
                    // failed, which logs a warning; or both succeeded, in which case the try block
                    // has already set the status.
                    if(!bNetIfOpen){
                        eventsLogged.addEvent(LOG_LEVEL_ERROR_GENERIC, string.Format(STR_OPEN_NETWORK_KO_FRM_1, ifName));
                        _setConnectionStatus(null,false);
                    }else if(!bSetLogAddrOK){
                        eventsLogged.addEvent(LOG_LEVEL_WARNING_HIGH, string.Format(STR_FAILED_TO_CHANGE_NETWORK_ADDRESS_FRM1,Engine.HostAddress));
                        _setConnectionStatus(string.Format(STR_INTERFACE_CONNECTED_FRM_2,ifName,"????") ,true);
                    }
                    uiStatus = UIStatus.IDLE;
                    _updateUICmd();
                    // Passing null arguments reuses the selection handler to rebuild the details
                    // pane with the new interface status.
                    devicesLV_SelectionChanged(null,null);
                }
            }
        }

        /// <summary>
        /// Does nothing unless an interface is open. If the user refuses to close the open
        /// plug-ins, no state changes except that the form returns to idle.
        /// </summary>
        private void _handleInterfaceClose(){
            if(bInterfaceOpened){
                uiStatus = UIStatus.BUSY_WAIT;
                
                try{
                    // Plug-ins are shut down before the network is closed, so no plug-in is still
                    // working with the interface while it closes.
                    bool bCloseApproved = _handleCloseOpenPlugIns();
                    if(bCloseApproved){
                        if(bServicePinEnabled)
                            _handleEnableServicePin(false);

                        // Unsubscribing with a new delegate works because delegates to the same
                        // method on the same instance compare equal. Without it, discoveries after
                        // a later reopen would reach this handler twice.
                        Engine.networkInterface.NetworkDeviceFound -= new NetworkDeviceFoundListener(networkInterface_NetworkDeviceFound);
                        devicesLV.Items.Clear();

                        // The list and the engine's cached device info are cleared before
                        // CloseNetwork, so nothing that refers to the old network's devices
                        // remains after closing.
                        this.Engine.InvalidateAllCachedInfo();

                        Engine.networkInterface.CloseNetwork();
                        bInterfaceOpened = false;
                        _updateUICmd();
                        devicesLV_SelectionChanged(null,null);

                        string ifName = InterfacesListCB.SelectedItem.ToString();
                        eventsLogged.addEvent(LOG_LEVEL_INFORMATION, string.Format(STR_INTERFACE_CLOSED_FRM_1, ifName ));
                        
                        _setConnectionStatus(null,false);
                    }
                    
                }finally{
                    uiStatus = UIStatus.IDLE;
                }
            }
        }
        
        /// <summary>
        /// Asks for confirmation only when plug-ins are busy or open; otherwise it returns true at
        /// once. When the answer is yes, every opened plug-in is force-closed.
        /// </summary>
        private bool _handleCloseOpenPlugIns(){
            bool res;
            
            UIStatus savedState = uiStatus;
            uiStatus = UIStatus.BUSY_WAIT;

            try{
                // The busy check comes first, so when some plug-ins are busy and others are open
                // the user sees only the stronger busy warning.
                if(Engine.PlugInsBusyCount != 0){// if any plug-in busy
                    DialogResult r = MessageBox.Show(STR_BUSY_PLUG_INS_INTERFACE_CLOSE, STR_CONFIRM_INTERFACE_CLOSE, MessageBoxButtons.YesNo, MessageBoxIcon.Information);
                    res = (r==DialogResult.Yes);
                }else if(Engine.PlugInsOpenCount != 0){
                    DialogResult r = MessageBox.Show(STR_OPEN_PLUG_INS_ON_INTERFACE_CLOSE, STR_CONFIRM_INTERFACE_CLOSE, MessageBoxButtons.YesNo, MessageBoxIcon.Information);
                    res = (r==DialogResult.Yes);
                }else
                    res = true;

                // Shutdown runs even when no plug-in is open, since res is true in that case too.
                if(res)
                    Engine.ShutdownOpenedPlugIns(true); // forced close

            }finally{
                // The cursor-based state read at entry is restored. When called from
                // _handleInterfaceClose that state is BUSY_WAIT, and the caller's own finally then
                // sets idle.
                uiStatus = savedState;
            }
            return res;
        }

        /// <summary>
        /// Starts an asynchronous scan of Engine.NetworkDomain. The form stays disabled and the
        /// wait dialog stays up until _asynchScanNetwork_result runs. Abort is enabled, so ESC in
        /// the dialog reaches _longOperation_abortRequested.
        /// </summary>
        private void _handleNetworkScan(){
            if(bInterfaceOpened){
                EnableAbort = true;
                uiStatus = UIStatus.BUSY_WAIT;
                VeryLongWaiting = true;
                ClearLongWaitingMessages();

               // The returned id is kept so that an abort can also call AbortScan. The result
               // callback resets it to -1.
               _pendingScanRequestID = ((IAsynchLonNetworkInterface)this.Engine.networkInterface).asynchScan(
                    new LongOperationProgressUpdate(_progress_update), 
                    new AsynchRequestEvent(_asynchScanNetwork_result),
                    null,
                    Engine.NetworkDomain);
                
                _updateUICmd();
                _uiAddLoggedEvent(LOG_LEVEL_INFORMATION, string.Format(STR_NETWORK_SCAN_STARTING_FRM_1, Engine.NetworkDomain));
            }
        }

        /// <summary>
        /// May run on a worker thread. Every UI call here goes through marshalling helpers, apart
        /// from MessageBox.
        /// </summary>
        private void _asynchScanNetwork_result(Object sender, long requestID, LongOperationResult opStatus, Object eventParameters){ 
            // Clears the busy state, the wait dialog and the pending scan id first, so the UI is
            // released whatever the result. The progress bar is then reset to 0 with a closing
            // description.
            LongOperationProgress progrDetails = new LongOperationProgress();
            _setUIIdle();
            VeryLongWaiting = false;
            _pendingScanRequestID = -1;

            switch(opStatus){
                case LongOperationResult.SUCCESS:
                    // A SUCCESS status means the request ran, and the scan's own outcome is
                    // carried in eventParameters. An aborted scan is logged as a warning and a
                    // successful one as information; any other outcome is logged at error level
                    // and shows a message box.
                    LongOperationResult requestRes = (LongOperationResult)eventParameters;
                    switch(requestRes){
                        case LongOperationResult.ABORTED:
                            progrDetails.actionDescr = STR_SCAN_NETWORK_ABORTED;
                            _uiAddLoggedEvent(LOG_LEVEL_WARNING_MEDIUM, STR_SCAN_NETWORK_ABORTED);
                            break;
                        case LongOperationResult.SUCCESS:
                            progrDetails.actionDescr = STR_SCAN_NETWORK_COMPLETED;
                            _uiAddLoggedEvent(LOG_LEVEL_INFORMATION, STR_SCAN_NETWORK_COMPLETED);
                            break;
                        default:
                            _uiAddLoggedEvent(LOG_LEVEL_ERROR_GENERIC, STR_SCAN_NETWORK_COMPLETED);
                            MessageBox.Show("Scan network failed");
                            break;
                    }
                    break;

                case LongOperationResult.ABORTED:// aborted before start
                    progrDetails.actionDescr = STR_SCAN_NETWORK_ABORTED;
                    _uiAddLoggedEvent(LOG_LEVEL_WARNING_MEDIUM, STR_SCAN_NETWORK_ABORTED);
                    break;

                // For any other status, eventParameters is cast to Exception to show its message.
                default: // probably FAILED
                    MessageBox.Show("Scan network failed\n"+((System.Exception)eventParameters).Message);
                    break;
            }
            // actionDescr is left unset on the inner default and the failure path. The reset to 0
            // still goes to the progress bar, and to the dialog only if it is still visible when
            // the marshalled call runs.
            progrDetails.progress = 0;
            _progress_update(this, progrDetails);
        }
        
        /// <summary>
        /// Marshals itself to the UI thread by name through _uiInvoker when called from another
        /// thread; otherwise it sets idle directly.
        /// </summary>
        private void _setUIIdle(){
            if(this.InvokeRequired) // call recursively in the correct thread
                _uiInvoker.addRequest(this, "_setUIIdle");
            else
                uiStatus = UIStatus.IDLE;
        }

        /// <summary>
        /// Only the first selected device is used; in debug builds more than one selected triggers
        /// an assertion. The form stays busy until _asynchLaunchPlugIn_result sets it idle.
        /// </summary>
        private void _handleLaunchPlugIn(){

            ListView.SelectedListViewItemCollection selItems = devicesLV.SelectedItems;
            if(selItems.Count > 0){
                ListViewItem lvi = selItems[0];
                if(selItems.Count > 1)
                    Debug.Assert(false, "Multi item not supported");

                // The Tag was set to the INetworkDevice when the list item was created in
                // _unsafeProcessNetworkDeviceFound.
                INetworkDevice dev = ((INetworkDevice)lvi.Tag);
                
                uiStatus = UIStatus.BUSY_WAIT;
                
                Engine.asynchLaunchPlugIn(new LongOperationProgressUpdate(_progress_update), dev, new LongOperationExecutionResult(_asynchLaunchPlugIn_result));
            }
        }

        private void _handleRemoveDevice(){
            _handleRemoveDevicesList(devicesLV.SelectedItems);
        }

        private void _handleRemoveAllDevices(){
            _handleRemoveDevicesList(devicesLV.Items as ICollection);
        }

        /// <summary>
        /// Shared by single and remove-all removal. Every device is checked for open and busy
        /// plug-ins first, and the user must confirm each warning that applies. A No on either
        /// prompt aborts with nothing removed. An empty collection does nothing.
        /// </summary>
        private void _handleRemoveDevicesList(ICollection selItems){
            
            bool bOpenPlugInfExists = false;
            bool bBusyPlugInExists = false;

            if(selItems.Count>0){
                // Devices are collected into an array before any prompt, so Engine.removeDevices
                // receives the whole set in a single call.
                INetworkDevice[] devs = new INetworkDevice[selItems.Count];
                int iNumDev=0;
                foreach(ListViewItem lvi in selItems){
                    devs[iNumDev]=(lvi.Tag as INetworkDevice);
                    if(Engine.hasPlugInOpen(devs[iNumDev]))
                        bOpenPlugInfExists = true;
                    if(Engine.hasPlugInBusy(devs[iNumDev]))                            
                        bBusyPlugInExists = true;

                    ++iNumDev;
                }

                // When both open and busy plug-ins exist, the user sees two prompts in turn: the
                // open-plug-in one first, then the busy one.
                if(bOpenPlugInfExists){
                    DialogResult dr = MessageBox.Show(STR_OPEN_PLUG_INS_ON_DEVICE_TO_REMOVE, STR_CONFIRM_DEVICE_REMOVE, MessageBoxButtons.YesNo, MessageBoxIcon.Information);// confirm the close
                    if( dr == DialogResult.No){
                        return;
                    }
                }

                if(bBusyPlugInExists){
                    DialogResult dr = MessageBox.Show(STR_BUSY_PLUG_INS_ON_DEVICE_TO_REMOVE, STR_CONFIRM_DEVICE_REMOVE, MessageBoxButtons.YesNo, MessageBoxIcon.Information);// confirm the close
                    if( dr == DialogResult.No){
                        return;
                    }
                }

                // A copy of the items is walked (the collection shrinks as they go), and none stays
                // selected once the engine removed it: the details pane would read it back.
                ArrayList lvis = new ArrayList(selItems);
                devicesLV.SelectedItems.Clear();
                // The engine removes the devices before their list items go, so a device is never
                // still shown after the engine has dropped it.
                Engine.removeDevices(devs);

                foreach(ListViewItem lvi in lvis){
                    devicesLV.Items.Remove(lvi);
                }
            }
        }

        /// <summary>
        /// Called when a plug-in launch finishes. On success the device icon is refreshed and the
        /// form subscribes to the plug-in's Closed and lonPlugInEvent events, which later restore
        /// the icon and log profile or presence changes.
        /// </summary>
        private void _asynchLaunchPlugIn_result(Object sender, LongOperationResult operationResult, Object result){
            uiStatus = UIStatus.IDLE;
            
            switch(operationResult){
                case LongOperationResult.SUCCESS:
                    ManagedDevice mDev = (ManagedDevice)result;
                    _updateDeviceIcons(mDev);

                    // A SUCCESS result with no plug-in instance still refreshes the icon, which
                    // then shows the inactive image, and only a message box reports the failure.
                    if(mDev.plugIn == null)
                        MessageBox.Show(STR_FAILED_TO_LAUNCH_PLUG_IN);
                    else{
                        mDev.plugIn.Closed += new EventHandler(plugIn_Closed);
                        mDev.plugIn.lonPlugInEvent += new EventHandler(plugIn_lonPlugInEvent);
                    }
                    break;
                // On abort the wait dialog is hidden and the progress bar is reset to 0 with an
                // "aborted" description.
                case LongOperationResult.ABORTED:
                    LongOperationProgress opProgr = new LongOperationProgress();
                    opProgr.progress = 0;
                    opProgr.actionDescr = STR_ACTION_ABORTED;
                    _showHideVeryLongWaiting(false);
                    _progress_update(this, opProgr);
                    break;
                default:
                    MessageBox.Show("Error!");
                    break;
            }
        }

        /// <summary>
        /// The dialog opens with a freshly constructed AppSetting. Only when the user confirms with
        /// OK are the new settings saved and the engine reloads its configuration; Cancel changes
        /// nothing.
        /// </summary>
        private void _handleFileCfg(){
            
            // Create a configuration dialog box, passing app default values as input.
            AppSetting oldSetting = new AppSetting();
            
            ConfigForm confForm = new ConfigForm(oldSetting);
            
            DialogResult dr = confForm.ShowDialog();
            if(dr == DialogResult.OK){// if the operator hits ok, then refresh and save to file the new settings
                AppSetting newSettings = confForm.appSetting;
                
                // Saving comes before loadConfiguration, so the engine reads the values just
                // written.
                newSettings.Save(); // save to file system
                
                // reload the engine configuration
                Engine.loadConfiguration();
            }
        }

        void _handleExitApplication(){
            Close();
        }

        /// <summary>
        /// Shows the engine's plug-in list in a modal dialog. The Help/About menu also routes here.
        /// </summary>
        private void _handleAvailablePlugIns(){
            AvailablePlugInsForm dlg = new AvailablePlugInsForm();
            dlg.plugIns = Engine.AvailablePlugIns;
            dlg.ShowDialog();
        }

        /// <summary>
        /// Marks an interface as chosen, which lets _updateUICmd enable the Open command.
        /// </summary>
        private void _handleInterfaceList(){
            bInterfaceSelected = true;
            _updateUICmd();
        }

        /// <summary>
        /// Asks for a neuron ID and starts an asynchronous add. The ID is kept in
        /// _beingAddedNeuronID so the completion callback can name it in the log.
        /// </summary>
        private void _handleAddNeuronID(){
            AddByNeuronIDForm aboutForm = new AddByNeuronIDForm();
            if(aboutForm.ShowDialog() == DialogResult.OK){
                _beingAddedNeuronID = aboutForm.neuronID;
                // The lock covers storing the request id. The completion callback takes the same
                // lock, so it cannot compare its requestID before _pendingAsynchRequestID holds
                // the new value.
                lock(this){
                    _pendingAsynchRequestID = ((IAsynchLonNetworkInterface)this.Engine.networkInterface).asynchAddDeviceByNeuronID(
                    new AsynchRequestEvent(_asynchAddDeviceByNeuronIDCompleted),
                    _beingAddedNeuronID);
                }
            }
        }
        
        /// <summary>
        /// The menu item's check mark is the source of truth for the toggle. The check is written
        /// after the listener change, so both always agree.
        /// </summary>
        private void _handleToggleServicePin(){
            bool bEnable = _mnuItemGetCheckStatus("mnuNetworkFindPin");
            bEnable = !bEnable;
            _handleEnableServicePin(bEnable);
            _mnuItemSetCheckStatus("mnuNetworkFindPin", bEnable);
        }

        /// <summary>
        /// Lets the user pick a catalog file, with .lst files as the default filter, and imports it
        /// through the network interface. Any exception from the import is shown as a warning and
        /// nothing else happens.
        /// </summary>
        public void _handleUpdateCatalog(){
            OpenFileDialog fileDlg = new OpenFileDialog();
            
            fileDlg.Filter = "lst files (*.lst)|*.lst|All files (*.*)|*.*";
            fileDlg.FilterIndex = 1;
            fileDlg.Title = "Update catalog from file";
            fileDlg.DefaultExt = "*.lst";
            fileDlg.CheckPathExists = true;

            if (fileDlg.ShowDialog() == DialogResult.OK){
                try{
                    ((ILonNetworkInterface)this.Engine.networkInterface).ImportCatalog(fileDlg.FileName);
                    MessageBox.Show("Catalog successfully updated", "Update catalog", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }catch(Exception e){
                    MessageBox.Show(e.Message, "Import catalog file", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
        }
        
        /// <summary>
        /// Subscribes or unsubscribes the service pin listener and sets the status bar text. The
        /// XOR guard makes repeated calls harmless: for example, enabling while already enabled
        /// gives true ^ true = false, so no second subscription is made.
        /// </summary>
        private void _handleEnableServicePin(bool bEnable){
            if(bEnable ^ bServicePinEnabled){
                if(bEnable){
                    this.Engine.networkInterface.ServicePinReceived += new ServicePinReceivedListener(networkInterface_ServicePinReceived);
                    _setStatusBarMessage(STR_WAITING_FOR_SERVICE_PIN);
                }else{
                    this.Engine.networkInterface.ServicePinReceived -= new ServicePinReceivedListener(networkInterface_ServicePinReceived);
                    _setStatusBarMessage("");
                }
                bServicePinEnabled = bEnable;
                _updateUICmd();
            }
        }

        /// <summary>
        /// Shows the available plug-ins dialog, the same one as the plug-ins menu.
        /// </summary>
        private void _handleHelpAbout(){
            this._handleAvailablePlugIns();
        }

        /// <summary>
        /// Reports the add-by-neuron-ID outcome. Only a SUCCESS status whose parameter is true
        /// counts as added; every other status is logged as a failure. A requestID that does not
        /// match the pending one is ignored, with an assertion in debug builds.
        /// </summary>
        private void _asynchAddDeviceByNeuronIDCompleted(Object sender, long requestID, LongOperationResult opStatus, Object eventParameters){
            lock(this){
                if(requestID == _pendingAsynchRequestID){
                    int logLevel;
                    string logDescr;
                    bool bOpSucceeded = false;
                    switch(opStatus){
                        case LongOperationResult.SUCCESS:
                            bOpSucceeded = (bool)eventParameters;
                            break;
                    }
                    if(bOpSucceeded){
                        logLevel=LOG_LEVEL_INFORMATION;
                        logDescr = string.Format(STR_DEVICE_ADDED_BY_NEURONID_FRM1, _beingAddedNeuronID);
                    }else{
                        logLevel= LOG_LEVEL_WARNING_HIGH;
                        logDescr = string.Format(STR_FAILED_TO_ADD_BY_NEURONID_FRM1, _beingAddedNeuronID);
                    }
                    
                    // The pending id is cleared before logging, so a repeated callback for the
                    // same request falls through to the mismatch assertion.
                    _pendingAsynchRequestID = -1;
                    _uiAddLoggedEvent(logLevel, logDescr);
                    
                    return;
                }
                Debug.Assert(false, string.Format("received unexpected requestID rec{0} expected{1}", requestID,_pendingAsynchRequestID));
            }
        }
        #endregion
        #endregion
        #region// Long waiting behavior

        /// <summary>
        /// Write-only switch for the wait dialog. Setting true shows it, setting false hides it,
        /// and the call is marshalled when made off the UI thread.
        /// </summary>
        public bool VeryLongWaiting{
            set{
                _showHideVeryLongWaiting(value);
            }
        }

        /// <summary>
        /// Empties the wait dialog's message lines before a new long operation, marshalling to the
        /// UI thread when needed.
        /// </summary>
        public void ClearLongWaitingMessages(){
            if(this.InvokeRequired) // call recursively in the correct thread
                _uiInvoker.addRequest(this, "ClearLongWaitingMessages");
            else
                _waitDlg.ClearAllMessages();
        }

        #endregion

        #region // ui updates

        /// <summary>
        /// Sets menu availability from the shared flags, checking them in priority order. For
        /// example, with the interface open, the service pin off and one device selected, the first
        /// branch applies: Close, the network commands and the device menu are enabled, while the
        /// interface list and Open are disabled.
        /// </summary>
        private void _updateUICmd(){
            
            if(nDeviceSelected>0){
                _mnuItemEnable("mnuInterfaceList", false);
                _mnuItemEnable("mnuInterfaceOpen", false);
                _mnuItemEnable("mnuInterfaceClose", true);
                
                _mnuNetworkEnable(true);
                _mnuDeviceEnable(true);
            }else if(bServicePinEnabled){
                _mnuItemEnable("mnuInterfaceList", false);
                _mnuItemEnable("mnuInterfaceOpen", false);
                _mnuItemEnable("mnuInterfaceClose", true);
                
                _mnuNetworkEnable(true);
                _mnuDeviceEnable(false);
            }else if(bInterfaceOpened){
                _mnuItemEnable("mnuInterfaceList", false);
                _mnuItemEnable("mnuInterfaceOpen", false);
                _mnuItemEnable("mnuInterfaceClose", true);
                _mnuNetworkEnable(true);
                _mnuDeviceEnable(false);
            }else if (bInterfaceSelected){
                _mnuItemEnable("mnuInterfaceList", true);
                _mnuItemEnable("mnuInterfaceOpen", true);
                _mnuItemEnable("mnuInterfaceClose", false);
                _mnuNetworkEnable(false);
                _mnuDeviceEnable(false);
            }else{
                _mnuItemEnable("mnuInterfaceList", true);
                _mnuItemEnable("mnuInterfaceOpen", false);
                _mnuItemEnable("mnuInterfaceClose", false);
                _mnuNetworkEnable(false);
                _mnuDeviceEnable(false);
            }
        }

        #endregion

        #region // handle engine events
        /// <summary>
        /// Logs each service pin message with its neuron and program IDs. The log call marshals
        /// itself, since this event may arrive off the UI thread.
        /// </summary>
        private void networkInterface_ServicePinReceived(object sender, ServicePinEventArgs args){
            int logLevel = LOG_LEVEL_INFORMATION;
            string logStr = string.Format(STR_SERVICE_PIN_RECEIVED_FRM2, args.neuronID, args.programID);
            _uiAddLoggedEvent( logLevel, logStr);
        }

        /// <summary>
        /// Progress callback for engine operations. It always returns 0 and passes the update on to
        /// _unsafeProgressUpdate on the UI thread.
        /// </summary>
        private int _progress_update(Object sender, LongOperationProgressEventArgs progressDetails){ 
            if(this.InvokeRequired) // call recursively in the correct thread
                _uiInvoker.addRequest(this, "_unsafeProgressUpdate", sender, progressDetails);
            else
                _unsafeProgressUpdate(sender, progressDetails);
            return 0;
        }
        
        // this method must be called only from the proper thread
        public void _unsafeProgressUpdate(Object sender, LongOperationProgressEventArgs  oProgrDetails){ 

            // When actionInfo equals 2 the dialog's last line is replaced with "description
            // (percent%)", so a progress of 40 with the description "Writing" shows "Writing
            // (40%)". Any other value appends the description as a new line. The progress bar is
            // updated whether or not the dialog is visible.
            Debug.Assert(!this.InvokeRequired, "this method has to be called from the thread owning all the UI objects");

            LongOperationProgressEventArgs progrDetails = oProgrDetails; 

            if(_waitDlg.Visible){
                if(oProgrDetails.actionInfo == 2){
                    string progressStr = string.Format("{1} ({0}%)",progrDetails.progress, progrDetails.actionDescr);
                    _waitDlg.changeLastLineDescription(progressStr);
                }else
                    _waitDlg.addActivityDescription(progrDetails.actionDescr);
            }
            ProgressValue = progrDetails.progress;
        }

        /// <summary>
        /// Writes to the event log and, while the wait dialog is open, also to the dialog, so the
        /// user sees the message without closing it.
        /// </summary>
        private void _uiAddLoggedEvent(int logLevel, string logStr){
            if(this.InvokeRequired) // call recursively in the correct thread
                _uiInvoker.addRequest(this, "_uiAddLoggedEvent", logLevel, logStr);
            else{
                eventsLogged.addEvent(logLevel, logStr);
                if(_waitDlg.Visible)
                    _waitDlg.addActivityDescription(logStr);
            }
        }

        /// <summary>
        /// Sets the ESC hint only when the dialog is being shown, reading EnableAbort at that
        /// moment. Showing an already visible dialog or hiding a hidden one does nothing.
        /// </summary>
        private void _showHideVeryLongWaiting(bool bVisible){
            if(this.InvokeRequired)// call recursively in the correct thread
                _uiInvoker.addRequest(this, "_showHideVeryLongWaiting", bVisible);  
            else{
                if(bVisible && !_waitDlg.Visible){
                    if(EnableAbort)
                        _waitDlg.message = "Press ESC to Abort.";
                    else
                        _waitDlg.message = "";
                    _waitDlg.Show();
                }
                if(!bVisible && _waitDlg.Visible)
                    _waitDlg.Hide();
            }
        }
        
        /// <summary>
        /// Chooses the list image from the plug-in table: the active icon when a plug-in instance
        /// exists, the inactive one when only plug-in info is known, and image 0 when the device
        /// has no plug-in info at all.
        /// </summary>
        private void _unsafeUpdateDeviceIcons(ListViewItem lvi, ManagedDevice dev){
           
            if(dev.plugInInfo != null){
                PlugInInfoExtended plugInExtended = ((PlugInInfoExtended)_plugInfoToMoreInfo[dev.plugInInfo]);          
                if(dev.plugIn != null){
                    lvi.ImageIndex = plugInExtended.iconIndexPlugInActive;
                }else{
                    lvi.ImageIndex = plugInExtended.iconIndexNoPlugIn;
                }
            }else{
                lvi.ImageIndex = 0;
                lvi.StateImageIndex = 0;
            }
        }

        /// <summary>
        /// Finds the device's list item by its physical address and refreshes its icon. If the item
        /// has already been removed, nothing happens.
        /// </summary>
        private void _updateDeviceIcons(ManagedDevice dev){
            if(this.InvokeRequired) // call recursively in the correct thread
                _uiInvoker.addRequest(this, "_updateDeviceIcons", dev);
            else{
                ListViewItem lvi = _findListViewItemByNeuronID(dev.device.PhysicalAddress);
                if(lvi != null){
                    _unsafeUpdateDeviceIcons(lvi,dev);
                }
            }
        }

        /// <summary>
        /// Entry point for discovered devices, both from the network event and from
        /// _addKnownDevices. It marshals to _unsafeProcessNetworkDeviceFound when called off the UI
        /// thread.
        /// </summary>
        private void networkInterface_NetworkDeviceFound(object sender, INetworkDevice device){
            if(this.InvokeRequired) // call recursively in the correct thread
                _uiInvoker.addRequest(this, "_unsafeProcessNetworkDeviceFound", sender, device);
            else{
                _unsafeProcessNetworkDeviceFound(sender, device);
            }
        }

        /// <summary>
        /// Logs the discovery and adds a list item captioned with the device's physical address.
        /// The icon is chosen from whatever the engine already knows about the device's plug-in.
        /// </summary>
        private void _unsafeProcessNetworkDeviceFound(object sender, object devAsObject){
            Debug.Assert(!this.InvokeRequired, "this method has to be called from the thread owning all the UI objects");

            INetworkDevice dev = (INetworkDevice)devAsObject;

            eventsLogged.addEvent(LOG_LEVEL_INFORMATION, string.Format(STR_DEVICE_ADDED_TO_DISCOVERED_FRM1, dev.PhysicalAddress));

            string devIdent = dev.PhysicalAddress;
            
            //create a new list view item with dev Id and the device
            ListViewItem devIdentLVI = new ListViewItem(devIdent,0);
            // The Tag is the only link from a list item back to its device; removal, detail lookup
            // and the neuron-ID search all read it.
            devIdentLVI.Tag = dev;

            //add the device to the list
            ManagedDevice mDev =  Engine.hasPlugInByPID(dev); // we could have a plugInInfo without a plugIn instance
            // The icon is set before the item is added to the list.
            _unsafeUpdateDeviceIcons(devIdentLVI,mDev);

            devicesLV.Items.Add(devIdentLVI);
        }

        /// <summary>
        /// Lists the devices the interface already knows about when it opens. A null array adds
        /// nothing; each device goes through the same path as a live discovery, with a null sender.
        /// </summary>
        private void _addKnownDevices(){
            INetworkDevice[] knownDevices = this.Engine.networkInterface.DevicesDiscovered;
            if(knownDevices != null){
                foreach(INetworkDevice device in knownDevices){
                    networkInterface_NetworkDeviceFound(null, device);
                }
            }
        }
        #endregion

        #region // misc UI handling

        /// <summary>
        /// Attaches the log control and the details list to their docking containers by container
        /// name when dnbManager loads them. Other containers are left unchanged.
        /// </summary>
        private void dnbManager_ContainerLoadControl(System.Object sender, System.EventArgs e)
        {
            if( sender is DevComponents.DotNetBar.DockContainerItem){
                DevComponents.DotNetBar.DockContainerItem cItem = (DevComponents.DotNetBar.DockContainerItem)sender;
                switch(cItem.Name){
                    case "dwLog":
                        cItem.Control = eventsLogged;
                        break;
                    case "dwDetails":
                        cItem.Control = this.detailsViewLV;
                        break;
                }
            }
        }

        /// <summary>
        /// Sets the text of the sbInfo status bar item; an empty string clears it.
        /// </summary>
        private void _setStatusBarMessage(string message){
            DevComponents.DotNetBar.BaseItem l = dnbManager.GetItem("sbInfo");
            l.Text = message;
        }

        #region // menu enable common subroutines
        /// <summary>
        /// Looks up the dnbManager item by name and sets its Enabled flag. An unknown name yields
        /// no item, so the call fails.
        /// </summary>
        private void _mnuItemEnable(string dnbItemName, bool bEnable){
            dnbManager.GetItem(dnbItemName).Enabled = bEnable;
        }
        
        /// <summary>
        /// Network commands (the menu itself, scan and service pin) are enabled or disabled
        /// together.
        /// </summary>
        private void _mnuNetworkEnable(bool bEnable){
            _mnuItemEnable("mnuNetwork", bEnable);
            _mnuItemEnable("mnuNetworkFindScan", bEnable);
            _mnuItemEnable("mnuNetworkFindPin", bEnable);
        }

        /// <summary>
        /// The plug-in command is enabled only when at most one device is selected, so with several
        /// selected it stays disabled even when bEnable is true.
        /// </summary>
        private void _mnuDeviceEnable(bool bEnable){
            _mnuItemEnable("cmDev", bEnable);
            if(nDeviceSelected <= 1)
                _mnuItemEnable("cmDevPlugIn", bEnable);
            else
                _mnuItemEnable("cmDevPlugIn", false);
        }

        private void _mnuItemSetCheckStatus(string dnbItemName, bool bEnable){
            ((DevComponents.DotNetBar.ButtonItem)dnbManager.GetItem(dnbItemName)).Checked = bEnable;
        }

        private bool _mnuItemGetCheckStatus(string dnbItemName){
            return ((DevComponents.DotNetBar.ButtonItem)dnbManager.GetItem(dnbItemName)).Checked;
        }

        #endregion

        /// <summary>
        /// When disconnected, msg is ignored: the fixed "Not connected" text is shown with image 1.
        /// When connected, msg is shown with image 0.
        /// </summary>
        private void _setConnectionStatus(string msg, bool bConnected){
            DevComponents.DotNetBar.LabelItem connectionStatusStripLabel = ((DevComponents.DotNetBar.LabelItem)dnbManager.GetItem("sbStatusNI"));
            
            if(bConnected){
                connectionStatusStripLabel.Text = msg;
                connectionStatusStripLabel.ImageIndex = 0;
            }else{
                connectionStatusStripLabel.Text = STR_INTERFACE_DISCONNECTED;
                connectionStatusStripLabel.ImageIndex = 1;
            }
        }
		#endregion
        #region // close application
        /// <summary>
        /// Asks the user to confirm exit. When Engine.canShutdown is false, the stronger
        /// busy-plug-in warning is used; otherwise a plain prompt is shown. Returns false only when
        /// the user answers No.
        /// </summary>
        private bool _closeApplication(){

            bool bMemModified = Engine.canShutdown;
            DialogResult dr;

            if(!bMemModified){// if some buffer modified advice the operator
                dr = MessageBox.Show(STR_BUSY_PLUG_INS_EXIST, STR_CONFIRM_EXIT, MessageBoxButtons.YesNo);
            }else{
                dr = MessageBox.Show(STR_ARE_YOU_SURE_TO_EXIT, STR_CONFIRM_EXIT, MessageBoxButtons.YesNo);
            }
            if(dr == DialogResult.No) // if they abort close
                return false;

            return true;
        }
        
        /// <summary>
        /// Cancels the close when the user declines. Otherwise it stops the UI timer, so no
        /// marshalled actions run while the form is being torn down.
        /// </summary>
        private void CommGalvoZoExpressMainForm_Closing(object sender, System.ComponentModel.CancelEventArgs e) {
            bool bCanClose = _closeApplication();
            if( bCanClose ){
                _stopTimer();
            } else { // if the user want to stay, then cancel the closure
                e.Cancel = true;
            }
        }
        #endregion
        #region // handling of plugIn events

        /// <summary>
        /// When a plug-in window closes, the device icon returns to its inactive image. Nothing
        /// happens if the device is no longer in the list or the engine no longer manages it.
        /// </summary>
        private void plugIn_Closed(object sender, System.EventArgs e)
        {
            ILonPlugIn plugIn = (ILonPlugIn)sender;
            string deviceNeuronID = plugIn.neuronID;
            ListViewItem lvi = this._findListViewItemByNeuronID(deviceNeuronID);
            ManagedDevice mDev = Engine.findManagedDeviceByNID(deviceNeuronID);

            if(lvi != null && mDev != null){
                INetworkDevice device = (INetworkDevice)lvi.Tag;
                _unsafeUpdateDeviceIcons(lvi, mDev);
            }
        }

        /// <summary>
        /// Linear search by physical address. It returns the first matching item, or null when none
        /// matches or an item's Tag is not an INetworkDevice.
        /// </summary>
        private ListViewItem _findListViewItemByNeuronID(string neuronID){
            foreach(ListViewItem item in this.devicesLV.Items){
                INetworkDevice dev = item.Tag as INetworkDevice;
                if(dev != null && dev.PhysicalAddress == neuronID)
                    return item;
            }
            return null;
        }
        #endregion
        #region // ui timer
        /// <summary>
        /// Runs every UI action that other threads have handed to _uiInvoker; this is the only
        /// place they are executed.
        /// </summary>
        private void _uiTimer_Tick(object sender, System.EventArgs e){
            _uiInvoker.executeAllQueuedAction();
        }
        #endregion
        #region // handle abort
        /// <summary>
        /// Acts only while the wait dialog is visible and abort is allowed. It asks the engine to
        /// abort its current action and, if a scan is pending, aborts the scan as well.
        /// </summary>
        private void _longOperation_abortRequested(object sender, EventArgs args){
            if(_waitDlg.Visible && EnableAbort){
                _waitDlg.message = STR_ABORTING_LONG_OPERATION;

                Engine.abortCurrentAction();
                                         
                // The scan id is cleared before AbortScan, so a second ESC press does not abort
                // the scan twice.
                if(_pendingScanRequestID != -1){
                    _pendingScanRequestID = -1;
                    ((ILonNetworkInterface)Engine.networkInterface).AbortScan();
                }
            }    
        }
        #endregion

        #region // Customize device popup menu
        /// <summary>
        /// Only the device context menu (cmDev) is adjusted on opening; the other listed popups
        /// open unchanged.
        /// </summary>
        private void dnbManager_PopupOpen(object sender, DevComponents.DotNetBar.PopupOpenEventArgs e){
            DevComponents.DotNetBar.BaseItem baseItem = sender as DevComponents.DotNetBar.BaseItem;

            if(baseItem == null)// perhaps it is needed in !design mode
                return;
            
            switch ( baseItem.Name ){
                case "cmNetwork":
                    break;
                
                case "cmNV":
                    break;
                
                case "cmDev":
                    _customizeDeviceMenu();                
                    break;

                case "cmRecorder":
                    break;
                
                case "mnuLog":
                    break;

                case "mnuSched":
                    break;
            }
        }

        /// <summary>
        /// Sets the context menu items from the current selection count: one device allows remove
        /// and plug-in, several allow only remove, and none allows neither.
        /// </summary>
        private void _customizeDeviceMenu(){
            ListView.SelectedListViewItemCollection selectedDev = devicesLV.SelectedItems;
            switch(selectedDev.Count){
                case 1:
                    _customizeSingleDeviceMenu();
                    break;
                case 0:
                    _customizeDeviceMenuDisabled();
                    break;
                default:
                    _customizeMultiDeviceMenu();
                    break;
            }
        }

        private void _customizeSingleDeviceMenu(){
            _mnuItemEnable("cmDevRemove", true);
            _mnuItemEnable("cmDevPlugIn", true);
        }
        private void _customizeMultiDeviceMenu(){
            _mnuItemEnable("cmDevRemove", true);
            _mnuItemEnable("cmDevPlugIn", false);
        }
        private void _customizeDeviceMenuDisabled(){
            _mnuItemEnable("cmDevRemove", false);
            _mnuItemEnable("cmDevPlugIn", false);
        }
        #endregion
        #region // log events from plugIn
        // if a device generates some notification from the plugIn account an Event
        private void plugIn_lonPlugInEvent(object sender, EventArgs e){
            ILonPlugIn plugIn = (ILonPlugIn)sender;
            LonPlugInEventArgs arg = (LonPlugInEventArgs)e;

            // A log level of -1 marks plug-in statuses that are not listed, which are not logged.
            // Absence and corrupted profiles are logged at high warning level; profile changes at
            // low level.
            int logLevel=-1;
            string logStr=null;

            switch(arg.action){
                case LonPlugInOperationStatus.PROFILE_CHANGING:
                    logLevel = LOG_LEVEL_WARNING_LOW;
                    logStr = string.Format(STR_PROFILE_CHANGING_FRM1, arg.senderNeuronId);
                    break;
                case LonPlugInOperationStatus.PROFILE_CHANGED:
                    logLevel=LOG_LEVEL_WARNING_LOW;
                    logStr = string.Format(STR_PROFILE_CHANGED_FRM1, arg.senderNeuronId);
                    break;
                case LonPlugInOperationStatus.DEVICE_ABSENT:
                    logLevel=LOG_LEVEL_WARNING_HIGH;
                    logStr = string.Format(STR_DEVICE_BECOME_ABSENT_FRM1, arg.senderNeuronId);
                    break;
                case LonPlugInOperationStatus.PROFILE_CORRUPTED:
                    logLevel=LOG_LEVEL_WARNING_HIGH;
                    logStr = string.Format(STR_PROFILE_CORRUPTED_FRM1, arg.senderNeuronId);
                    break;
            }
            // The log call marshals itself, so plug-in events raised on any thread are safe to log
            // here.
            if(logLevel != -1)
                _uiAddLoggedEvent(logLevel, logStr);
        }
        #endregion
        #region // update detail windows with selection

        /// <summary>
        /// Rebuilds the details pane and nDeviceSelected from the selection count, then refreshes
        /// the menus, since nDeviceSelected takes priority in _updateUICmd. Other methods call it
        /// with null arguments just to force this refresh.
        /// </summary>
        private void devicesLV_SelectionChanged(object sender, EventArgs e){
            int nSelected = devicesLV.SelectedIndices.Count;
            
            if(nSelected == 0)
                _updateDetailsNoDeviceSelected();
            else if(nSelected == 1)
                _updateDetailsADeviceSelected();
            else
                _updateDetailsMoreDevicesSelected(nSelected);

            _updateUICmd();
        }

        /// <summary>
        /// Shows the interface's status, the host address, the selected interface name and the
        /// network domain. The name row is skipped if the combo item cannot be found.
        /// </summary>
        private void _updateDetailsNoDeviceSelected(){
            detailsViewLV.Items.Clear();
            nDeviceSelected = 0;
            
            string intefaceStatus;
            if(bInterfaceOpened)
                intefaceStatus = STR_INTERFACE_STATUS_OPENED;
            else
                intefaceStatus = STR_INTERFACE_STATUS_CLOSED;
            
            ListViewItem lvi = new ListViewItem( new string[]{STR_DETAILS_NETWORK_INTERFACE_STATUS, intefaceStatus } );
            detailsViewLV.Items.Add(lvi);

            lvi = new ListViewItem( new string[]{STR_DETAILS_NETWORK_INTERFACE_ADDR, Engine.HostAddress} );
            detailsViewLV.Items.Add(lvi);

            string ifName;
            ComboBoxItem cb = InterfacesListCB;
            // An existing combo item with nothing selected shows "No interface selected" in the
            // name row.
            if(cb != null){
                if(cb.SelectedItem!=null)
                    ifName = cb.SelectedItem.ToString();
                else
                    ifName = STR_NO_INTERFACE_SELECTED;

                lvi = new ListViewItem( new string[]{STR_DETAILS_NETWORK_INTERFACE_NAME, ifName } );
                detailsViewLV.Items.Add(lvi);
            }
            
            lvi = new ListViewItem( new string[]{STR_DETAILS_NETWORK_DOMAIN, Engine.NetworkDomain} );
            detailsViewLV.Items.Add(lvi);
        }

        /// <summary>
        /// Makes the selected device the working device and, if it answers, replaces the details
        /// with rows read from the network. The form stays busy during the blocking reads and the
        /// finally block always restores idle.
        /// </summary>
        private void _updateDetailsADeviceSelected(){
            ListView.SelectedListViewItemCollection selItems = devicesLV.SelectedItems;
            if(selItems.Count>0){
                ListViewItem item = selItems[0];
                if(selItems.Count>1)
                    Debug.Assert(false, "You said only one! Does not matter I use the first one");
                
                nDeviceSelected = 1;

                try{
                    try{
                        INetworkDevice dev = (INetworkDevice)item.Tag;
                        uiStatus = UIStatus.BUSY_WAIT;
                        //update item with the reading of the device
                        string nid = dev.PhysicalAddress;
                        
                        // The working device must be switched first, because the engine read on
                        // the next line and the info retriever work with whatever device is
                        // current.
                        this.Engine.networkInterface.ChangeWorkingDevice(nid);
                        
                        ILonNetworkDeviceEngine lonNetwDevEng = Engine.networkInterface.workingDevice;
                        
                        if(lonNetwDevEng != null){
                            // If the device does not reply, the previous detail rows stay in the
                            // pane; the absence is shown in a message box and logged.
                            if(lonNetwDevEng.blockingIsReachable()){
                                NetworkDeviceInfoRetriever lonNetwDevInfoEng = new NetworkDeviceInfoRetriever(lonNetwDevEng);
                                lonNetwDevInfoEng.UpdateFromNetwork();
                                string[,] detailStrings = lonNetwDevInfoEng.GetPrintableDeviceInfoDetails();

                                detailsViewLV.Items.Clear();
                                for(int j=0; j<detailStrings.GetLength(0);j++){
                                    // Rows whose value is null or empty are left out, so the pane
                                    // lists only the values the device actually returned.
                                    if(detailStrings[j,1] != null && detailStrings[j,1] !=""){
                                        ListViewItem item1 = new ListViewItem(new string[]{detailStrings[j,0], detailStrings[j,1]} );
                                        detailsViewLV.Items.Add(item1);
                                    }
                                }
                            }else{
                                string msg = string.Format(STR_DEVICE_BECOME_ABSENT_FRM1, nid);
                                MessageBox.Show(msg, STR_OPERATION_FAILED, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                _uiAddLoggedEvent(LOG_LEVEL_WARNING_MEDIUM, msg);
                            }
                        }
                    }catch(Exception ex){
                        // Any communication exception is reported in a message box and logged at
                        // high warning level, and the form still returns to idle through the outer
                        // finally.
                        string msg = STR_GENERIC_DEVICE_COMM_ERROR + ex.Message;
                        MessageBox.Show(msg, STR_OPERATION_FAILED, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        _uiAddLoggedEvent(LOG_LEVEL_WARNING_HIGH, msg);
                    }
                }finally{
                    uiStatus = UIStatus.IDLE;
                }
            }
        }
        
        /// <summary>
        /// Several devices selected: the details pane is emptied.
        /// </summary>
        private void _updateDetailsMoreDevicesSelected(int nSelected){
            // 3 is just a value above 1; the readers of nDeviceSelected only test >0 and <=1.
            nDeviceSelected = 3;
            detailsViewLV.Items.Clear();

        }
        #endregion
    }
}
