/*
 * Main window of a BACnet client application, which wires an engine to a set of UI managers. The
 * constructor finds the XML database folder, sets the UI culture, shows a splash dialog, creates
 * the engine, the database connection and the type builder, and then builds a layout manager. On
 * Load, the engine is initialised from a driver assembly setting. Each UI manager is then created
 * and subscribed to engine and sibling events, a device-compatibility XML database is opened, and
 * the menus, toolbars and status bar are built. Closing asks for confirmation, aborts running
 * work, clears every view and frees engine resources.
 */
#region Using Directives

using System;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Threading;
using System.Globalization;
using System.Reflection;
using System.Security;
using System.Configuration;
using System.Security.Permissions;

using DevComponents.DotNetBar;

using JALBERIO.CommPro.UI;
using JALBERIO.CommPro.UI.Layout;
using JALBERIO.CommPro.Compatibility;
using JALBERIO.UI;
using JALBERIO.UI.Controls;

using JALBERIO.Utilities.Tracer;

using JALBERIO.FXCommProBacNet.UI.Application.Network;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.UI.Application.Session;
using JALBERIO.FXCommProBacNet.UI.Application.Profile;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails;
using JALBERIO.FXCommProBacNet.UI.Application.Connection;
using JALBERIO.FXCommProBacNet.UI.Application.Logger;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.Network;



using JALBERIO.Common.Items;

using JALBERIO.Common;

#endregion Using Directives

#nullable disable
namespace JALBERIO.FXCommProBacNet.UI.Application.Forms
{
    public class MainForm : Form
    {
        #region Private Memebers

        /// <summary>
        /// Lets AddMessageToLogger re-enter itself through Invoke when it is called from a thread
        /// other than the one that owns the form.
        /// </summary>
        private delegate void AddMessageToLoggerCallback(string sLine);

        #endregion Private Memebers

        #region Constructor

        /// <summary>
        /// The steps run in a fixed order: _dbDataPath must be set before
        /// DBConnections.CreateInstance and the later engine Init use it. If neither database
        /// location exists, a DirectoryNotFoundException leaves the constructor and no form is
        /// created. The engine is only created here; its Init call happens later, in the Load
        /// handler.
        /// </summary>
        public MainForm()
        {
            InitializeComponent();

            // RICHIAMO A QUESTO METODO PERCHE' E' IN GRADO DI DETERMINARE
            // IL TIPO DI DATABASE XML DA UTILIZZARE (CONFIG O DIRECTORY SPECIALE)
            this._detectXMLDBPath();

            // Any failure while reading the configured culture falls back to "en-US". The try
            // covers only getting the name, not the CultureInfo construction below.
            try
            {
                this._cultureInfo = Utilities.GetCultureInfo();
            }
            catch
            {
                this._cultureInfo = "en-US";
            }

            // The UI culture is set before the resources manager and the splash dialog read any
            // localized text, so those strings come out in the chosen language.
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(this._cultureInfo);
            this._resourcesManager = BACnetResourcesManager.Instance();

            SplashDialog splashDlg = new SplashDialog(this._cultureInfo);
            string[] sAssemblyVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString().Split('.');
            splashDlg.ToolVersion = _resourcesManager.GetTextFromKey(eLocalization.KEY_VERSION) + sAssemblyVersion[0] + "." + sAssemblyVersion[1] + "." + sAssemblyVersion[2];
            splashDlg.Copyright = _resourcesManager.GetTextFromKey(eLocalization.KEY_JALBERIO_COPYRIGHT);
            splashDlg.Rights = _resourcesManager.GetTextFromKey(eLocalization.KEY_RIGHTS_RESERVED);
            splashDlg.ToolImage = Properties.Resources.Splash;
            splashDlg.OpacityTimeout = 10;
            splashDlg.SplashTimeout = 4000;
            // ShowDialog blocks the constructor until the splash dialog closes, so the engine is
            // created only after that.
            splashDlg.ShowDialog();

            //Carico la DLL del driver e ci creo un'istanza
            EngineMaker engineMaker = new EngineMaker();
            // Every manager created later receives this instance, and closing calls FreeResource
            // on it.
            this._engineManager = engineMaker.MakeEngine();

            //Creo la connessione con il DB
            DBConnections.CreateInstance(this._dbDataPath);

            //Creo il type builder
            JALBERIO.Common.Types.TypeBuilder.CreateInstance();

            // This is assigned after InitializeComponent, so it replaces the 1024x768 minimum set
            // there.
            this.MinimumSize = new System.Drawing.Size(300, 300);
            this.Load += new EventHandler(_mainForm_Load);
            this.FormClosing += new FormClosingEventHandler(this._mainForm_FormClosing);
            this.Shown += new EventHandler(this._mainForm_Shown);
            // Created in the constructor because the network, profile, watch, object-details and
            // session managers, built on Load, all take it as an argument.
            this._layoutManager = new LayoutManager(this, this._resourcesManager, eWindowsStyle.PanelStyle);
        }
        /// <summary>
        /// Returns the culture name chosen in the constructor, for example "en-US" after the
        /// fallback.
        /// </summary>
        public string CultureInfo()
        {
            return this._cultureInfo;

        }
        #endregion Constructor

        /// <summary>
        /// Can be called from any thread. Off the UI thread, it re-calls itself through the
        /// synchronous Invoke, so AddLineToLogger always runs on the form's thread. While _uiLogger
        /// is null (before _initManagers creates it, or when engine Init returned false), the
        /// message is dropped without notice.
        /// </summary>
        public void AddMessageToLogger(string Message)
        {
            if (this._uiLogger != null)
            {
                if (this.InvokeRequired)
                {
                    AddMessageToLoggerCallback d =
                                        new AddMessageToLoggerCallback(AddMessageToLogger);
                    this.Invoke(d, new object[] { Message });
                }
                else
                {
                    this._uiLogger.AddLineToLogger(Message);
                }
            }
        }

        /// <summary>
        /// The compatibility step needs _engineManager.ServicesManager after the engine has been
        /// initialised. _InitUI needs the managers created by _initManagers, so these three calls
        /// cannot be reordered.
        /// </summary>
        private void _mainForm_Load(object sender, EventArgs e)
        {
            //Prima tutti i manager di UI
            this._initManagers();

            this._initCompatibilityManager();

            //Poi inizializzo la UI
            this._InitUI();
        }

        /// <summary>
        /// bOfflineMode is always false here, so connection item 0 is enabled, connection item 1 is
        /// disabled and network item 0 is disabled. Shown fires after Load, so these calls override
        /// the defaults from _setUI_DefaultValue for the same items.
        /// </summary>
        private void _mainForm_Shown(object sender, EventArgs e)
        {
            bool bOfflineMode = false;

            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_CONNECTION, 0, !bOfflineMode);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_CONNECTION, 1, bOfflineMode);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_NETWORK, 0, bOfflineMode);
        }

        /// <summary>
        /// The close can be cancelled in two ways: an open P2P plugin cancels it with a warning and
        /// no question, and a No answer to the exit prompt cancels it too.
        /// </summary>
        private void _mainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (this._uiNetworkManager != null && this._uiNetworkManager.IsP2PPluginOpen)
            {
                BACnetResourcesManager resManager = BACnetResourcesManager.Instance();
                MessageBox.Show(resManager.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), 
                                resManager.GetTextFromKey(eLocalization.KEY_WARNING),
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
                
                // Returning right after cancelling skips the exit prompt and the teardown, so
                // nothing is released while the plugin is open.
                e.Cancel = true;
                return;
            }
            System.Windows.Forms.DialogResult exitResult;
            exitResult = MessageBox.Show(_resourcesManager.GetTextFromKey(eLocalization.KEY_REQUEST_EXIT), _resourcesManager.GetTextFromKey(eLocalization.KEY_EXIT_CAPTION), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            if (exitResult == System.Windows.Forms.DialogResult.Yes)
            {
                // Running requests are aborted and the views are cleared before FreeResource,
                // while the engine and its controller list are still usable.
                this._closeConnectionCallBack();

                LogTracer.WriteMessage("mainForm_FormClosing");
                this._engineManager.FreeResource();

                // _statusBar is null when _InitUI never built the bars, for example after a failed
                // engine Init.
                if (this._statusBar != null)
                {
                    this._statusBar.FreeResources();
                }
            }
            else
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Initialises the engine, creates the UI managers and connects their events. When Init
        /// returns false, nothing is created, every manager field stays null, and _InitUI later
        /// sees IsInizialize() as false and closes the form.
        /// </summary>
        private void _initManagers()
        {
            //Inizializzo il Driver
            bool pResult = false;
            try
            {
                string version = Properties.Settings.Default.DRIVER_ASSEMBLY;
                // The driver assembly name comes from the application settings and is passed to
                // Init together with the database folder found in the constructor.
                pResult = this._engineManager.Init(version, _dbDataPath);

                if (pResult == true)
                {
                    //Successivamente creo i managers della UI
                    this._uiNetworkManager = new UINetworkManager(this._layoutManager, this._engineManager, this);
                    this._uiConnectionManager = new UIConnectionManager(this._engineManager, _uiNetworkManager, this);
                    this._uiProfileManager = new UIProfileManager(this._layoutManager, this._engineManager, this._uiNetworkManager, this);
                    this._uiWatchManager = new UIWatchManager(this._layoutManager, this._engineManager, this);
                    this._uiObjDetailsManager = new UIObjectDetailsManager(this._layoutManager, this._engineManager, this);
                    this._uiLogger = new UILoggerManager();
                    this._uiSessionManager = new UISessionManager(  this._uiNetworkManager,
                                                                    this._uiObjDetailsManager,
                                                                    this._uiProfileManager,
                                                                    this._uiWatchManager,
                                                                    this,
                                                                    this._layoutManager,
                                                                    this._engineManager);

                    #region ***** Establish Interaction Among Events fired by Managers *****
                    //Tracciamento delle richieste da parte del NetworkManager
                    this._engineManager.NetworkManager.ScanCompletedEvent += new ScanCompletedHandler(this._uiObjDetailsManager.ScanCompletedHandler);

                    //Tracciamento della rimozione di un controller dalla network
                    this._engineManager.NetworkManager.RemoveControllerEvent += new RemoveControllerHandler(this._uiWatchManager.RemoveByControllerHandler);
                    // One RemoveController event reaches the watch, object-details and profile
                    // managers. The handlers run in the order they were added, so the watch
                    // manager is notified first.
                    this._engineManager.NetworkManager.RemoveControllerEvent += new RemoveControllerHandler(this._uiObjDetailsManager.RemoveControllerHandler);
                    this._engineManager.NetworkManager.RemoveControllerEvent += new RemoveControllerHandler(this._uiProfileManager.RemoveControllerHandler);

                    //Tracciamento della selezione della treeview di un controllore
                    this._engineManager.NetworkManager.SelectedControllerEvent += new SelectedControllerHandler(this._uiProfileManager.SelectedControllerHandler);

                    // Tracking of controller status
                    this._engineManager.NetworkManager.ControllerStatusEvent += new ControllerStatusHandler(this._uiProfileManager.ControllerStatusHandler);
                    // A controller status change reaches the profile, object-details and watch
                    // managers in that order.
                    this._engineManager.NetworkManager.ControllerStatusEvent += new ControllerStatusHandler(this._uiObjDetailsManager.ControllerStatusHandler);
                    this._engineManager.NetworkManager.ControllerStatusEvent += new ControllerStatusHandler(this._uiWatchManager.ControllerStatusHandler);

                    //Tracciamento degli eventi del ServiceManager
                    this._engineManager.ServicesManager.ExploreProfileEvent += new EventHandler<ExploreProfileArgs>(this._uiProfileManager.ExploreProfileHandler);
                    // Profile removal is sent to the profile manager, then to the watch and
                    // object-details managers, so each one can drop what it shows for that
                    // profile.
                    this._engineManager.ServicesManager.RemoveProfileEvent += new EventHandler<ServiceEventArgs>(this._uiProfileManager.RemoveProfileHandler);
                    this._engineManager.ServicesManager.RemoveProfileEvent += new EventHandler<ServiceEventArgs>(this._uiWatchManager.RemoveProfileEvent);
                    this._engineManager.ServicesManager.RemoveProfileEvent += new EventHandler<ServiceEventArgs>(this._uiObjDetailsManager.RemoveProfileEvent);

                    //Tracciamento degli eventi dell'ObjectManager
                    this._engineManager.ObjectManager.ExploreObjectEvent += new EventHandler<ObjectEventArgs>(this._uiObjDetailsManager.SelectedObject);

                    // A highlight raised from either the watch view or the profile view makes the
                    // network view highlight the matching controller.
                    this._uiWatchManager.HighlightObjectEvent += new EventHandler<ObjectBaseEventArgs>(this._uiNetworkManager.HighlightControllerHandler);
                    this._uiProfileManager.HighlightObjectEvent += new EventHandler<ObjectBaseEventArgs>(this._uiNetworkManager.HighlightControllerHandler);

                    this._uiNetworkManager.ControllerNameChangedEvent += new EventHandler<NetworkEventArgs>(this._uiProfileManager.ControllerNameChangedHandler);

                    // Watch and profile highlighting are linked both ways, and a double-click in
                    // the profile view is passed on to the watch manager.
                    this._uiWatchManager.HighlightObjectEvent += new EventHandler<ObjectBaseEventArgs>(this._uiProfileManager.HighlightObjectHandler);
                    this._uiProfileManager.HighlightObjectEvent += new EventHandler<ObjectBaseEventArgs>(this._uiWatchManager.HighlightObjectHandler);
                    this._uiProfileManager.DoubleClickedObjectEvent += new EventHandler<ObjectBaseEventArgs>(this._uiWatchManager.DoubleClickedObjectHandler); 

                    // These setters give managers direct references in addition to the event links
                    // above. They run before the Load handler goes on to _initCompatibilityManager
                    // and _InitUI.
                    this._uiProfileManager.SetWatchManager(this._uiWatchManager);
                    this._uiConnectionManager.UISessionManager(_uiSessionManager);

                    this._uiNetworkManager.SetSessionManager(this._uiSessionManager);

                    #endregion ***** Establish Interaction Among fired Managers' Events *****

                    // QUESTO SDEBITA ALL'INIZIALIZZAZIONE DEGL METODI INTERNI DELL'ENGINE MANAGER A CUI
                    // POI SI POTRA' ACCEDERE ATTRAVERSO I SETTER METHODS PER SETTARE PROPRIETA'
                    this._engineManager.ServicesManager.EnableApplicationDatabaseDownload = Settings.Default.ENABLE_APPLICATION_DATABASE_DOWNLOAD;
                    // Both flags are copied from the settings only after Init has succeeded,
                    // because ServicesManager is read from the initialised engine.
                    this._engineManager.ServicesManager.EnableApplicationCompatibilityCheck = Settings.Default.ENABLE_APPLICATION_COMPATIBILITY_CHECK;
                }
            }
            catch (InvalidEngineInizializationException ex)
            {
                // Only this exception type is caught here. Any other exception thrown during Init
                // or while wiring events propagates out of the Load handler.
                string message = ex.Message;

                LogTracer.WriteException("MainForm.InitUI-> ", ex);
                MessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Close();
            }
        }

        /// <summary>
        /// Creates the application compatibility manager, gives it to the services manager, and
        /// opens its XML database. Any failure is shown in a message box and closes the form.
        /// </summary>
        private void _initCompatibilityManager()
        {
            CompatibilityMaker compatibilityMaker;

            try
            {
                compatibilityMaker = new CompatibilityMaker();
                this._appCompatibilityManager = compatibilityMaker.GetAppCompatibilityManager();
                this._engineManager.ServicesManager.SetAppCompatibilityManager(this._appCompatibilityManager);

                try
                {
                    string filePathDevComp;

                    // _runningInDebugEnviroment is true only when the database folder came from
                    // the XMLDB setting, and in that case the file lies under a nested
                    // Configurations path. Both constants start with a backslash and are joined to
                    // _dbDataPath by plain concatenation.
                    if (this._runningInDebugEnviroment)
                    {
                        filePathDevComp = this._dbDataPath + MainForm.kFxDeviceCompatibilityFilePathDebugEnv;
                    }
                    else
                    {
                        filePathDevComp = this._dbDataPath + MainForm.kFxDeviceCompatibilityFilePath;
                    }

                    this._appCompatibilityManager.DatabasePath = filePathDevComp;
                    this._appCompatibilityManager.OpenDatabase();
                }
                catch (Exception ex)
                {
                    LogTracer.WriteException(string.Format("{0}._initCompatibilityManager Error: ", "MainForm"), ex);
                    // The failure is logged with its stack trace, then rethrown with the message
                    // prefixed by "MainForm: _initCompatibilityManager Failed with Error:", and
                    // the outer catch shows that message.
                    throw new Exception(string.Format("{0}: _initCompatibilityManager Failed with Error: {1}", "MainForm", ex.Message));
                }

            }
            catch (Exception ex)
            {
                // Also catches failures from CompatibilityMaker itself and from
                // SetAppCompatibilityManager, which the inner try does not cover.
                string message = ex.Message;

                LogTracer.WriteException("MainForm.InitUI-> ", ex);
                MessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Close();
            }
        }

        /// <summary>
        /// Folder name looked up under the application base directory by _detectXMLDBPath.
        /// </summary>
        internal const string XMLDataPath = @"Data";


        /// <summary>
        /// Used when the database folder came from the XMLDB setting.
        /// </summary>
        internal const string kFxDeviceCompatibilityFilePathDebugEnv = @"\Configurations\CommPro\FxDeviceCompatibility.xml";
        
        /// <summary>
        /// Used when the database folder is the Data folder next to the application.
        /// </summary>
        internal const string kFxDeviceCompatibilityFilePath = @"\FxDeviceCompatibility.xml";

        #region Private Methods
        /// <summary>
        /// Checks two places in order: first a Data folder under the application base directory,
        /// then the folder named by the XMLDB app setting. The first existing folder wins, and if
        /// neither exists the method throws.
        /// </summary>
        private void _detectXMLDBPath()
        {
            bool result = false;

            // 1 - CHECK FOR "Data" FOLDER FIXED PATH (base path for XML DB files will be AppDomain.BaseDirectory/Data/XXXX)
            string barePath = System.AppDomain.CurrentDomain.BaseDirectory;
            try
            {
                // The path built here always ends with a backslash.
                string dbPath = barePath + @"\" + MainForm.XMLDataPath + @"\";
                if (Directory.Exists(dbPath) == true)
                {
                    this._dbDataPath = dbPath;
                    result = true;
                }
            }
            catch (System.IO.DirectoryNotFoundException)
            {
                result = false;
            }

            // 2 - OTHERWISE CHECK FOR XMLDB SETTING, USED ONLY DURING DEBUG
            if (result == false)
            {
                try
                {
                    // A missing XMLDB key gives null, and Directory.Exists returns false for null,
                    // so the method then reaches the final throw.
                    string dbPath2 = ConfigurationManager.AppSettings.Get("XMLDB");
                    if (Directory.Exists(dbPath2) == true)
                    {
                        this._dbDataPath = dbPath2;
                        // This is the only place that sets the debug flag, which later selects
                        // kFxDeviceCompatibilityFilePathDebugEnv.
                        this._runningInDebugEnviroment = true;
                        result = true;
                    }
                }
                catch (System.IO.DirectoryNotFoundException)
                {
                    result = false;
                }
            }

            if (result == false)
            {
                // Raised inside the constructor, before the culture, splash and engine steps run.
                throw (new System.IO.DirectoryNotFoundException("Fx CommPro BACnet Database folder Could not be Found"));
            }
        }
        /// <summary>
        /// Builds the menu bar, toolbars and status bar, and subscribes them to engine and watch
        /// events. If the engine is not initialised, it closes the form instead.
        /// </summary>
        private void _InitUI()
        {
            if (this._engineManager.IsInizialize() == true)
            {
                this._menuHandler = new UIBarsHandler(this._layoutManager, this);
                this._menuHandler.SetUINetworkManager(this._uiNetworkManager);
                this._menuHandler.SetUISessionManager(this._uiSessionManager);
                this._menuHandler.SetUIConnectionManager(this._uiConnectionManager);
                this._menuHandler.SetUIWatchManager(_uiWatchManager);
                // All four managers are handed to the bars handler before the bars are created.
                this._menuHandler.CreateFxCommProMenuBar();
                this._menuHandler.CreateFxCommProToolBars();

                this._statusBar = new StatusBarHandler(this._layoutManager, this._uiLogger, this._engineManager, this);
                this._statusBar.SetUISessionManager(this._uiSessionManager);

                // The bars are refreshed when the connection status changes, when a controller is
                // removed, and when a scan completes. The status bar also follows connection
                // status changes.
                this._engineManager.ConnectionManager.ConnectionStatusChangeEvent += new ConnectionStatusChangeHandler(this._statusBar.ConnectionStatusEvent);
                this._engineManager.ConnectionManager.ConnectionStatusChangeEvent += new ConnectionStatusChangeHandler(this._menuHandler.UIBarsStatusChanged);
                this._engineManager.NetworkManager.RemoveControllerEvent += new RemoveControllerHandler(this._menuHandler.UIBarsStatusChanged);
                this._engineManager.NetworkManager.ScanCompletedEvent += new ScanCompletedHandler(this._menuHandler.UIBarsStatusChanged);
                this._uiWatchManager.WatchTemplateStatusEvent += new EventHandler<UIWatchManager.WatchTemplateEventArgs>(this._menuHandler.UIWatchTemplateStatusChanged);

                // The default item states are applied before the layout is shown.
                this._setUI_DefaultValue();
                this._layoutManager.Show();
                this.Text = Utilities.GetTextFromKey(eLocalization.KEY_TOOLNAME);
                // DoEvents processes pending window messages so the layout is drawn before the
                // form is brought to the front and focused.
                System.Windows.Forms.Application.DoEvents();
                this.BringToFront();
                this.Focus();

            }
            else
            {
                Close();
            }
        }
        /// <summary>
        /// Sets the starting enabled state by sub-item index. File items 0, 2 and 4 are enabled,
        /// and 1 and 3 are disabled. Connection 0 is enabled, both network items are disabled,
        /// tools 0 is enabled, tools 1 is disabled, and about 0 is enabled.
        /// </summary>
        private void _setUI_DefaultValue()
        {
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_FILE, 0, true);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_FILE, 1, false);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_FILE, 2, true);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_FILE, 3, false);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_FILE, 4, true);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_CONNECTION, 0, true);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_NETWORK, 0, false);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_NETWORK, 1, false);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_TOOLS, 0, true);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_TOOLS, 1, false);
            this._menuHandler.SetSubMenuItemStatus(eMenuBar.KEY_ABOUT, 0, true);
        }
        /// <summary>
        /// Does nothing when the engine is not initialised. Otherwise it stops the network request
        /// and the service in progress, then clears the profile, watch, network and object-detail
        /// views in that order.
        /// </summary>
        private void _closeConnectionCallBack()
        {
            if (this._engineManager.IsInizialize() == true)
            {
                //Interrompo la richiesta in atto da parte del Network Manager
                this._engineManager.NetworkManager.AbortCurrentRequest();

                //Interrompo lo scaricamento di un profilo sul CCT in atto
                this._engineManager.ServicesManager.AbortCurrentService();

                //Rimuove il profilo che eventualmente è aperto!

                if (this._uiProfileManager != null)
                {
                    this._uiProfileManager.RemoveProfile();
                }

                // The controllers are read from the engine before the network manager removes
                // them, so each controller's watch can still be removed.
                IEnumerable<IController> controllers = this._engineManager.NetworkManager.ControllerList();

                foreach (IController controller in controllers)
                {
                    if (this._uiWatchManager != null)
                    {
                        _uiWatchManager.RemoveWatch(controller);                    
                    }
                }

                if (this._uiNetworkManager != null)
                {
                    this._uiNetworkManager.RemoveAllControllers();
                }

                if (this._uiObjDetailsManager != null)
                {
                    this._uiObjDetailsManager.RemoveObject();
                }
            }
        }
        #endregion Private Methods

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is never assigned in the code shown, so in practice only base.Dispose
            // does any work.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.SuspendLayout();

            this.ClientSize = new System.Drawing.Size(1071, 739);
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(1024, 768);
            this.Name = "MainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.ResumeLayout(false);
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
        }

        private IContainer components = null;
        /// <summary>
        /// Shared resources instance also used when the constructor builds the splash dialog text.
        /// </summary>
        private BACnetResourcesManager _resourcesManager;
        private LayoutManager _layoutManager;

        /// <summary>
        /// Engine
        /// </summary>
        private IEngineManager _engineManager;

        private IAppCompatibilityManager _appCompatibilityManager;

        // Managers di interfaccia
        private UINetworkManager _uiNetworkManager;
        private UIObjectDetailsManager _uiObjDetailsManager;
        private UISessionManager _uiSessionManager;
        private UIProfileManager _uiProfileManager;
        private UIConnectionManager _uiConnectionManager;

        /// <summary>
        /// Set by _detectXMLDBPath. It is a built path ending in a backslash, or the XMLDB setting
        /// value exactly as configured.
        /// </summary>
        private string _dbDataPath = string.Empty;
        private UIBarsHandler _menuHandler;
        private UIWatchManager _uiWatchManager;

        /// <summary>
        /// Culture name returned by CultureInfo() and passed to the splash dialog.
        /// </summary>
        private string _cultureInfo;
        private StatusBarHandler _statusBar;
        /// <summary>
        /// Null until _initManagers succeeds. AddMessageToLogger and the status bar depend on it.
        /// </summary>
        private UILoggerManager _uiLogger;
        /// <summary>
        /// True only when the database folder came from the XMLDB setting.
        /// </summary>
        private bool _runningInDebugEnviroment;
        #endregion
    }
}
