/*
 * Hosts the peer-to-peer binding editor window. It builds the device and object image lists and
 * the localized captions, then hands its controls to two managers: a NetworkManager for the client
 * picture, name label and server list, and an ObjectBindingManager for the profile tree and
 * binding grid. Menu and toolbar clicks act on the shared IServicesManager's P2PManager to open,
 * save, compile, report, download or upload a P2P table, and files store one decimal byte per
 * line. Downloads and uploads run behind a modal wait form; the service manager's completion
 * event, which can arrive off the UI thread, resets the wait form and status bar and is marshalled
 * back through Invoke before the result is handled. Detail, server-profile and diagnostics child
 * forms are wired to the managers' events, and their close handlers unhook those events and null
 * the field so a later request builds a fresh form.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Threading;
using DevComponents.DotNetBar;
using System.IO;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.P2P;
using JALBERIO.FXCommProBacNet.Engine.P2P.Compiler;
using JALBERIO.CommPro.UI.Device;
using JALBERIO.BACnet.Core;
using System.Threading.Tasks;
using System.Globalization;
using JALBERIO.FXCommProBACnet.UI.P2PPlugin.Properties;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Main plugin window, built in a fixed order: InitializeComponent creates the controls, _Init
    /// fills the image lists the managers take, the managers and child forms are created, and only
    /// then does _EventRegistration subscribe their methods.
    /// </summary>
    internal class PluginForm : Form
    {
        #region Class members
        /// <summary>
        /// Handler for the failed event.
        /// </summary>
        public event FailedHandler PluginFailed;

        /// <summary>
        /// Aggregated managers.
        /// </summary>
        private IServicesManager _serviceManager;

        /// <summary>
        /// Given the client picture box, client name label and server list view in the constructor;
        /// raises the device-selection and clear-details events the child forms subscribe to.
        /// </summary>
        private NetworkManager _networkManager;
        /// <summary>
        /// Given the client profile tree and the binding grid; its BindingGrid rows are checked
        /// before a download, and it asks this form for server devices through ServerDeviceRequest.
        /// </summary>
        private ObjectBindingManager _bindingManager;

        /// <summary>
        /// Managers resources.
        /// </summary>
        private BACnetResourcesManager _resMan;

        /// <summary>
        /// Network operations.
        /// </summary>
        enum _NetworkOperation
        {
            /// <summary>
            /// Each value matches one ServiceType case in the completion handler, which passes it
            /// to _NetworkOperationCompleted for routing to the matching _Manage method.
            /// </summary>
            ReadP2PInfo = 0,
            DownloadP2PTable = 1,
            UploadP2PTable = 2,
            UploadP2PDiagnostics = 3
        }
        /// <summary>
        /// Exposed through NetworkOperationPending; the completion handler sets it to false
        /// whenever any service finishes, whatever its type.
        /// </summary>
        private bool _networkOperationPending = false;

        /// <summary>
        /// Culture info.
        /// </summary>
        string _cultureInfo = "en-US";

        /// <summary>
        /// Images lists.
        /// </summary>
        private ImageList _controllersImgList;
        /// <summary>
        /// Object icons keyed by the eBACnetObjectTypes name, for example "AI"; the same list is
        /// passed to the binding manager and to the server-profile form.
        /// </summary>
        private ImageList _objectsImgList;

        /// <summary>
        /// Internal forms.
        /// </summary>
        private FrmDetails _frmDetails;
        /// <summary>
        /// Built once in the constructor; after its close handler sets this to null, the
        /// server-profile menu builds and wires a new instance.
        /// </summary>
        private FrmSelectServerObject _frmProfile;
        /// <summary>
        /// Built in the constructor and again, if null, when a diagnostics upload succeeds; its
        /// close handler unhooks it and sets the field to null.
        /// </summary>
        private FrmDiagnostics _frmDiagnostics;
        /// <summary>
        /// Modal progress form for the current download or upload; created in _DownloadP2PTable or
        /// _UploadP2PTable, then closed and set to null by the completion handler.
        /// </summary>
        private FrmWait _frmWait;
        #endregion
        #region Constructors/Destructors
        public PluginForm(IServicesManager serviceManager)
        {
            // Initialize component.
            this.InitializeComponent();

            // Initialize current UI culture.
            this._cultureInfo = "en-US";
            // The UI culture is fixed to en-US on this thread before _Init reads the localized
            // captions, so any lookup that depends on the thread's UI culture sees en-US whatever
            // the system setting is.
            Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(_cultureInfo);

            // Initialize managers and controls.
            _Init();

            // Aggregation managers.
            _serviceManager = serviceManager;
            // Both managers take image lists built in _Init, so _Init must run before this line;
            // each manager receives the listed controls of this form as the views it fills.
            _networkManager = new NetworkManager(this, new System.Windows.Forms.Control[] { pbClient, lblClientName, lvServers }, serviceManager, _controllersImgList);
            _bindingManager = new ObjectBindingManager(new System.Windows.Forms.Control[] { tvClientProfile, dgvObjectBindings }, serviceManager, _objectsImgList);

            // Create forms.
            _frmDetails = new FrmDetails();
            // Child forms are built before _EventRegistration because it subscribes their methods;
            // the profile form shares the object image list with the binding manager.
            _frmProfile = new FrmSelectServerObject(_objectsImgList);
            _frmDiagnostics = new FrmDiagnostics(serviceManager.P2PManager);

            // Handlers registration.
            _EventRegistration();
        }

        /// <summary>
        /// Initialize method.
        /// </summary>
        private void _Init()
        {
            // Resource manager.
            _resMan = BACnetResourcesManager.Instance();
            
            // Image lists.
            string devicesFamilyId;
            
            // One loader supplies every device image; the three entries below use family id 65535,
            // followed by one entry per state for each known family.
            IDevicesImagesLoader devicesImagesLoader =  new DevicesImagesLoader();
            
            // Connectors.
            _controllersImgList = new ImageList();
            // Connector OK.
            _controllersImgList.Images.Add((65535).ToString() + eDevicesStates.eRunning.ToString(), devicesImagesLoader.GetDeviceImage(65535, eDevicesStates.eRunning));
            // Connector KO.
            _controllersImgList.Images.Add((65535).ToString() + eDevicesStates.eOffLine.ToString(), devicesImagesLoader.GetDeviceImage(65535, eDevicesStates.eOffLine));
            // Devices unknown.
            _controllersImgList.Images.Add((65535).ToString() + eDevicesStates.eNone.ToString(), devicesImagesLoader.GetDeviceImage(65535, eDevicesStates.eNone));

            // Devices ok.
            foreach (ushort id in DevicesInfoManager.GetFamilyIds())
            {
                // Image keys are the family id followed by the state name, so family 12 in
                // eOffLine gives "12eOffLine". Any lookup must build its key the
                // same way.
                devicesFamilyId = id.ToString();
                _controllersImgList.Images.Add(devicesFamilyId + eDevicesStates.eRunning.ToString(), devicesImagesLoader.GetDeviceImage(id, eDevicesStates.eRunning));
                _controllersImgList.Images.Add(devicesFamilyId + eDevicesStates.eOffLine.ToString(), devicesImagesLoader.GetDeviceImage(id, eDevicesStates.eOffLine));
                _controllersImgList.Images.Add(devicesFamilyId + eDevicesStates.eNone.ToString(), devicesImagesLoader.GetDeviceImage(id, eDevicesStates.eNone));
            }

            // Objects.
            _objectsImgList = new ImageList();

            // Device.
            _objectsImgList.Images.Add (eBACnetObjectTypes.Device.ToString(),
                Properties.Resources.Device);
            
            // Analog input.
            _objectsImgList.Images.Add(eBACnetObjectTypes.AI.ToString(), 
                Properties.Resources.AI);
          
            // Analog output.
            _objectsImgList.Images.Add(eBACnetObjectTypes.AO.ToString(),
                Properties.Resources.AO);
           
            // Analog value.
            _objectsImgList.Images.Add(eBACnetObjectTypes.AV.ToString(),
                Properties.Resources.AV);
           
            // Binary input.
            _objectsImgList.Images.Add(eBACnetObjectTypes.BI.ToString(),
                Properties.Resources.BI);
         
            // Binary output.
            _objectsImgList.Images.Add(eBACnetObjectTypes.BO.ToString(),
                Properties.Resources.BO);
          
            // Binary value.
            _objectsImgList.Images.Add(eBACnetObjectTypes.BV.ToString(),
                Properties.Resources.BV);
          
            // Multi-state value.
            _objectsImgList.Images.Add(eBACnetObjectTypes.MSV.ToString(), 
                Properties.Resources.MSV);

            // Standard texts.
            this.Text = _resMan.GetTextFromKey(eLocalization.KEY_FORMPLUGIN_TITLE);
            
            // Captions are looked up by key, so changing a menu's label means changing the
            // resource entry, not this code.
            menuFile.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_FILE);
            menuItemOpen.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_OPEN);
            menuItemSave.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_SAVE);
            menuItemReport.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_SAVE_REPORT);
            menuItemClose.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_CLOSE);
            menuNetwork.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_NETWORK);
            menuItemAddDevice.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_ADD_DEVICES);
            menuItemDownload.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_DOWNLOAD);
            menuItemUpload.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_UPLOAD);
            menuItemDiagnostics.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_UPLOAD_DIAGNOSTICS);
            menuTools.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_TOOLS);
            menuItemServerProfile.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_SERVER_PROFILE);
            menuItemDetails.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_DETAILS);
            menuItemSettings.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_SETTINGS);
            menuAbout.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ABOUT);
            menuItemAboutPlugin.Text = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_ABOUT_PLUGIN);

            // Tooltips reuse the menu items' keys, so each toolbar button reads the same as the
            // menu entry whose click handler it shares.
            toolBarBtnOpen.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_OPEN);
            toolBarBtnSave.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_SAVE);
            toolBarBtnAddDevice.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_ADD_DEVICES);
            toolBarBtnDownload.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_DOWNLOAD);
            toolBarBtnUpload.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_UPLOAD);
            toolBarBtnUploadDiagnostics.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_UPLOAD_DIAGNOSTICS);
            toolBarBtnServerProfile.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_SERVER_PROFILE);
            toolBarBtnDetails.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_DETAILS);
            toolBarBtnSettings.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_SETTINGS);
            toolBarBtnAbout.Tooltip = _resMan.GetTextFromKey(eLocalization.KEY_MENU_ITEM_ABOUT_PLUGIN);

            statusBarLblHeader.Text = _resMan.GetTextFromKey(eLocalization.KEY_STATUS_BAR_STATUS_HEADER);
            // The status label starts as Ready; download and upload clicks change it, and the
            // completion handler sets it back.
            statusBarLblStatus.Text = _resMan.GetTextFromKey(eLocalization.KEY_READY);

            gbClient.Text = _resMan.GetTextFromKey(eLocalization.KEY_GROUP_NETWORK_CLIENT);
            gbServers.Text = _resMan.GetTextFromKey(eLocalization.KEY_GROUP_NETWORK_SERVERS);
            lblClientNameHeader.Text = _resMan.GetTextFromKey(eLocalization.KEY_HEADER_NETWORK_NAME);

            gbObjectBindings.Text = _resMan.GetTextFromKey(eLocalization.KEY_GROUP_OBJ_BINDINGS);
            gbClientProfile.Text = _resMan.GetTextFromKey(eLocalization.KEY_GROUP_OBJ_BINDING_CLIENT_PROFILE);
        }

        /// <summary>
        /// For .NET Remoting leases, returning null gives this object an unlimited lifetime; the
        /// managers' and details form's own InitializeLifetimeService calls are made first and
        /// their return values are discarded.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            this._networkManager.InitializeLifetimeService();
            this._bindingManager.InitializeLifetimeService();
            this._frmDetails.InitializeLifetimeService();

            return null;
        }

        /// <summary>
        /// Destructor.
        /// </summary>
        ~PluginForm()
        {
            // Removes the completion handler added in _EventRegistration; a new delegate with the
            // same target and method compares equal, so -= removes the existing subscription.
            _serviceManager.ServiceCompletedEvent -= new EventHandler<ServiceEventArgs>(_serviceManager_ServiceCompletedEvent);
        }
        #endregion
        #region Public methods
        /// <summary>
        /// This method frees the binding resources.
        /// </summary>
        public void FreeResources()
        {
            // Free resources.
            _bindingManager.Detach();
        }

        /// <summary>
        /// Getters/Setters.
        /// </summary>
        public bool NetworkOperationPending
        {
            get
            {
                return _networkOperationPending;
            }
        }
        #endregion
        #region Private methods
        /// <summary>
        /// Handler for the open click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemOpen_Click(object sender, EventArgs e)
        {
            // Variables.
            byte[] byteArray;
            // Starts true so a cancelled dialog skips the error box and still reaches the view
            // refresh at the end.
            bool decompiled = true;

            // Show dialog.
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.Filter = "P2P File|*.p2p";
            // The file is parsed before the current P2P state is freed, so a file that fails to
            // parse throws out of this handler before P2PFreeResources runs.
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                // Load byte array.
                byteArray = _LoadByteArray(dialog.FileName);

                // Free P2P resources.
                _serviceManager.P2PFreeResources();

                // Decompile.
                decompiled = _serviceManager.P2PManager.Decompile(byteArray);
            }

            if (!decompiled)
            {
                BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

                string msg = resMan.GetTextFromKey(eLocalization.KEY_TABLE_LOAD_ERROR);
                string title = resMan.GetTextFromKey(eLocalization.KEY_ERROR);

                MessageBox.Show(msg, title, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return;
            }

            // Prepare network.
            _networkManager.Reinitialize();

            // Prepare bindings.
            _bindingManager.Reinitialize();
        }

        /// <summary>
        /// Handler for the save click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemSave_Click(object sender, EventArgs e)
        {
            // Variables.
            byte[] byteArray;

            // Compile.
            byteArray =  _serviceManager.P2PManager.Compile();

            // Show dialog.
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.Filter = "P2P File|*.p2p";
            dialog.RestoreDirectory  = true;
            // The table was compiled before the dialog opened, so compilation happens even if the
            // user cancels; the bytes are written in the one-decimal-per-line format that
            // _LoadByteArray reads back.
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                _SaveByteArray(dialog.FileName, byteArray);
            }
        }

        /// <summary>
        /// Handler for the save report click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemReport_Click(object sender, EventArgs e)
        {
            SaveFileDialog dialog = new SaveFileDialog();
            // The report is semicolon-separated text built by _SaveReport; RestoreDirectory puts
            // the working directory back after the dialog closes.
            dialog.Filter = "CSV File|*.csv";
            dialog.RestoreDirectory = true;
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                _SaveReport(dialog.FileName);
            }
        }

        /// <summary>
        /// Handler for the close click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemClose_Click(object sender, EventArgs e)
        {
            BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

            // Closing needs an explicit Yes; the texts come from the shared resource manager like
            // every other message in this form.
            string msg = resMan.GetTextFromKey(eLocalization.KEY_ARE_YOU_SURE);
            string title = resMan.GetTextFromKey(eLocalization.KEY_ARE_YOU_SURE_TITLE);

            // Show dialog.
            if (MessageBox.Show(msg, title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                this.Close();
            }
        }

        /// <summary>
        /// Handler for the add device click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemAddDevice_Click(object sender, EventArgs e)
        {
            // Adding devices is delegated to the network manager, which owns the server list this
            // form shows.
            _networkManager.LaunchNetworkForm();
        }

        /// <summary>
        /// Handler for the download click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemDownload_Click(object sender, EventArgs e)
        {
            // Validity is ANDed across every check, so one bad grid row or one invalid model
            // binding blocks the whole download.
            bool isValid = true;

            // Check if all graphical binding is valid.
            foreach (DataGridViewRow item in _bindingManager.BindingGrid.Rows)
            {
                // Rows of any type other than ObjectBindingRow fail the cast and are not checked.
                ObjectBindingRow row = item as ObjectBindingRow;
                if (row != null)
                {
                    // A grid row counts as good only if it reports valid and already has a binding
                    // object attached.
                    isValid &= row.IsValid && (row.Binding != null);
                }
            }

            // Check if all binding are valid.
            if (isValid)
            {
                // The P2PManager's binding list is checked only when every grid row passed, so an
                // invalid grid row alone is enough to stop the download.
                foreach (IP2PBinding binding in _serviceManager.P2PManager.Bindings)
                {
                    isValid &= binding.IsValid;
                }
            }

            // On success the table is compiled from the current bindings and the status icon turns
            // red; the completion handler turns it green again.
            if (isValid)
            {
                // Compile.
                byte[] byteArray = _serviceManager.P2PManager.Compile();

                // Change status bar.
                statusBarLblStatus.Text = _resMan.GetTextFromKey(eLocalization.KEY_DOWLOADING);
                statusBarIcon.Icon = Properties.Resources.Ball_Red;

                // Download P2P.
                _DownloadP2PTable(byteArray);
            }
            else
            {
                // Any invalid binding shows one error box and nothing is compiled or sent.
                BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

                string msg = resMan.GetTextFromKey(eLocalization.KEY_INVALID_BINDINGS);
                string title = resMan.GetTextFromKey(eLocalization.KEY_ERROR);

                MessageBox.Show(msg, title, MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
        }

        /// <summary>
        /// Handler for the upload click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemUpload_Click(object sender, EventArgs e)
        {
            // Change status bar.
            statusBarLblStatus.Text = _resMan.GetTextFromKey(eLocalization.KEY_UPLOADING);
            // Status changes before the upload starts; P2PFreeResources then clears the current
            // P2P state so the uploaded table replaces it.
            statusBarIcon.Icon = Properties.Resources.Ball_Red;

            // Clear P2P.
            _serviceManager.P2PFreeResources();

            // Upload P2P.
            _UploadP2PTable(false);
        }

        /// <summary>
        /// Handler for the upload p2p diagnostics click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemDiagnostics_Click(object sender, EventArgs e)
        {
            // Change status bar.
            statusBarLblStatus.Text = _resMan.GetTextFromKey(eLocalization.KEY_UPLOADING);
            // Same path as a table upload except that true is passed to _UploadP2PTable, which
            // hands the flag to P2PUploadTable.
            statusBarIcon.Icon = Properties.Resources.Ball_Red;

            // Clear P2P.
            _serviceManager.P2PFreeResources();

            // Upload P2P.
            _UploadP2PTable(true);
        }

        /// <summary>
        /// Handler for the device profile click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemServerProfile_Click(object sender, EventArgs e)
        {
            // The constructor creates this form, so the first click just shows it; a null field
            // means the previous instance was closed and unhooked.
            if (_frmProfile != null)
            {
                _frmProfile.Show();
            }
            else
            {
                // A closed modeless form is disposed, so a new one is built and hooked to the
                // network manager and details form before being shown.
                _frmProfile = new FrmSelectServerObject(_objectsImgList);
            
                // Registration of IProfileForm events.
                this._networkManager.SelectedServerDevice += new SelectedDeviceHandler(_frmProfile.SetDeviceInfo);
                this._frmProfile.SelectedObject += new SelectedObjectHandler(_frmDetails.SetObjectInfo);
                this._frmProfile.ClearDetails += new ClearDetailsHandler(_frmDetails.ClearDetails);
                _networkManager.ClearDetails += new ClearDetailsHandler(_frmDetails.ClearDetails);
                _frmDetails.FormClosed += new FormClosedEventHandler(_frmDetails_FormClosed);
                _frmProfile.FormClosed += new FormClosedEventHandler(_frmProfile_FormClosed);
                
                _frmProfile.Show();
            }
        }

        /// <summary>
        /// Handler for the details click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemDetails_Click(object sender, EventArgs e)
        {
            // Same pattern as the profile form: reuse the live instance, or build and wire a new
            // one after the previous one was closed.
            if (_frmDetails != null)
            {
                _frmDetails.Show();
            }
            else
            {
                // The new details form is hooked to both managers' selection and clear events so
                // it follows selections in the network and binding views.
                _frmDetails = new FrmDetails();

                // Registration of IDetailsForm events.
                this._networkManager.SelectedClientDevice += new SelectedDeviceHandler(_frmDetails.SetDeviceInfo);
                this._networkManager.SelectedServerDevice += new SelectedDeviceHandler(_frmDetails.SetDeviceInfo);
                this._networkManager.ClearDetails += new ClearDetailsHandler(_frmDetails.ClearDetails);
                this._bindingManager.SelectedObject += new SelectedObjectHandler(_frmDetails.SetObjectInfo);
                this._bindingManager.ClearDetails += new ClearDetailsHandler(_frmDetails.ClearDetails);

                _frmDetails.FormClosed += new FormClosedEventHandler(_frmDetails_FormClosed);
                
                 _frmDetails.Show();
            }
        }

        /// <summary>
        /// Handler for the toolbar click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemSettings_Click(object sender, EventArgs e)
        {
            // Show settings.
            FrmSettings form = new FrmSettings(_serviceManager.P2PManager.P2PTableLoopTime);
            // The settings dialog starts from the current loop time, and the new value is applied
            // only when the dialog returns OK.
            if (form.ShowDialog() == DialogResult.OK)
            {
                _serviceManager.P2PManager.SetLoopTime(form.LoopTime);
            }
        }

        /// <summary>
        /// Handler for the about click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void menuItemAboutPlugin_Click(object sender, EventArgs e)
        {
            AboutForm form = new AboutForm();
            form.ShowDialog();
        }

        /// <summary>
        /// Handler for the server device request event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _objBindingManager_ServerDeviceRequest(object sender, AutoBindEventArgs e)
        {
            // Request server device.
            IP2PControllerInfo info = _networkManager.RetrieveServerDevice(e.AutoBindDevice);
            // If valid, set it.
            if (info != null)
            {
                // The binding manager raises ServerDeviceRequest for an auto-bind device; the
                // network manager looks it up and only a found controller is passed back, a null
                // result is ignored.
                _bindingManager.SetServerDevice(info);
            }
        }
        #endregion
        #region EventHandler methods
        /// <summary>
        /// Runs for every service the manager completes, possibly on a worker thread: status-bar
        /// updates go through _SetText and _SetIcon, and the wait form and cursor through Invoke,
        /// all before the result is routed. Closing the wait form ends the ShowDialog call in
        /// _DownloadP2PTable or _UploadP2PTable.
        /// </summary>
        private void _serviceManager_ServiceCompletedEvent(object sender, ServiceEventArgs e)
        {
            // Task completed.
            _networkOperationPending = false;

            // Set text in status bar.
            _SetIcon(statusBarIcon, Properties.Resources.Ball_Green);
            _SetText(statusBarLblStatus, _resMan.GetTextFromKey(eLocalization.KEY_READY));

            // Close wait form if opened.
            if (_frmWait != null && _frmWait.Visible)
            {
                // Invoke runs the close on the wait form's thread and waits for it; the field is
                // nulled there so the next operation starts without a stale form.
                _frmWait.Invoke(new InternalMethodInvoker(() =>
                {
                    _frmWait.Close();
                    _frmWait = null;
                }));
            }

            // Restore cursor.
            this.Invoke(new InternalMethodInvoker(() => { this.Cursor = Cursors.Arrow; }));

            // Binding add and remove completions need only the status reset above; the four
            // network operations are mapped to _NetworkOperation and handled on the UI thread, and
            // any other type does nothing more.
            switch (e.type)
            {
                case ServiceType.AddBinding:
                    break;

                case ServiceType.RemoveBinding:
                    break;

                case ServiceType.eReadP2PInfos:
                    _NetworkOperationCompleted(e, _NetworkOperation.ReadP2PInfo);
                    break;

                case ServiceType.eP2PDownload:
                    _NetworkOperationCompleted(e, _NetworkOperation.DownloadP2PTable);
                    break;

                case ServiceType.eP2PUpload:
                    _NetworkOperationCompleted(e, _NetworkOperation.UploadP2PTable);
                    break;

                case ServiceType.eP2PDiagnosticsUpload:
                    _NetworkOperationCompleted(e, _NetworkOperation.UploadP2PDiagnostics);
                    break;
            }
        }

        /// <summary>
        /// Unhooks the details form from the network and binding manager events and from its own
        /// FormClosed, then drops the reference; new delegates with the same target and method
        /// compare equal, so -= removes the original subscriptions.
        /// </summary>
        private void _frmDetails_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (_frmDetails != null)
            {
                // Free handlers.
                this._networkManager.SelectedClientDevice -= new SelectedDeviceHandler(_frmDetails.SetDeviceInfo);
                this._networkManager.SelectedServerDevice -= new SelectedDeviceHandler(_frmDetails.SetDeviceInfo);
                this._networkManager.ClearDetails -= new ClearDetailsHandler(_frmDetails.ClearDetails);
                this._bindingManager.SelectedObject -= new SelectedObjectHandler(_frmDetails.SetObjectInfo);
                this._bindingManager.ClearDetails -= new ClearDetailsHandler(_frmDetails.ClearDetails);
                this._frmDetails.FormClosed -= new FormClosedEventHandler(_frmDetails_FormClosed);
                this._frmDetails = null;
            }
        }

        /// <summary>
        /// The profile form is always detached from the network manager; its links to the details
        /// form, its own close handler and the field are cleared only while the details form
        /// exists.
        /// </summary>
        private void _frmProfile_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Free handlers.
            this._networkManager.SelectedServerDevice -= new SelectedDeviceHandler(_frmProfile.SetDeviceInfo);

            if (_frmDetails != null)
            {
                this._frmProfile.SelectedObject -= new SelectedObjectHandler(_frmDetails.SetObjectInfo);
                this._frmProfile.ClearDetails -= new ClearDetailsHandler(_frmDetails.ClearDetails);

                this._frmProfile.FormClosed -= new FormClosedEventHandler(_frmProfile_FormClosed);
                this._frmProfile = null;
            }
        }

        /// <summary>
        /// Removes the two-way highlight link between the binding manager and the diagnostics form,
        /// then drops the reference so a later diagnostics upload builds a new form.
        /// </summary>
        private void _frmDiagnostics_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (_frmDiagnostics != null)
            {
                // Free handlers.
                this._bindingManager.SelectedBinding -= new SelectedBindingHandler(_frmDiagnostics.HighlightInfo);
                
                this._frmDiagnostics.SelectedBinding -= new SelectedBindingHandler(_bindingManager.HighlightInfo);
                this._frmDiagnostics.FormClosed -= new FormClosedEventHandler(_frmDiagnostics_FormClosed);
                this._frmDiagnostics = null;
            }
        }

        /// <summary>
        /// Forwards a manager failure as this form's PluginFailed; the reason argument is not
        /// passed on, so subscribers receive null.
        /// </summary>
        private void _networkManager_PluginFailed(object sender, object reason)
        {
            if (this.PluginFailed != null)
            {
                this.PluginFailed(this, null);
            }
        }

        /// <summary>
        /// Same forwarding as the network manager's failure: the sender becomes this form and the
        /// reason is replaced by null.
        /// </summary>
        private void _objBindingManager_PluginFailed(object sender, object reason)
        {
            if (this.PluginFailed != null)
            {
                this.PluginFailed(this, null);
            }
        }

        /// <summary>
        /// Same forwarding again; raising PluginFailed is skipped when nothing is subscribed.
        /// </summary>
        private void _devBindingManager_PluginFailed(object sender, object reason)
        {
            if (this.PluginFailed != null)
            {
                this.PluginFailed(this, null);
            }
        }
        #endregion
        #region Event Registration methods
        /// <summary>
        /// Event handlers registered in this class/
        /// </summary>
        private void _EventRegistration()
        {
            // Handler for the _netManager events.
            _networkManager.SelectedClientDevice += new SelectedDeviceHandler(_frmDetails.SetDeviceInfo);
            // Server selections feed both the details form and the server-profile form, so
            // selecting a server updates both.
            _networkManager.SelectedServerDevice += new SelectedDeviceHandler(_frmDetails.SetDeviceInfo);
            _networkManager.SelectedServerDevice += new SelectedDeviceHandler(_frmProfile.SetDeviceInfo);
            _networkManager.ClearDetails += new ClearDetailsHandler(_frmDetails.ClearDetails);

            // Handler for the bindingManager events.
            _bindingManager.SelectedObject += new SelectedObjectHandler(_frmDetails.SetObjectInfo);
            // The one manager event this form handles itself rather than passing to a child form.
            _bindingManager.ServerDeviceRequest += new EventHandler<AutoBindEventArgs>(_objBindingManager_ServerDeviceRequest);
            _bindingManager.ClearDetails += new ClearDetailsHandler(_frmDetails.ClearDetails);
            // The grid and diagnostics form highlight each other: the grid's SelectedBinding goes
            // to the diagnostics form here, and the diagnostics form's goes back to the grid
            // below.
            _bindingManager.SelectedBinding += new SelectedBindingHandler(_frmDiagnostics.HighlightInfo);

            // Handler for the frmDetails events.
            _frmDetails.FormClosed += new FormClosedEventHandler(_frmDetails_FormClosed);

            // Handler for the frmProfile events.
            _frmProfile.FormClosed += new FormClosedEventHandler(_frmProfile_FormClosed);
            _frmProfile.SelectedObject += new SelectedObjectHandler(_frmDetails.SetObjectInfo);

            // Handler for the frmDiagnostics events.
            _frmDiagnostics.SelectedBinding += new SelectedBindingHandler(_bindingManager.HighlightInfo);
            // The close handler unhooks the highlight links above and nulls the field so the
            // diagnostics upload path can rebuild the form.
            _frmDiagnostics.FormClosed += new FormClosedEventHandler(_frmDiagnostics_FormClosed);

            // Handlers for the _serviceMananger's events.
            _serviceManager.ServiceCompletedEvent += new EventHandler<ServiceEventArgs>(_serviceManager_ServiceCompletedEvent);
        }
        #endregion
        #region Report Methods
        /// <summary>
        /// Writes the report as: header labels, header values, two blank lines, column labels, one
        /// blank line, then one row per binding, all separated by semicolons.
        /// </summary>
        private void _SaveReport(string filePath)
        {
            // The binding list is read once for the per-binding rows; the header row reads its
            // count again from P2PManager.
            List<IP2PBinding> bindings = _serviceManager.P2PManager.Bindings;

            try
            {
                // FileMode.Create replaces an existing report at the same path.
                using (FileStream fs = new FileStream(filePath, FileMode.Create))
                {
                    TextWriter tw = new StreamWriter(fs);

                    // Compile P2P table
                    _serviceManager.P2PManager.Compile();

                    // Description.
                    tw.WriteLine(_NewCSVHeaderDescription());

                    // Header.
                    tw.WriteLine(_NewCSVHeader());

                    // Blank lines.
                    tw.WriteLine("");
                    // The blank lines keep the table header apart from the column block; a reader
                    // of this report must skip them.
                    tw.WriteLine("");

                    // Column description.
                    tw.WriteLine(_NewCSVLineDescription());

                    // Blank line.
                    tw.WriteLine("");

                    // Foreach.
                    foreach (IP2PBinding binding in bindings)
                    {
                        // One row per binding in list order, with the eight columns that
                        // _NewCSVLineDescription names.
                        tw.WriteLine(_NewCSVLine(binding));
                    }
                    tw.Close();
                }
            }
            catch (IOException)
            {
                // Only IOException is caught; other exception types from opening or writing leave
                // this method. The message here is fixed English text, not a localized one.
                MessageBox.Show("Unable to save report", "Unable to save report", MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
        }

        /// <summary>
        /// Label row for _NewCSVHeader; the four labels must keep the same order as its values:
        /// count, version, loop time, id.
        /// </summary>
        private string _NewCSVHeaderDescription()
        {
            string header = string.Empty;

            BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

            header += resMan.GetTextFromKey(eLocalization.KEY_REPORT_HEADER_NUMBER) + ";";
            header += resMan.GetTextFromKey(eLocalization.KEY_REPORT_HEADER_VERSION) + ";";
            header += resMan.GetTextFromKey(eLocalization.KEY_REPORT_HEADER_LOOPTIME) + ";";
            header += resMan.GetTextFromKey(eLocalization.KEY_REPORT_HEADER_ID);

            return header;
        }

        /// <summary>
        /// Values row under the header labels; for example 3 bindings, version 2, loop time 500 and
        /// id 7 give "3;2;500;7".
        /// </summary>
        private string _NewCSVHeader()
        {
            string header = string.Empty;

            int numOfBindings = _serviceManager.P2PManager.Bindings.Count;
            int loopTime = _serviceManager.P2PManager.P2PTableLoopTime;
            int version = _serviceManager.P2PManager.P2PTableVersion;
            int id = _serviceManager.P2PManager.P2PTableID;

            header += numOfBindings.ToString() + ";";
            header += version.ToString() + ";";
            header += loopTime.ToString() + ";";
            header += id.ToString();

            return header;
        }

        /// <summary>
        /// Column labels for _NewCSVLine; the eight entries must stay in the order in which it adds
        /// its fields.
        /// </summary>
        private string _NewCSVLineDescription()
        {
            string CSVLineDescription = string.Empty;

            BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

            CSVLineDescription += resMan.GetTextFromKey(eLocalization.KEY_REPORT_CLIENT_NAME_MAC_ADDRESS) + ";";
            CSVLineDescription += resMan.GetTextFromKey(eLocalization.KEY_REPORT_CLIENT_OBJECT_NAME) + ";";
            CSVLineDescription += resMan.GetTextFromKey(eLocalization.KEY_REPORT_CLIENT_TYPE) + ";";
            CSVLineDescription += resMan.GetTextFromKey(eLocalization.KEY_REPORT_SERVER_DEVICE_MAC_ADDRESS) + ";";
            CSVLineDescription += resMan.GetTextFromKey(eLocalization.KEY_REPORT_SERVER_OBJECT_NAME) + ";";
            CSVLineDescription += resMan.GetTextFromKey(eLocalization.KEY_REPORT_SERVER_TYPE) + ";";
            CSVLineDescription += resMan.GetTextFromKey(eLocalization.KEY_REPORT_DIRECTION) + ";";
            CSVLineDescription += resMan.GetTextFromKey(eLocalization.KEY_REPORT_PRIORITY);

            return CSVLineDescription;
        }

        /// <summary>
        /// Each controller name is followed by its MAC address and each object name by its instance
        /// number in brackets; for example, a client controller named Ctrl with MAC 5 gives "Ctrl
        /// [5]". Type, direction and priority use their ToString text.
        /// </summary>
        private string _NewCSVLine(IP2PBinding binding)
        {
            List<string> CSVLine = new List<string>();

            // Client info.
            string str = binding.ClientObject.ParentController.Name + " [" + binding.ClientObject.ParentController.MacAddress.ToString() + "]";
            CSVLine.Add(str);

            str = binding.ClientObject.Name + " [" + binding.ClientObject.Instance.ToString() + "]";
            CSVLine.Add(str);

            CSVLine.Add(binding.ClientObject.Type.ToString());

            // Server info.
            str = binding.ServerObject.ParentController.Name + " [" + binding.ServerObject.ParentController.MacAddress.ToString() + "]";
            CSVLine.Add(str);

            str = binding.ServerObject.Name + " [" + binding.ServerObject.Instance.ToString() + "]";
            CSVLine.Add(str);

            CSVLine.Add(binding.ServerObject.Type.ToString());

            // Direction and priority.
            CSVLine.Add(binding.P2PDirection.ToString());
            CSVLine.Add(binding.Priority.ToString());

            // Join and return.
            string CSVLineJoined = string.Empty;
            // Separators go only between fields, so eight fields give seven semicolons and no
            // trailing one.
            for (int i = 0; i < CSVLine.Count; ++i)
            {
                CSVLineJoined += CSVLine[i];
                if (i < CSVLine.Count - 1) CSVLineJoined += ";";
            }
            return CSVLineJoined;
        }
        #endregion
        #region ByteArray Methods
        /// <summary>
        /// Reads a P2P file in the format _SaveByteArray writes: one decimal byte per line. The
        /// first two bytes are read as a big-endian binding count that sets the array length, and
        /// every value is copied unchanged, so the count bytes stay at positions 0 and 1.
        /// </summary>
        private byte[] _LoadByteArray(string filePath)
        {
            // Variables.
            byte[] byteArray;

            using (FileStream fs = new FileStream(filePath, FileMode.Open))
            {
                TextReader tr = new StreamReader(fs);

                // Read ID.
                byte byte1 = byte.Parse(tr.ReadLine());
                byte byte2 = byte.Parse(tr.ReadLine());

                // Get the number of bindings.
                int numOfBindings = 256 * byte1 + byte2;

                // Prepare variables.
                int arrLen = _serviceManager.P2PManager.BindingHeaderLength + _serviceManager.P2PManager.BindingEntryLength * numOfBindings;
                byteArray = new byte[arrLen];

                // Set binding ID.
                byteArray[0] = byte1;
                byteArray[1] = byte2;

                // Read binding table.
                for (int i = 2; i < arrLen; ++i)
                {
                    // byte.Parse throws on a missing line (ReadLine returns null at end of file),
                    // on non-numeric text or on a value above 255; none of these is caught here.
                    // Lines after the computed length are ignored.
                    byteArray[i] = byte.Parse(tr.ReadLine());
                }
                tr.Close();
            }

            // Return byteArray.
            return byteArray;
        }

        /// <summary>
        /// Writes each byte's decimal text on its own line, the format _LoadByteArray parses;
        /// FileMode.Create replaces any existing file.
        /// </summary>
        private void _SaveByteArray(string filePath, byte[] byteArray)
        {
            using (FileStream fs = new FileStream(filePath, FileMode.Create))
            {
                TextWriter tw = new StreamWriter(fs);
                foreach (byte b in byteArray)
                {
                    tw.WriteLine(b.ToString());
                }
                tw.Close();
            }
        }
        #endregion
        #region Utility methods
        /// <summary>
        /// Parameterless delegate used with Invoke to run short lambdas on the thread that owns a
        /// form.
        /// </summary>
        private delegate void InternalMethodInvoker();

        private delegate void CloseMeHandler();
        /// <summary>
        /// Closes the form from any thread by calling itself again through Invoke when off the UI
        /// thread; Invoke waits until the close has run.
        /// </summary>
        private void _CloseMe()
        {
            if (this.InvokeRequired == true)
            {
                CloseMeHandler closeMeCallback = new CloseMeHandler(_CloseMe);
                this.Invoke(closeMeCallback);
            }
            else
            {
                this.Close();
            }
        }

        private delegate void SetTextCallback(BaseItem item, string txt);
        /// <summary>
        /// Sets a bar item's text from any thread; off the UI thread it calls itself again through
        /// Invoke with the same arguments.
        /// </summary>
        private void _SetText(BaseItem item, string txt)
        {
            if (this.InvokeRequired == true)
            {
                SetTextCallback d = new SetTextCallback(_SetText);
                this.Invoke(d, new object[] { item, txt });
            }
            else
            {
                item.Text = txt;
            }
        }

        private delegate void SetIconCallback(ButtonItem button, System.Drawing.Icon icon);
        /// <summary>
        /// Same pattern for the status icon, used by the completion handler that may run on a
        /// worker thread.
        /// </summary>
        private void _SetIcon(ButtonItem button, System.Drawing.Icon icon)
        {
            if (this.InvokeRequired == true)
            {
                SetIconCallback d = new SetIconCallback(_SetIcon);
                this.Invoke(d, new object[] { button, icon });
            }
            else
            {
                button.Icon = icon;
            }
        }

        private delegate void NetworkOperationCompletedCallback(ServiceEventArgs e, _NetworkOperation operation);
        /// <summary>
        /// Routes a finished network operation to its handler on the UI thread, since those
        /// handlers show message boxes and rebuild the views.
        /// </summary>
        private void _NetworkOperationCompleted(ServiceEventArgs e, _NetworkOperation operation)
        {
            if (this.InvokeRequired == true)
            {
                NetworkOperationCompletedCallback d = new NetworkOperationCompletedCallback(_NetworkOperationCompleted);
                this.Invoke(d, new object[] { e, operation });
            }
            else
            {
                // Route envent.
                switch (operation)
                {
                    case _NetworkOperation.ReadP2PInfo:
                        _ManageReadP2PInfo(e);
                        break;

                    case _NetworkOperation.DownloadP2PTable:
                        _ManageDownloadEnd(e);
                        break;

                    case _NetworkOperation.UploadP2PTable:
                        _ManageUploadEnd(e);
                        break;

                    case _NetworkOperation.UploadP2PDiagnostics:
                        _ManageUploadDiagnosticsEnd(e);
                        break;

                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Starts the table download through the service manager and, if it is accepted, blocks in
        /// a modal wait form until the completion handler closes it.
        /// </summary>
        private void _DownloadP2PTable(byte[] byteArray)
        {
            // Create wrapper
            ServiceManagerSynchOperation synch = new ServiceManagerSynchOperation(_serviceManager);
            
            BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

            string msg = resMan.GetTextFromKey(eLocalization.KEY_DOWLOADING);

            // The wait form must exist before P2PDownloadTable is called because its progress
            // callback is passed in.
            _frmWait = new FrmWait(msg, synch, true);
            bool result = _serviceManager.P2PDownloadTable(byteArray, new OperationServiceProgressCallBack(_frmWait.OperationServiceProgressCallBack));
            // When P2PDownloadTable returns false, no wait form or wait cursor is shown; on true,
            // ShowDialog blocks here until the completion handler closes the form.
            if (result)
            {
                // Set owner.
                _frmWait.Owner = this;
                // The completion handler sets the cursor back to the arrow.
                this.Cursor = Cursors.WaitCursor;
                _frmWait.ShowDialog();       
            
            }
        }

        /// <summary>
        /// Forwards the P2P upload.
        /// </summary>
        private void _UploadP2PTable(bool uploadDiagnostics)
        {
            // Create wrapper
            ServiceManagerSynchOperation synch = new ServiceManagerSynchOperation(_serviceManager);
            
            BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

            string msg = resMan.GetTextFromKey(eLocalization.KEY_UPLOADING);

            _frmWait = new FrmWait(msg, synch, true);

            // The flag chooses between a table upload and a diagnostics upload; the wait form's
            // progress callback is handed over as for downloads.
            bool result = _serviceManager.P2PUploadTable(uploadDiagnostics, new OperationServiceProgressCallBack(_frmWait.OperationServiceProgressCallBack));
            if (result)
            {
                // Set owner.
                _frmWait.Owner = this;
                this.Cursor = Cursors.WaitCursor;
                // Blocks until the completion handler closes the wait form; the result is then
                // handled by _ManageUploadEnd or _ManageUploadDiagnosticsEnd.
                _frmWait.ShowDialog();
            }
        }

        /// <summary>
        /// Does nothing unless the read succeeded; otherwise clears the details, rebuilds the
        /// network view, and runs CheckBindings before the binding view is rebuilt.
        /// </summary>
        private void _ManageReadP2PInfo(ServiceEventArgs e)
        {
             // If error, go away.
            if (e.OperationStatus != OperationStatus.eSuccess) return;

            // Clear details.
            _frmDetails.ClearDetails();

            // Refresh network.
            _networkManager.Reinitialize();

            // Check binding.
            _bindingManager.CheckBindings();

            // Refresh binding.
            _bindingManager.Reinitialize();

        }

        /// <summary>
        /// Shows a success or failure box, then in both cases asks whether to close the plugin.
        /// </summary>
        private void _ManageDownloadEnd(ServiceEventArgs e)
        {
            // Check success.
            if (e.OperationStatus != OperationStatus.eSuccess)
            {
                BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

                string msg = resMan.GetTextFromKey(eLocalization.KEY_MSG_DOWNLOAD_P2P_FAILED);
                string title = resMan.GetTextFromKey(eLocalization.KEY_ERROR);

                MessageBox.Show(msg, title, MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
            else
            {
                // Focus comes back to this form before the success box is shown.
                this.Focus();

                BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

                string msg = resMan.GetTextFromKey(eLocalization.KEY_MSG_DOWNLOAD_P2P_SUCCESS);
                string title = resMan.GetTextFromKey(eLocalization.KEY_SUCCESS);

                MessageBox.Show(msg, title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            // Reached on success and on failure alike.
            _AskToClose();
        }

        /// <summary>
        /// On failure only the error box is shown and the views are not rebuilt; on success the
        /// network and binding views are rebuilt from the uploaded table before the success box.
        /// </summary>
        private void _ManageUploadEnd(ServiceEventArgs e)
        {
            // Check success.
            BACnetResourcesManager resMan;
            string msg, title;
            if (e.OperationStatus != OperationStatus.eSuccess)
            {
                resMan = BACnetResourcesManager.Instance();

                msg = resMan.GetTextFromKey(eLocalization.KEY_MSG_UPLOAD_P2P_FAILED);
                title = resMan.GetTextFromKey(eLocalization.KEY_ERROR);

                MessageBox.Show(msg, title, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return;
            }

            // Setup network.
            _networkManager.Reinitialize();

            // Setup bindings.
            _bindingManager.Reinitialize();

            resMan = BACnetResourcesManager.Instance();

            msg = resMan.GetTextFromKey(eLocalization.KEY_MSG_UPLOAD_P2P_SUCCESS);
            title = resMan.GetTextFromKey(eLocalization.KEY_SUCCESS);

            MessageBox.Show(msg, title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// On success the views are rebuilt and the diagnostics form is shown: an existing one is
        /// shown again, otherwise a new one is created and receives the binding manager's
        /// SelectedBinding events.
        /// </summary>
        private void _ManageUploadDiagnosticsEnd(ServiceEventArgs e)
        {
            // Check success.
            BACnetResourcesManager resMan;
            string msg, title;
            if (e.OperationStatus != OperationStatus.eSuccess)
            {
                resMan = BACnetResourcesManager.Instance();

                msg = resMan.GetTextFromKey(eLocalization.KEY_MSG_UPLOAD_P2P_DIAGNOSTICS_FAILED);
                title = resMan.GetTextFromKey(eLocalization.KEY_ERROR);

                MessageBox.Show(msg, title, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return;
            }

            // Setup network.
            _networkManager.Reinitialize();

            // Setup bindings.
            _bindingManager.Reinitialize();

            resMan = BACnetResourcesManager.Instance();

            msg = resMan.GetTextFromKey(eLocalization.KEY_MSG_UPLOAD_P2P_DIAGNOSTICS_SUCCESS);
            msg += "\n";
            msg += resMan.GetTextFromKey(eLocalization.KEY_MSG_UPLOAD_P2P_DIAGNOSTICS_SHOW);
            title = resMan.GetTextFromKey(eLocalization.KEY_SUCCESS);

            // A live diagnostics form keeps its existing wiring, so it is only shown.
            if (_frmDiagnostics != null)
            {
                _frmDiagnostics.Show();
                return;
            }

            // Create new form.
            _frmDiagnostics = new FrmDiagnostics(_serviceManager.P2PManager);

            // Registration of IBindingManager events.
            _bindingManager.SelectedBinding += new SelectedBindingHandler(_frmDiagnostics.HighlightInfo);

            // This newly created form is hooked only to the binding manager's SelectedBinding; the
            // other links set up in _EventRegistration are not added here.
            _frmDiagnostics.Show();
        }

        /// <summary>
        /// Sends this form behind other windows, then asks whether to close; a Yes answer goes
        /// through _CloseMe so the close runs on the UI thread.
        /// </summary>
        private void _AskToClose()
        {
            BACnetResourcesManager resMan = BACnetResourcesManager.Instance();

            string msg = resMan.GetTextFromKey(eLocalization.KEY_MSG_DO_YOU_WANT_TO_CLOSE);

            this.SendToBack();

            if (MessageBox.Show(msg, string.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                _CloseMe();
            }
        }        
        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Standard designer cleanup: the components container is disposed only on an explicit
            // Dispose, not from the finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PluginForm));
            this.dockSite1 = new DevComponents.DotNetBar.DockSite();
            this.dockContainerItem1 = new DevComponents.DotNetBar.DockContainerItem();
            this.dockContainerItem2 = new DevComponents.DotNetBar.DockContainerItem();
            this.dockContainerItem4 = new DevComponents.DotNetBar.DockContainerItem();
            this.tabItem1 = new DevComponents.DotNetBar.TabItem(this.components);
            this.tabItem2 = new DevComponents.DotNetBar.TabItem(this.components);
            this.buttonItem1 = new DevComponents.DotNetBar.ButtonItem();
            this.tabItem3 = new DevComponents.DotNetBar.TabItem(this.components);
            this.menuBar = new DevComponents.DotNetBar.Bar();
            this.menuFile = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemOpen = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemSave = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemReport = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemClose = new DevComponents.DotNetBar.ButtonItem();
            this.menuNetwork = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemAddDevice = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemDownload = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemUpload = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemDiagnostics = new DevComponents.DotNetBar.ButtonItem();
            this.menuTools = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemServerProfile = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemDetails = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemSettings = new DevComponents.DotNetBar.ButtonItem();
            this.menuAbout = new DevComponents.DotNetBar.ButtonItem();
            this.menuItemAboutPlugin = new DevComponents.DotNetBar.ButtonItem();
            this.toolBar = new DevComponents.DotNetBar.Bar();
            this.toolBarBtnOpen = new DevComponents.DotNetBar.ButtonItem();
            this.toolBarBtnSave = new DevComponents.DotNetBar.ButtonItem();
            this.toolBarBtnAddDevice = new DevComponents.DotNetBar.ButtonItem();
            this.toolBarBtnDownload = new DevComponents.DotNetBar.ButtonItem();
            this.toolBarBtnUpload = new DevComponents.DotNetBar.ButtonItem();
            this.toolBarBtnUploadDiagnostics = new DevComponents.DotNetBar.ButtonItem();
            this.toolBarBtnServerProfile = new DevComponents.DotNetBar.ButtonItem();
            this.toolBarBtnDetails = new DevComponents.DotNetBar.ButtonItem();
            this.toolBarBtnSettings = new DevComponents.DotNetBar.ButtonItem();
            this.toolBarBtnAbout = new DevComponents.DotNetBar.ButtonItem();
            this.statusBar = new DevComponents.DotNetBar.Bar();
            this.statusBarIcon = new DevComponents.DotNetBar.ButtonItem();
            this.statusBarLblHeader = new DevComponents.DotNetBar.LabelItem();
            this.statusBarLblStatus = new DevComponents.DotNetBar.LabelItem();
            this.panelExObjectBindings = new DevComponents.DotNetBar.PanelEx();
            this.splitMain = new System.Windows.Forms.SplitContainer();
            this.splitUpper = new System.Windows.Forms.SplitContainer();
            this.gbClient = new System.Windows.Forms.GroupBox();
            this.lblClientNameHeader = new System.Windows.Forms.Label();
            this.lblClientName = new System.Windows.Forms.Label();
            this.pbClient = new System.Windows.Forms.PictureBox();
            this.gbServers = new System.Windows.Forms.GroupBox();
            this.lvServers = new System.Windows.Forms.ListView();
            this.splitLower = new System.Windows.Forms.SplitContainer();
            this.gbClientProfile = new System.Windows.Forms.GroupBox();
            this.tvClientProfile = new System.Windows.Forms.TreeView();
            this.gbObjectBindings = new System.Windows.Forms.GroupBox();
            this.dgvObjectBindings = new System.Windows.Forms.DataGridView();
            ((System.ComponentModel.ISupportInitialize)(this.menuBar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.toolBar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBar)).BeginInit();
            this.panelExObjectBindings.SuspendLayout();
            this.splitMain.Panel1.SuspendLayout();
            this.splitMain.Panel2.SuspendLayout();
            this.splitMain.SuspendLayout();
            this.splitUpper.Panel1.SuspendLayout();
            this.splitUpper.Panel2.SuspendLayout();
            this.splitUpper.SuspendLayout();
            this.gbClient.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbClient)).BeginInit();
            this.gbServers.SuspendLayout();
            this.splitLower.Panel1.SuspendLayout();
            this.splitLower.Panel2.SuspendLayout();
            this.splitLower.SuspendLayout();
            this.gbClientProfile.SuspendLayout();
            this.gbObjectBindings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvObjectBindings)).BeginInit();
            this.SuspendLayout();
            // 
            // dockSite1
            // 
            this.dockSite1.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            this.dockSite1.BackgroundImageAlpha = ((byte)(255));
            this.dockSite1.Dock = System.Windows.Forms.DockStyle.Top;
            this.dockSite1.DocumentDockContainer = new DevComponents.DotNetBar.DocumentDockContainer();
            this.dockSite1.Location = new System.Drawing.Point(0, 0);
            this.dockSite1.Name = "dockSite1";
            this.dockSite1.NeedsLayout = false;
            this.dockSite1.Size = new System.Drawing.Size(959, 0);
            this.dockSite1.TabIndex = 4;
            this.dockSite1.TabStop = false;
            this.dockContainerItem1.Name = "dockContainerItem1";
            this.dockContainerItem1.Text = "dockContainerItem1";
            this.dockContainerItem2.Name = "dockContainerItem2";
            this.dockContainerItem2.Text = "dockContainerItem2";
            this.dockContainerItem4.Name = "dockContainerItem4";
            this.dockContainerItem4.Text = "dockContainerItem4";
            this.tabItem1.CloseButtonBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.tabItem1.Name = "tabItem1";
            this.tabItem1.Text = "tabItem1";
            this.tabItem2.CloseButtonBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.tabItem2.Name = "tabItem2";
            this.tabItem2.Text = "tabItem2";
            this.buttonItem1.Checked = true;
            this.buttonItem1.Image = ((System.Drawing.Image)(resources.GetObject("buttonItem1.Image")));
            this.buttonItem1.Name = "buttonItem1";
            this.buttonItem1.OptionGroup = "navBar";
            this.buttonItem1.Text = "buttonItem1";
            this.tabItem3.CloseButtonBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.tabItem3.Name = "tabItem3";
            this.tabItem3.Text = "tabItem3";
            // 
            // menuBar
            // 
            this.menuBar.AccessibleDescription = "DotNetBar Bar (menuBar)";
            this.menuBar.AccessibleName = "DotNetBar Bar";
            this.menuBar.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar;
            this.menuBar.BackgroundImageAlpha = ((byte)(255));
            this.menuBar.Dock = System.Windows.Forms.DockStyle.Top;
            this.menuBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.menuFile,
            this.menuNetwork,
            this.menuTools,
            this.menuAbout});
            this.menuBar.Location = new System.Drawing.Point(0, 0);
            this.menuBar.MenuBar = true;
            this.menuBar.Name = "menuBar";
            this.menuBar.Size = new System.Drawing.Size(959, 24);
            this.menuBar.Stretch = true;
            this.menuBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.menuBar.TabIndex = 5;
            this.menuBar.TabStop = false;
            this.menuBar.Text = "bar1";
            // 
            // menuFile
            // 
            this.menuFile.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuItem;
            this.menuFile.Name = "menuFile";
            this.menuFile.PopupAnimation = DevComponents.DotNetBar.ePopupAnimation.System;
            this.menuFile.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.menuItemOpen,
            this.menuItemSave,
            this.menuItemReport,
            this.menuItemClose});
            this.menuFile.Text = "menuFile";
            // 
            // menuItemOpen
            // 
            this.menuItemOpen.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemOpen.Icon")));
            this.menuItemOpen.Name = "menuItemOpen";
            this.menuItemOpen.Text = "menuItemOpen";
            this.menuItemOpen.Click += new System.EventHandler(this.menuItemOpen_Click);
            // 
            // menuItemSave
            // 
            this.menuItemSave.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemSave.Icon")));
            this.menuItemSave.Name = "menuItemSave";
            this.menuItemSave.Text = "menuItemSave";
            this.menuItemSave.Click += new System.EventHandler(this.menuItemSave_Click);
            // 
            // menuItemReport
            // 
            this.menuItemReport.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemReport.Icon")));
            this.menuItemReport.Name = "menuItemReport";
            this.menuItemReport.Text = "menuItemReport";
            this.menuItemReport.Click += new System.EventHandler(this.menuItemReport_Click);
            // 
            // menuItemClose
            // 
            this.menuItemClose.BeginGroup = true;
            this.menuItemClose.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemClose.Icon")));
            this.menuItemClose.Name = "menuItemClose";
            this.menuItemClose.Text = "menuItemClose";
            this.menuItemClose.Click += new System.EventHandler(this.menuItemClose_Click);
            // 
            // menuNetwork
            // 
            this.menuNetwork.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuItem;
            this.menuNetwork.Name = "menuNetwork";
            this.menuNetwork.PopupAnimation = DevComponents.DotNetBar.ePopupAnimation.System;
            this.menuNetwork.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.menuItemAddDevice,
            this.menuItemDownload,
            this.menuItemUpload,
            this.menuItemDiagnostics});
            this.menuNetwork.Text = "menuNetwork";
            // 
            // menuItemAddDevice
            // 
            this.menuItemAddDevice.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemAddDevice.Icon")));
            this.menuItemAddDevice.Name = "menuItemAddDevice";
            this.menuItemAddDevice.Text = "menuItemAddDevice";
            this.menuItemAddDevice.Click += new System.EventHandler(this.menuItemAddDevice_Click);
            // 
            // menuItemDownload
            // 
            this.menuItemDownload.BeginGroup = true;
            this.menuItemDownload.Image = global::JALBERIO.FXCommProBACnet.UI.P2PPlugin.Properties.Resources.Download;
            this.menuItemDownload.Name = "menuItemDownload";
            this.menuItemDownload.Text = "menuItemDownload";
            this.menuItemDownload.Click += new System.EventHandler(this.menuItemDownload_Click);
            // 
            // menuItemUpload
            // 
            this.menuItemUpload.Image = global::JALBERIO.FXCommProBACnet.UI.P2PPlugin.Properties.Resources.Upload;
            this.menuItemUpload.Name = "menuItemUpload";
            this.menuItemUpload.Text = "menuItemUpload";
            this.menuItemUpload.Click += new System.EventHandler(this.menuItemUpload_Click);
            // 
            // menuItemDiagnostics
            // 
            this.menuItemDiagnostics.Image = global::JALBERIO.FXCommProBACnet.UI.P2PPlugin.Properties.Resources.Diagnostics;
            this.menuItemDiagnostics.Name = "menuItemDiagnostics";
            this.menuItemDiagnostics.Text = "menuItemDiagnostics";
            this.menuItemDiagnostics.Click += new System.EventHandler(this.menuItemDiagnostics_Click);
            // 
            // menuTools
            // 
            this.menuTools.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuItem;
            this.menuTools.Name = "menuTools";
            this.menuTools.PopupAnimation = DevComponents.DotNetBar.ePopupAnimation.System;
            this.menuTools.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.menuItemServerProfile,
            this.menuItemDetails,
            this.menuItemSettings});
            this.menuTools.Text = "menuTools";
            // 
            // menuItemServerProfile
            // 
            this.menuItemServerProfile.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemServerProfile.Icon")));
            this.menuItemServerProfile.Name = "menuItemServerProfile";
            this.menuItemServerProfile.Text = "menuItemServerProfile";
            this.menuItemServerProfile.Click += new System.EventHandler(this.menuItemServerProfile_Click);
            // 
            // menuItemDetails
            // 
            this.menuItemDetails.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemDetails.Icon")));
            this.menuItemDetails.Name = "menuItemDetails";
            this.menuItemDetails.Text = "menuItemDetails";
            this.menuItemDetails.Click += new System.EventHandler(this.menuItemDetails_Click);
            // 
            // menuItemSettings
            // 
            this.menuItemSettings.BeginGroup = true;
            this.menuItemSettings.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemSettings.Icon")));
            this.menuItemSettings.Name = "menuItemSettings";
            this.menuItemSettings.Text = "menuItemSettings";
            this.menuItemSettings.Click += new System.EventHandler(this.menuItemSettings_Click);
            // 
            // menuAbout
            // 
            this.menuAbout.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuItem;
            this.menuAbout.Name = "menuAbout";
            this.menuAbout.PopupAnimation = DevComponents.DotNetBar.ePopupAnimation.System;
            this.menuAbout.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.menuItemAboutPlugin});
            this.menuAbout.Text = "menuAbout";
            // 
            // menuItemAboutPlugin
            // 
            this.menuItemAboutPlugin.Icon = ((System.Drawing.Icon)(resources.GetObject("menuItemAboutPlugin.Icon")));
            this.menuItemAboutPlugin.Name = "menuItemAboutPlugin";
            this.menuItemAboutPlugin.Text = "menuItemAboutPlugin";
            this.menuItemAboutPlugin.Click += new System.EventHandler(this.menuItemAboutPlugin_Click);
            // 
            // toolBar
            // 
            this.toolBar.BackgroundImageAlpha = ((byte)(255));
            this.toolBar.Dock = System.Windows.Forms.DockStyle.Top;
            this.toolBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.toolBarBtnOpen,
            this.toolBarBtnSave,
            this.toolBarBtnAddDevice,
            this.toolBarBtnDownload,
            this.toolBarBtnUpload,
            this.toolBarBtnUploadDiagnostics,
            this.toolBarBtnServerProfile,
            this.toolBarBtnDetails,
            this.toolBarBtnSettings,
            this.toolBarBtnAbout});
            this.toolBar.Location = new System.Drawing.Point(0, 24);
            this.toolBar.Name = "toolBar";
            this.toolBar.Size = new System.Drawing.Size(959, 25);
            this.toolBar.Stretch = true;
            this.toolBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.toolBar.TabIndex = 6;
            this.toolBar.TabStop = false;
            this.toolBar.Text = "bar1";
            // 
            // toolBarBtnOpen
            // 
            this.toolBarBtnOpen.Icon = ((System.Drawing.Icon)(resources.GetObject("toolBarBtnOpen.Icon")));
            this.toolBarBtnOpen.Name = "toolBarBtnOpen";
            this.toolBarBtnOpen.Tooltip = "toolBarBtnOpen";
            this.toolBarBtnOpen.Click += new System.EventHandler(this.menuItemOpen_Click);
            // 
            // toolBarBtnSave
            // 
            this.toolBarBtnSave.Icon = ((System.Drawing.Icon)(resources.GetObject("toolBarBtnSave.Icon")));
            this.toolBarBtnSave.Name = "toolBarBtnSave";
            this.toolBarBtnSave.Tooltip = "toolBarBtnSave";
            this.toolBarBtnSave.Click += new System.EventHandler(this.menuItemSave_Click);
            // 
            // toolBarBtnAddDevice
            // 
            this.toolBarBtnAddDevice.BeginGroup = true;
            this.toolBarBtnAddDevice.Icon = ((System.Drawing.Icon)(resources.GetObject("toolBarBtnAddDevice.Icon")));
            this.toolBarBtnAddDevice.Name = "toolBarBtnAddDevice";
            this.toolBarBtnAddDevice.Text = "buttonItem2";
            this.toolBarBtnAddDevice.Click += new System.EventHandler(this.menuItemAddDevice_Click);
            // 
            // toolBarBtnDownload
            // 
            this.toolBarBtnDownload.Image = global::JALBERIO.FXCommProBACnet.UI.P2PPlugin.Properties.Resources.Download;
            this.toolBarBtnDownload.Name = "toolBarBtnDownload";
            this.toolBarBtnDownload.Tooltip = "toolBarBtnDownload";
            this.toolBarBtnDownload.Click += new System.EventHandler(this.menuItemDownload_Click);
            // 
            // toolBarBtnUpload
            // 
            this.toolBarBtnUpload.Image = global::JALBERIO.FXCommProBACnet.UI.P2PPlugin.Properties.Resources.Upload;
            this.toolBarBtnUpload.Name = "toolBarBtnUpload";
            this.toolBarBtnUpload.Tooltip = "toolBarBtnUpload";
            this.toolBarBtnUpload.Click += new System.EventHandler(this.menuItemUpload_Click);
            // 
            // toolBarBtnUploadDiagnostics
            // 
            this.toolBarBtnUploadDiagnostics.Image = global::JALBERIO.FXCommProBACnet.UI.P2PPlugin.Properties.Resources.Diagnostics;
            this.toolBarBtnUploadDiagnostics.Name = "toolBarBtnUploadDiagnostics";
            this.toolBarBtnUploadDiagnostics.Text = "toolBarBtnUploadDiagnostics";
            this.toolBarBtnUploadDiagnostics.Click += new System.EventHandler(this.menuItemDiagnostics_Click);
            // 
            // toolBarBtnServerProfile
            // 
            this.toolBarBtnServerProfile.BeginGroup = true;
            this.toolBarBtnServerProfile.Icon = ((System.Drawing.Icon)(resources.GetObject("toolBarBtnServerProfile.Icon")));
            this.toolBarBtnServerProfile.Name = "toolBarBtnServerProfile";
            this.toolBarBtnServerProfile.Click += new System.EventHandler(this.menuItemServerProfile_Click);
            // 
            // toolBarBtnDetails
            // 
            this.toolBarBtnDetails.Icon = ((System.Drawing.Icon)(resources.GetObject("toolBarBtnDetails.Icon")));
            this.toolBarBtnDetails.Name = "toolBarBtnDetails";
            this.toolBarBtnDetails.Click += new System.EventHandler(this.menuItemDetails_Click);
            // 
            // toolBarBtnSettings
            // 
            this.toolBarBtnSettings.Icon = ((System.Drawing.Icon)(resources.GetObject("toolBarBtnSettings.Icon")));
            this.toolBarBtnSettings.Name = "toolBarBtnSettings";
            this.toolBarBtnSettings.Click += new System.EventHandler(this.menuItemSettings_Click);
            // 
            // toolBarBtnAbout
            // 
            this.toolBarBtnAbout.BeginGroup = true;
            this.toolBarBtnAbout.Icon = ((System.Drawing.Icon)(resources.GetObject("toolBarBtnAbout.Icon")));
            this.toolBarBtnAbout.Name = "toolBarBtnAbout";
            this.toolBarBtnAbout.Tooltip = "toolBarBtnAbout";
            this.toolBarBtnAbout.Click += new System.EventHandler(this.menuItemAboutPlugin_Click);
            // 
            // statusBar
            // 
            this.statusBar.BackgroundImageAlpha = ((byte)(255));
            this.statusBar.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.statusBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.statusBarIcon,
            this.statusBarLblHeader,
            this.statusBarLblStatus});
            this.statusBar.Location = new System.Drawing.Point(0, 641);
            this.statusBar.Name = "statusBar";
            this.statusBar.Size = new System.Drawing.Size(959, 25);
            this.statusBar.Stretch = true;
            this.statusBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.statusBar.TabIndex = 10;
            this.statusBar.TabStop = false;
            this.statusBar.Text = "bar1";
            // 
            // statusBarIcon
            // 
            this.statusBarIcon.Icon = ((System.Drawing.Icon)(resources.GetObject("statusBarIcon.Icon")));
            this.statusBarIcon.Name = "statusBarIcon";
            this.statusBarIcon.Text = "buttonItem2";
            // 
            // statusBarLblHeader
            // 
            this.statusBarLblHeader.BackColor = System.Drawing.Color.Empty;
            this.statusBarLblHeader.BorderType = DevComponents.DotNetBar.eBorderType.None;
            this.statusBarLblHeader.DividerStyle = false;
            this.statusBarLblHeader.Font = null;
            this.statusBarLblHeader.ForeColor = System.Drawing.SystemColors.ControlText;
            this.statusBarLblHeader.Name = "statusBarLblHeader";
            this.statusBarLblHeader.PaddingBottom = 0;
            this.statusBarLblHeader.PaddingLeft = 0;
            this.statusBarLblHeader.PaddingRight = 0;
            this.statusBarLblHeader.PaddingTop = 0;
            this.statusBarLblHeader.SingleLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(48)))), ((int)(((byte)(51)))), ((int)(((byte)(66)))));
            this.statusBarLblHeader.Text = "statusBarLblHeader";
            this.statusBarLblHeader.TextAlignment = System.Drawing.StringAlignment.Near;
            this.statusBarLblHeader.TextLineAlignment = System.Drawing.StringAlignment.Center;
            // 
            // statusBarLblStatus
            // 
            this.statusBarLblStatus.BackColor = System.Drawing.Color.Empty;
            this.statusBarLblStatus.BorderType = DevComponents.DotNetBar.eBorderType.None;
            this.statusBarLblStatus.DividerStyle = false;
            this.statusBarLblStatus.Font = null;
            this.statusBarLblStatus.ForeColor = System.Drawing.SystemColors.ControlText;
            this.statusBarLblStatus.Name = "statusBarLblStatus";
            this.statusBarLblStatus.PaddingBottom = 0;
            this.statusBarLblStatus.PaddingLeft = 0;
            this.statusBarLblStatus.PaddingRight = 0;
            this.statusBarLblStatus.PaddingTop = 0;
            this.statusBarLblStatus.SingleLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(48)))), ((int)(((byte)(51)))), ((int)(((byte)(66)))));
            this.statusBarLblStatus.Text = "statusBarLblStatus";
            this.statusBarLblStatus.TextAlignment = System.Drawing.StringAlignment.Near;
            this.statusBarLblStatus.TextLineAlignment = System.Drawing.StringAlignment.Center;
            // 
            // panelExObjectBindings
            // 
            this.panelExObjectBindings.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelExObjectBindings.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelExObjectBindings.Controls.Add(this.splitMain);
            this.panelExObjectBindings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelExObjectBindings.Location = new System.Drawing.Point(0, 49);
            this.panelExObjectBindings.Name = "panelExObjectBindings";
            this.panelExObjectBindings.Size = new System.Drawing.Size(959, 592);
            this.panelExObjectBindings.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelExObjectBindings.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelExObjectBindings.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelExObjectBindings.Style.Border = DevComponents.DotNetBar.eBorderType.Etched;
            this.panelExObjectBindings.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelExObjectBindings.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelExObjectBindings.Style.GradientAngle = 90;
            this.panelExObjectBindings.TabIndex = 12;
            // 
            // splitMain
            // 
            this.splitMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.splitMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitMain.Location = new System.Drawing.Point(0, 0);
            this.splitMain.Name = "splitMain";
            this.splitMain.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitMain.Panel1
            // 
            this.splitMain.Panel1.Controls.Add(this.splitUpper);
            this.splitMain.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            // 
            // splitMain.Panel2
            // 
            this.splitMain.Panel2.Controls.Add(this.splitLower);
            this.splitMain.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.splitMain.Size = new System.Drawing.Size(959, 592);
            this.splitMain.SplitterDistance = 191;
            this.splitMain.TabIndex = 3;
            // 
            // splitUpper
            // 
            this.splitUpper.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.splitUpper.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitUpper.ForeColor = System.Drawing.Color.Black;
            this.splitUpper.Location = new System.Drawing.Point(0, 0);
            this.splitUpper.Name = "splitUpper";
            // 
            // splitUpper.Panel1
            // 
            this.splitUpper.Panel1.Controls.Add(this.gbClient);
            this.splitUpper.Panel1.Padding = new System.Windows.Forms.Padding(5);
            // 
            // splitUpper.Panel2
            // 
            this.splitUpper.Panel2.Controls.Add(this.gbServers);
            this.splitUpper.Panel2.Padding = new System.Windows.Forms.Padding(5);
            this.splitUpper.Size = new System.Drawing.Size(959, 191);
            this.splitUpper.SplitterDistance = 135;
            this.splitUpper.TabIndex = 10;
            // 
            // gbClient
            // 
            this.gbClient.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.gbClient.Controls.Add(this.lblClientNameHeader);
            this.gbClient.Controls.Add(this.lblClientName);
            this.gbClient.Controls.Add(this.pbClient);
            this.gbClient.Location = new System.Drawing.Point(4, 6);
            this.gbClient.Name = "gbClient";
            this.gbClient.Padding = new System.Windows.Forms.Padding(10);
            this.gbClient.Size = new System.Drawing.Size(125, 178);
            this.gbClient.TabIndex = 0;
            this.gbClient.TabStop = false;
            this.gbClient.Text = "gbClient";
            // 
            // lblClientNameHeader
            // 
            this.lblClientNameHeader.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblClientNameHeader.AutoSize = true;
            this.lblClientNameHeader.Location = new System.Drawing.Point(7, 135);
            this.lblClientNameHeader.Name = "lblClientNameHeader";
            this.lblClientNameHeader.Size = new System.Drawing.Size(106, 13);
            this.lblClientNameHeader.TabIndex = 1;
            this.lblClientNameHeader.Text = "lblClientNameHeader";
            // 
            // lblClientName
            // 
            this.lblClientName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblClientName.AutoSize = true;
            this.lblClientName.Location = new System.Drawing.Point(7, 156);
            this.lblClientName.Name = "lblClientName";
            this.lblClientName.Size = new System.Drawing.Size(71, 13);
            this.lblClientName.TabIndex = 2;
            this.lblClientName.Text = "lblClientName";
            // 
            // pbClient
            // 
            this.pbClient.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.pbClient.Location = new System.Drawing.Point(10, 20);
            this.pbClient.Name = "pbClient";
            this.pbClient.Size = new System.Drawing.Size(105, 105);
            this.pbClient.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbClient.TabIndex = 0;
            this.pbClient.TabStop = false;
            // 
            // gbServers
            // 
            this.gbServers.Controls.Add(this.lvServers);
            this.gbServers.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbServers.Location = new System.Drawing.Point(5, 5);
            this.gbServers.Name = "gbServers";
            this.gbServers.Padding = new System.Windows.Forms.Padding(10);
            this.gbServers.Size = new System.Drawing.Size(808, 179);
            this.gbServers.TabIndex = 7;
            this.gbServers.TabStop = false;
            this.gbServers.Text = "gbServers";
            // 
            // lvServers
            // 
            this.lvServers.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvServers.Location = new System.Drawing.Point(10, 23);
            this.lvServers.Name = "lvServers";
            this.lvServers.Size = new System.Drawing.Size(788, 146);
            this.lvServers.TabIndex = 0;
            this.lvServers.UseCompatibleStateImageBehavior = false;
            // 
            // splitLower
            // 
            this.splitLower.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.splitLower.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitLower.Location = new System.Drawing.Point(0, 0);
            this.splitLower.Name = "splitLower";
            // 
            // splitLower.Panel1
            // 
            this.splitLower.Panel1.Controls.Add(this.gbClientProfile);
            this.splitLower.Panel1.Padding = new System.Windows.Forms.Padding(5);
            // 
            // splitLower.Panel2
            // 
            this.splitLower.Panel2.Controls.Add(this.gbObjectBindings);
            this.splitLower.Panel2.Padding = new System.Windows.Forms.Padding(5);
            this.splitLower.Size = new System.Drawing.Size(959, 397);
            this.splitLower.SplitterDistance = 311;
            this.splitLower.TabIndex = 3;
            // 
            // gbClientProfile
            // 
            this.gbClientProfile.Controls.Add(this.tvClientProfile);
            this.gbClientProfile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbClientProfile.Location = new System.Drawing.Point(5, 5);
            this.gbClientProfile.Name = "gbClientProfile";
            this.gbClientProfile.Padding = new System.Windows.Forms.Padding(10);
            this.gbClientProfile.Size = new System.Drawing.Size(299, 385);
            this.gbClientProfile.TabIndex = 3;
            this.gbClientProfile.TabStop = false;
            this.gbClientProfile.Text = "gbClientProfile";
            // 
            // tvClientProfile
            // 
            this.tvClientProfile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvClientProfile.Location = new System.Drawing.Point(10, 23);
            this.tvClientProfile.Name = "tvClientProfile";
            this.tvClientProfile.Size = new System.Drawing.Size(279, 352);
            this.tvClientProfile.TabIndex = 0;
            // 
            // gbObjectBindings
            // 
            this.gbObjectBindings.Controls.Add(this.dgvObjectBindings);
            this.gbObjectBindings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbObjectBindings.Location = new System.Drawing.Point(5, 5);
            this.gbObjectBindings.Name = "gbObjectBindings";
            this.gbObjectBindings.Padding = new System.Windows.Forms.Padding(10);
            this.gbObjectBindings.Size = new System.Drawing.Size(632, 385);
            this.gbObjectBindings.TabIndex = 4;
            this.gbObjectBindings.TabStop = false;
            this.gbObjectBindings.Text = "gbObjectBindings";
            // 
            // dgvObjectBindings
            // 
            this.dgvObjectBindings.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvObjectBindings.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvObjectBindings.Location = new System.Drawing.Point(10, 23);
            this.dgvObjectBindings.Name = "dgvObjectBindings";
            this.dgvObjectBindings.Size = new System.Drawing.Size(612, 352);
            this.dgvObjectBindings.TabIndex = 2;
            // 
            // PluginForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(959, 666);
            this.Controls.Add(this.panelExObjectBindings);
            this.Controls.Add(this.statusBar);
            this.Controls.Add(this.toolBar);
            this.Controls.Add(this.menuBar);
            this.Controls.Add(this.dockSite1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(760, 700);
            this.Name = "PluginForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Peer To Peer Plugin";
            ((System.ComponentModel.ISupportInitialize)(this.menuBar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.toolBar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBar)).EndInit();
            this.panelExObjectBindings.ResumeLayout(false);
            this.splitMain.Panel1.ResumeLayout(false);
            this.splitMain.Panel2.ResumeLayout(false);
            this.splitMain.ResumeLayout(false);
            this.splitUpper.Panel1.ResumeLayout(false);
            this.splitUpper.Panel2.ResumeLayout(false);
            this.splitUpper.ResumeLayout(false);
            this.gbClient.ResumeLayout(false);
            this.gbClient.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbClient)).EndInit();
            this.gbServers.ResumeLayout(false);
            this.splitLower.Panel1.ResumeLayout(false);
            this.splitLower.Panel2.ResumeLayout(false);
            this.splitLower.ResumeLayout(false);
            this.gbClientProfile.ResumeLayout(false);
            this.gbObjectBindings.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvObjectBindings)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// Designer-created controls; each toolbar button is wired to the same click handler as its
        /// menu item, so both routes behave the same.
        /// </summary>
        private DevComponents.DotNetBar.DockSite dockSite1;
        private DevComponents.DotNetBar.DockContainerItem dockContainerItem1;
        private DevComponents.DotNetBar.DockContainerItem dockContainerItem4;
        private DevComponents.DotNetBar.DockContainerItem dockContainerItem2;
        private DevComponents.DotNetBar.TabItem tabItem1;
        private DevComponents.DotNetBar.TabItem tabItem2;
        private DevComponents.DotNetBar.ButtonItem buttonItem1;
        private DevComponents.DotNetBar.TabItem tabItem3;
        private DevComponents.DotNetBar.Bar menuBar;
        private DevComponents.DotNetBar.ButtonItem menuFile;
        private DevComponents.DotNetBar.ButtonItem menuItemOpen;
        private DevComponents.DotNetBar.ButtonItem menuItemSave;
        private DevComponents.DotNetBar.ButtonItem menuItemClose;
        private DevComponents.DotNetBar.ButtonItem menuNetwork;
        private DevComponents.DotNetBar.ButtonItem menuItemDownload;
        private DevComponents.DotNetBar.ButtonItem menuItemUpload;
        private DevComponents.DotNetBar.ButtonItem menuAbout;
        private DevComponents.DotNetBar.ButtonItem menuItemAboutPlugin;
        private DevComponents.DotNetBar.Bar toolBar;
        private DevComponents.DotNetBar.ButtonItem toolBarBtnOpen;
        private DevComponents.DotNetBar.ButtonItem toolBarBtnSave;
        private DevComponents.DotNetBar.ButtonItem toolBarBtnDownload;
        private DevComponents.DotNetBar.ButtonItem toolBarBtnUpload;
        private DevComponents.DotNetBar.ButtonItem toolBarBtnAbout;
        private DevComponents.DotNetBar.ButtonItem menuItemReport;
        private DevComponents.DotNetBar.ButtonItem toolBarBtnDetails;
        private DevComponents.DotNetBar.ButtonItem menuTools;
        private DevComponents.DotNetBar.ButtonItem menuItemDetails;
        private DevComponents.DotNetBar.ButtonItem menuItemSettings;
        private DevComponents.DotNetBar.ButtonItem toolBarBtnSettings;
        private DevComponents.DotNetBar.Bar statusBar;
        private DevComponents.DotNetBar.PanelEx panelExObjectBindings;
        private DevComponents.DotNetBar.ButtonItem statusBarIcon;
        private DevComponents.DotNetBar.LabelItem statusBarLblHeader;
        private DevComponents.DotNetBar.LabelItem statusBarLblStatus;
        private DevComponents.DotNetBar.ButtonItem menuItemDiagnostics;
        private DevComponents.DotNetBar.ButtonItem menuItemAddDevice;
        private DevComponents.DotNetBar.ButtonItem menuItemServerProfile;
        private DevComponents.DotNetBar.ButtonItem toolBarBtnAddDevice;
        private DevComponents.DotNetBar.ButtonItem toolBarBtnServerProfile;
        /// <summary>
        /// Split containers that hold the client and server views above and the profile tree and
        /// binding grid below; these controls are handed to the managers in the constructor.
        /// </summary>
        private SplitContainer splitMain;
        private SplitContainer splitUpper;
        private GroupBox gbClient;
        private Label lblClientNameHeader;
        private Label lblClientName;
        private PictureBox pbClient;
        private GroupBox gbServers;
        private ListView lvServers;
        private SplitContainer splitLower;
        private GroupBox gbClientProfile;
        private TreeView tvClientProfile;
        private GroupBox gbObjectBindings;
        private DataGridView dgvObjectBindings;
        /// <summary>
        /// Toolbar button for the diagnostics upload; it runs menuItemDiagnostics_Click and gets
        /// its tooltip in _Init.
        /// </summary>
        private ButtonItem toolBarBtnUploadDiagnostics;
    }
}
