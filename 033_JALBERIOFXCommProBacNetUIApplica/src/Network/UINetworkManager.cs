using System;
using System.Collections;
using System.Collections.Generic;
using JALBERIO.CommPro.UI.Layout;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.UI.Controls;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.Graphics;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FXCommProBacNet.UI.Application.FXServices;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.UI.Application.Session;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;
using JALBERIO.FXCommProBacNet.UI.PluginLoader;
using JALBERIO.FXCommProBacNet.UI.Graphics;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
   public class UINetworkManager
   {

      /// <summary>
      /// Delegate used to update a controller icon from another thread.
      /// </summary>
      private delegate void UpdateControllerIconCallBack(IController controller);

      private bool _isConnectionOpen;

      private BACnetResourcesManager _resourcesManager;

      private LayoutManager _layoutManager;

      /// <summary>
      /// Defines the type of the current network view: LargeIcon, Tile or List.
      /// </summary>
      private NetworkListViewMode _currentListViewMode;

      private MainForm _owner;

      private DoubleBufferListView _networkListView;

      private INetworkManager _networkManager;

      private IServicesManager _servicesManager;

      private IEngineManager _engineManager;

      private Hashtable _controllerGroupsMap = new Hashtable();

      /// <summary>
      /// The current listView item.
      /// </summary>
      private ControllerListViewItem _currentControllerListViewItem;

      /// <summary>
      /// The current network image view size. (small, medium or large)
      /// </summary>
      private NetworkListViewImageSize _currentNetworkListViewItem;

      /// <summary>
      /// The form that is waiting for the scan to complete.
      /// </summary>
      private frmScanning _frmWaitForScan;

      /// <summary>
      /// Plugin provide already loaded.
      /// </summary>
      private PluginProvider _provider;

      /// <summary>
      /// Predicate on the status of the P2P plugin.
      /// </summary>
      private bool _p2pPlugin;

      /// <summary>
      /// Lock protecting the status of the P2P plugin.
      /// </summary>
      private object _cslock;

      /// <summary>
      /// Used to store the list of FX controller family ids while making the image list.
      /// </summary>
      private List<UInt16> _cntrlrsFamilyId;

      /// <summary>
      /// Handle on the SessionManager interface.
      /// </summary>
      private UISessionManager _UISessionManager;

      /// <summary>
      /// Construction.
      /// </summary>
      /// <param name="lM">Layout Manager.</param>
      /// <param name="eM">The engine manager.</param>
      /// <param name="owner">The current active form.</param>
      public UINetworkManager(LayoutManager lM, IEngineManager eM, MainForm owner)
      {
         _resourcesManager = BACnetResourcesManager.Instance();
         _layoutManager = lM;
         _engineManager = eM;
         _networkManager = eM.NetworkManager;
         _servicesManager = eM.ServicesManager;
         _owner = owner;
         // Handlers are attached once for the life of this object and never detached here.
         _networkManager.ScanCompletedEvent += new ScanCompletedHandler(_scanCompletedEvent);
         _networkManager.ControllerStatusEvent += new ControllerStatusHandler(_controllerStatusEvent);
         _servicesManager.ExploreProfileEvent += new EventHandler<ExploreProfileArgs>(_exploreProfileEvent);
         _servicesManager.ServiceCompletedEvent += new EventHandler<ServiceEventArgs>(_serviceCompletedEvent);
         _engineManager.ConnectionManager.ConnectionStatusChangeEvent += new ConnectionStatusChangeHandler(_connectionStatusChangeEvent);
         _engineManager.SerializeSessionEvent += new EventHandler<SerializeEventArgs>(_SerializeSessionEvent);
         _provider = new PluginProvider();
         _provider.Unloaded += new EventHandler<EventArgs>(_p2pPluginUnloaded);
         _p2pPlugin = false;
         _cslock = new object();
         // The list view is created here, so the manager's methods that touch it are valid only
         // after construction.
         _initUI();
      }

      public event EventHandler<NetworkEventArgs> ControllerNameChangedEvent;

      /// <summary>
      /// Indicates wether or not a device tempalte is active.
      /// </summary>
      public bool DeviceTemplateActive
      {
         get
         {
            bool bRslt = false;

            if (_UISessionManager != null)
            {
               bRslt = _UISessionManager.DeviceTemplateActive;
            }
            return bRslt;
         }
      }

      /// <summary>
      /// Indicates wether or not the user is defining a device watch template.
      /// </summary>
      public bool DefiningDeviceTemplate
      {
         get
         {
            bool bRslt = false;

            if (_UISessionManager != null)
            {
               bRslt = _UISessionManager.DefiningDeviceTemplate;
            }
            return bRslt;
         }
      }

      public bool IsUnderDeviceWatch(IController controller)
      {
         // Unlike the properties above, this has no null guard, so SetSessionManager must have
         // been called first.
         return _UISessionManager.IsUnderDeviceWatch(controller);
      }

      public void SetSessionManager(UISessionManager ui)
      {
         _UISessionManager = ui;
      }

      public bool LaunchP2PPlugin()
      {
         // While the plugin is open this does nothing and returns false; the return value is true
         // when the plugin was not open before the call.
         if (!_p2pPlugin)
         {
            ServiceManagerSynchOperation synchOperation = new ServiceManagerSynchOperation(_servicesManager);
            String message = Utilities.GetTextFromKey(eLocalization.KEY_READING_P2P_INFO);
            _frmWaitForScan = new frmScanning(message, synchOperation, true);
            bool serviceStarted = false;
            // Assumes at least one selected item; with none, SelectedItems[0] throws before the
            // Ensure check runs.
            ControllerListViewItem selectedListViewItem = ((object)_networkListView.SelectedItems[0]) as ControllerListViewItem;
            Check.Ensure(selectedListViewItem != null);
            // P2P info is retrieved only once; when it is already cached the plugin launches
            // directly, otherwise it launches from _serviceCompletedEvent on success.
            if (selectedListViewItem.Controller.IsP2PInfoAvailable == false)
            {
               serviceStarted = _servicesManager.RetrieveControllerP2PInfo(selectedListViewItem.Controller, _frmWaitForScan.OperationServiceProgressCallBack);
               if (serviceStarted)
               {
                  _frmWaitForScan.Owner = _owner;
                  _owner.Cursor = Cursors.WaitCursor;
                  // Blocks in a modal loop until a completion event closes the wait form.
                  _frmWaitForScan.ShowDialog();
               }
            }
            else
            {
               _lanchAndShowP2Pplugin();
            }
         }
         // When the info must be fetched first, this reflects the plugin state after the modal
         // wait has ended.
         return !_p2pPlugin;
      }

      public void LaunchFxVMAPlugIn()
      {
         _engineManager.LaunchFxVMAPlugIn();
      }

      /// <summary>
      /// Returns true if the connection is open.
      /// </summary>
      public bool IsConnectionOpen
      {
         get
         {
            return _isConnectionOpen;
         }
      }

      /// <summary>
      /// Returns true if the P2P Plugin is opened.
      /// </summary>
      public bool IsP2PPluginOpen
      {
         get
         {
            bool bRslt;

            lock (_cslock)
            {
               bRslt = _p2pPlugin;
            }
            return bRslt;
         }
      }
      /// <summary>
      /// Launches the scan network form.
      /// </summary>
      public void ScanNetwork()
      {
         Check.Require(_isConnectionOpen);
         ScanForm scanForm = new ScanForm(BACnetResourcesManager.Instance(), _networkManager.NetworkParams);
         scanForm.Owner = _owner;
         scanForm.ShowDialog();
         if (scanForm.DialogResult == DialogResult.OK)
         {
            bool serviceStarted = false;
            String message = BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_NETWORK_SCANNING);
            ScanNetworkSynchOperation synchOperation = new ScanNetworkSynchOperation(_networkManager);
            _frmWaitForScan = new frmScanning(message, synchOperation, true);

            // Starts a scan.
            if (scanForm.ScanType == ScanForm.eScanFor.Master)
            {
               serviceStarted = _networkManager.ScanNetworkForMaster(scanForm.StartAddress, scanForm.StopAddress, _frmWaitForScan.OperationServiceProgressCallBack);
            }
            else
            {
               serviceStarted = _networkManager.ScanNetwork(scanForm.StartAddress, scanForm.StopAddress, _frmWaitForScan.OperationServiceProgressCallBack);
            }

            // Displays a message.
            if (serviceStarted)
            {
               _frmWaitForScan.Owner = _owner;
               _frmWaitForScan.ShowDialog();
               _owner.AddMessageToLogger(Utilities.GetTextFromKey(eLocalization.KEY_SCAN_NETWORK));
            }
         }
      }

      /// <summary>
      /// Sets the network view mode.
      /// </summary>
      /// <param name="mode">A NetworkListViewMode enumeration.</param>
      public void SetListViewMode(NetworkListViewMode mode)
      {
         bool needRefill = false;
         // The refill depends on the mode being left, not the one being entered: leaving List view
         // forces a full rebuild of the items, while entering it only resorts them.
         if (NetworkListViewMode.eList == _currentListViewMode)
         {
            needRefill = true;
         }
         // Unknown modes are still stored but leave the control's View unchanged.
         _currentListViewMode = mode;
         if (NetworkListViewMode.eLargeImage == mode)
         {
            _networkListView.View = View.LargeIcon;
            _networkListView.Sort();
         }
         else if (NetworkListViewMode.eTile == mode)
         {
            _networkListView.View = View.Tile;
            _networkListView.Sort();
         }
         else if (NetworkListViewMode.eList == mode)
         {
            _networkListView.View = View.List;
            _networkListView.Sort();
         }

         if (needRefill)
         {
            _makeUIControllerItems();
         }
      }

      /// <summary>
      /// Returns the current network view mode.
      /// </summary>
      public NetworkListViewMode CurrentListViewMode
      {
         get
         {
            return _currentListViewMode;
         }
      }

      /// <summary>
      /// Returns the current network image view size. (smll, medium or large)
      /// </summary>
      public NetworkListViewImageSize CurrentListViewImageSize
      {
         get
         {
            return _currentNetworkListViewItem;
         }
      }

      /// <summary>
      /// Sets teh network image view size.
      /// </summary>
      /// <param name="size">A NetworkListViewImageSize enumeration.</param>
      public void SetListViewImageSize(NetworkListViewImageSize size)
      {
         if (_networkListView != null)
         {
            _currentNetworkListViewItem = size;
            // Layout is suspended while the images are regenerated and resumed by PerformLayout
            // below, so the view repaints once.
            _networkListView.SuspendLayout();
            if (_networkListView.LargeImageList == null)
            {
               _networkListView.LargeImageList = new ImageList();
            }
            IDevicesImagesLoaderBACnet imageLoader = new DevicesImagesLoaderBACnet();
            // The enum value is used directly as the pixel width and height, so each
            // NetworkListViewImageSize member's numeric value must be a valid icon size.
            _networkListView.LargeImageList.ImageSize = new Size((int)_currentNetworkListViewItem, (int)_currentNetworkListViewItem);
            // Stays null until the first item rebuild, so resizing before any controllers are
            // shown only changes the size of the empty image list.
            if (_cntrlrsFamilyId != null)
            {
               for (int i = 0; i < _cntrlrsFamilyId.Count; i++)
               {
                  imageLoader.CreateImageListOfFalmilyId(_cntrlrsFamilyId[i], _networkListView.LargeImageList);
               }
            }
            _networkListView.PerformLayout();
         }
      }

      /// <summary>
      /// Explores the FxProfile of the given controller.
      /// </summary>
      /// <param name="controller">The controller to explore.</param>
      public void ExploreControllerProfile(IController controller)
      {
         ExploreProfileSynchOperation syncOperation = new ExploreProfileSynchOperation(_servicesManager);
         String message = Utilities.GetTextFromKey(eLocalization.KEY_EXPLORING_PROFILE);
         _frmWaitForScan = new frmScanning(message, syncOperation, true);
         bool serviceStarted = _servicesManager.ExploreControllerProfile(controller, _frmWaitForScan.OperationServiceProgressCallBack);
         _owner.AddMessageToLogger(Utilities.GetTextFromKey(eLocalization.KEY_EXPLORE_PROFILE));
         if (serviceStarted)
         {
            _frmWaitForScan.Owner = _owner;
            _owner.Cursor = Cursors.WaitCursor;
            _frmWaitForScan.ShowDialog();
         }
      }

      /// <summary>
      /// Scans for the FxProfiles of controllers with the list.
      /// </summary>
      /// <param name="controllerList">List of controllers to scan</param>
      public void ExploreControllerProfile(IList<IController> controllerList)
      {
         List<IController> operationList = new List<IController>();
         bool include = true;
         foreach (IController controller in controllerList)
         {
            // Already explored controllers are skipped, and Fx controllers are included only when
            // operational; non-Fx unexplored ones are always included.
            include = !controller.IsProfileExplored;
            if (include && controller.IsFx())
            {
               include &= controller.IsOperational();
            }
            if (include)
            {
               operationList.Add(controller);
            }
         }
         FrmExploreProfileProgress frm = new FrmExploreProfileProgress(this, _engineManager, operationList);
         frm.Owner = Owner;
         frm.ShowDialog();
      }

      /// <summary>
      /// Defines a device watch template for the given controller.
      /// </summary>
      /// <param name="controller"></param>
      public void DefineDeviceWatchTemplate(IController controller)
      {
         // The explore is modal, so the profile is loaded before the template or watch is created;
         // if it fails, the session manager is still called.
         if (!controller.IsProfileExplored)
         {
            ExploreControllerProfile(controller);
         }
         if (_UISessionManager != null)
         {
            _UISessionManager.DefineDeviceWatchTemplate(controller);
         }
      }

      /// <summary>
      /// Adds a controller to the device watch.
      /// </summary>
      /// <param name="controller"></param>
      public void AddDeviceWatch(IController controller)
      {
         if (!controller.IsProfileExplored)
         {
            ExploreControllerProfile(controller);
         }

         if (_UISessionManager != null)
         {
            _UISessionManager.AddDeviceWatch(controller);
         }
      }

      /// <summary>
      /// Adds a list of controller to the device watch.
      /// </summary>
      /// <param name="controllerList"></param>
      public void AddDeviceWatch(List<IController> controllerList)
      {
         foreach (IController controller in controllerList)
         {
            AddDeviceWatch(controller);
         }
      }

      /// <summary>
      /// Removes a list of controllers from the device watch.
      /// </summary>
      /// <param name="controllerList"></param>
      public void RemoveDeviceWatch(List<IController> controllerList)
      {
         foreach (IController controller in controllerList)
         {
            _UISessionManager.RemoveDevice(controller);
         }
      }

      /// <summary>
      /// Launches the edit of the controller name.
      /// </summary>
      /// <param name="controller">The controller to rename.</param>
      public bool EditControllerName(IController controller)
      {
         bool result = true;
         ControllerListViewItem listViewItem = _findListViewItem(controller);
         // The lookup result is not null-checked, so the controller must already be shown in the
         // list.
         listViewItem.BeginEdit();
         return result;
      }

      /// <summary>
      /// Removes the given controller.
      /// </summary>
      /// <param name="controller">The controller to remove.</param>
      public bool RemoveController(IController controller)
      {
         bool result = true;
         // The removal is logged before the controller is removed.
         String message = Utilities.GetTextFromKey(eLocalization.KEY_REMOVE_CONOTROLLER) + " (MacAddress " + controller.MacAddress + ")";
         _owner.AddMessageToLogger(message);
         ControllerListViewItem listViewItem = _findListViewItem(controller);
         if (listViewItem != null)
         {
            _networkListView.Remove(listViewItem);
         }
         // The engine removal runs even when the controller has no item in the view.
         _networkManager.RemoveController(controller);
         return result;
      }

      /// <summary>
      /// Removes the given controllers.
      /// </summary>
      /// <param name="controllersList">A  list of controllers.</param>
      public bool RemoveController(List<IController> controllersList)
      {
         bool result = true;
         foreach (IController controller in controllersList)
         {
            result &= RemoveController(controller);
         }
         return result;
      }

      /// <summary>
      /// Removes all the controllers in the network.
      /// </summary>
      public bool RemoveAllControllers()
      {
         bool result = true;
         _owner.AddMessageToLogger(Utilities.GetTextFromKey(eLocalization.KEY_REMOVE_ALL_CONOTROLLERS));
         _networkListView.Clear();
         // The plugin is closed because its controllers are being discarded; the Unloaded handler
         // resets the flag.
         if (_p2pPlugin)
         {
            _provider.Close();
         }
         _networkManager.RemoveAllControllers();
         // Cleared so a later rebuild does not try to reselect a controller that is gone.
         _currentControllerListViewItem = null;
         return result;
      }

      /// <summary>
      /// Update the controllers status icons.
      /// </summary>
      public void UpdateControllersIcon()
      {
         foreach (IController controller in _networkManager.ControllerList())
         {
            _updateControllerIcon(controller);
         }
      }

      public IServicesManager ServicesManager
      {
         get
         {
            return _servicesManager;
         }
      }

      public MainForm Owner
      {
         get
         {
            return _owner;
         }
      }

      public void _makeGroupItem()
      {
         // With no controllers the map is empty and no groups are added, which leaves the list
         // ungrouped.
         if (_controllerGroupsMap.Count > 0)
         {
            int count = _controllerGroupsMap.Count;
            ListViewGroup[] groups = new ListViewGroup[count];
            ListViewGroup[] reverseGroups = new ListViewGroup[count];
            // CopyTo needs an array at least Count long starting at index 0; both arrays are sized
            // to exactly Count, so nothing is left null.
            _controllerGroupsMap.Values.CopyTo(groups, 0);
            for (int i = 0; i < count; i++)
            {
               // Hashtable enumeration order is not insertion order, so the groups are added in
               // the reverse of whatever order Values yields; the group order on screen depends on
               // the table's internal bucket order.
               reverseGroups[(count - 1) - i] = groups[i];
            }
            _networkListView.Groups.AddRange(reverseGroups);
         }
      }

      /// <summary>
      /// Initializes the UI.
      /// </summary>
      protected void _initUI()
      {
         _currentNetworkListViewItem = NetworkListViewImageSize.eMedium;
         _networkListView = new DoubleBufferListView();
         _networkListView.HeaderStyle = ColumnHeaderStyle.None;
         _networkListView.FullRowSelect = true;
         _networkListView.Dock = DockStyle.Fill;
         _networkListView.View = View.LargeIcon;
         _networkListView.LargeImageList = new ImageList();
         _networkListView.LargeImageList.ImageSize = new Size((int)_currentNetworkListViewItem, (int)_currentNetworkListViewItem);
         _networkListView.Enabled = true;
         _networkListView.ShowItemToolTips = true;
         _networkListView.HideSelection = true;
         _networkListView.MultiSelect = true;
         _networkListView.LabelEdit = true;
         _networkListView.MouseUp += new MouseEventHandler(_networkListView_MouseUp);
         _networkListView.KeyUp += new KeyEventHandler(_networkListView_KeyUp);
         _networkListView.AfterLabelEdit += new LabelEditEventHandler(_networkListView_AfterLabelEdit);
         _layoutManager.AddWindowBase(eWindowIDs.KEY_WIN_NETWORK_VIEW.ToString(), 0, _networkListView, eDimension.Percentage_20, eDimension.Percentage_20);
      }

      /// <summary>
      /// Event received when the scan is completed.
      /// </summary>
      /// <param name="sender">The object.</param>
      /// <param name="e">The event.</param>
      private void _scanCompletedEvent(Object sender, EngineEventArgs e)
      {
         _owner.Cursor = Cursors.Default;
         // The wait form is closed only on success; on a failed status it stays visible and the
         // cursor is still reset.
         if (_frmWaitForScan != null && _frmWaitForScan.Visible && e.OperationStatus == OperationStatus.eSuccess)
         {
            _frmWaitForScan.Close();
            _frmWaitForScan = null;
            // Assumes the scan event is always a NetworkEventArgs; any other subtype would make
            // networkEvent null.
            NetworkEventArgs networkEvent = e as NetworkEventArgs;
            if (networkEvent.NetworkOperation == NetworkOperation.eControllerScanCompletedDevicesFound)
            {
               _makeUIControllerItems();
               _networkListView.PerformLayout();
            }
            else
            {
               FrmScanReport frm = new FrmScanReport(this._networkManager.NetworkParams.Clone());
               frm.ShowDialog();
            }
         }
      }

      /// <summary>
      /// Event received when an explore profile event has occured.
      /// </summary>
      /// <param name="sender">The subject of the event.</param>
      /// <param name="e">The event.</param>
      private void _exploreProfileEvent(Object sender, ExploreProfileArgs e)
      {
         _owner.Cursor = Cursors.Default;
         // Only a profile explore this class itself started closes the form; an explore launched
         // elsewhere shows no report here.
         if (_frmWaitForScan != null && _frmWaitForScan.Visible)
         {
            _frmWaitForScan.Close();
            _frmWaitForScan = null;
            if (e.OperationStatus == OperationStatus.eError)
            {
               String reportHeader = _resourcesManager.GetTextFromKey(eLocalization.KEY_BACNET_EXPLORE_PROFILE_REPORT);
               // The failure report names the network manager's current controller, not
               // necessarily the one that was being explored.
               String control = _resourcesManager.GetTextFromKey(eLocalization.KEY_CONTROLLER_NAME) + ": " + _networkManager.CurrentController().Name;
               String message = _resourcesManager.GetTextFromKey(eLocalization.KEY_EXPLORE_PROFILE_FAILED);
               FrmOperationReport frm = new FrmOperationReport(reportHeader, control, message, e.ExploreProfileReport.ToString());
               frm.ShowDialog();
            }
         }
      }

      /// <summary>
      /// Event received when the controller status has changed.
      /// </summary>
      /// <param name="sender">The subject of the event.</param>
      /// <param name="e">The event.</param>
      private void _controllerStatusEvent(Object sender, NetworkEventArgs e)
      {
         // Only the first controller in the event's list is refreshed; the list must hold at least
         // one entry.
         IController controller = e.controllerList[0];
         _updateControllerIcon(controller);
      }

      /// <summary>
      /// Event received when a service has completed.
      /// </summary>
      /// <param name="sender">The subject of the event.</param>
      /// <param name="e">The event.</param>
      private void _serviceCompletedEvent(Object sender, ServiceEventArgs e)
      {
         // P2P completions are ignored once the plugin is already open, which prevents a second
         // load.
         if (e.type == ServiceType.eReadP2PInfos && !_p2pPlugin)
         {
            // Closes the wait form.
            if (_frmWaitForScan != null && _frmWaitForScan.Visible)
            {
               _frmWaitForScan.Close();
               _frmWaitForScan = null;
            }
            if (e.OperationStatus == OperationStatus.eSuccess)
            {
               _lanchAndShowP2Pplugin();
            }
         }
      }

      /// <summary>
      /// Event received when the status of the connection changes.
      /// </summary>
      /// <param name="sender">The object and the subject of the event.</param>
      /// <param name="e">The event.</param>
      private void _connectionStatusChangeEvent(Object sender, JALBERIO.FXCommProBacNet.Engine.Connection.ConnectionEventArgs e)
      {
         _isConnectionOpen = e.ConnectionStatus;
         // On disconnect every controller is removed from the view and the engine, and the plugin
         // is closed.
         if (!e.ConnectionStatus)
         {
            // Connectio to the network is closed - remove all ftom UI.
            RemoveAllControllers();
         }
      }

      /// <summary>
      /// Event received when the session is loaded.
      /// </summary>
      /// <param name="sender">Subject of the event.</param>
      /// <param name="e">The event.</param>
      private void _SerializeSessionEvent(Object sender, SerializeEventArgs e)
      {
         if (e.SerializeOperationStatus == SerializeOperationStatus.eSuccess)
         {
            _makeUIControllerItems();
         }
      }

      private void _lanchAndShowP2Pplugin()
      {
         try
         {
            // Only a missing file is caught; any other load exception propagates to the caller and
            // leaves the flag false.
            _provider.Load(Application.Properties.Settings.Default.P2P_PLUGIN_PATH, false, new Object[] { _servicesManager });
            // The flag is written here without the lock that IsP2PPluginOpen takes.
            _p2pPlugin = true;
         }
         catch (System.IO.FileNotFoundException ex)
         {
            MessageBox.Show(ex.Message, "Launch P2P Plugin Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            _p2pPlugin = false;
         }
      } 

      /// <summary>
      /// Create the controller items.
      /// </summary>
      private void _makeUIControllerItems()
      {
         IController selectedcontroller = null;
         UInt16 familyId = 0xFFFF;
         if (_currentControllerListViewItem != null)
         {
            selectedcontroller = _currentControllerListViewItem.Controller;
         }
         // Clear drops items, groups and columns, so the groups must be rebuilt after it, and the
         // old selection is captured first because the item it pointed to is discarded here.
         _networkListView.Clear();
         _currentControllerListViewItem = null;
         _createListViewGroupsMap();
         _makeGroupItem();
         IEnumerable<IController> controllerList = _networkManager.ControllerList();
         _cntrlrsFamilyId = new List<UInt16>();
         foreach (IController controller in controllerList)
         {

            // Guards against adding the same controller twice if ControllerList returns it more
            // than once; the search is linear, so a rebuild costs about n squared comparisons.
            if (_findListViewItem(controller) == null)
            {
               ControllerListViewItem listViewItem = new ControllerListViewItem(controller);
               IDevicesImagesLoaderBACnet imageLoader = new DevicesImagesLoaderBACnet();
               listViewItem.Tag = controller;
               // The group key is the network number as a string, the same key used when the map
               // was built; for example controllers on network 5 all land in the group keyed "5".
               listViewItem.Group = (ListViewGroup)_controllerGroupsMap[controller.NetworkNumber.ToString()];
               // Reset on each pass so a non-Fx controller never keeps the family id of the Fx
               // controller before it.
               familyId = 0xFFFF;
               if (controller.IsFx())
               {
                  familyId = ((IFxController)controller).FamilyID;
               }
               imageLoader.CreateImageListOfFalmilyId(familyId, _networkListView.LargeImageList);
               // Family ids are kept, one per item and with repeats, so that SetListViewImageSize
               // can rebuild the images at a new size.
               _cntrlrsFamilyId.Add(familyId);
               _networkListView.Items.Add(listViewItem);
               // The image status is set after the item is added, because the image list was
               // filled just above for this family.
               listViewItem.UpdateImageStatus(controller.NetworkStatus);
            }
         }
         // The previously selected controller is looked up again after the rebuild, so the current
         // item survives a refresh only if that controller is still in the list; otherwise it
         // stays null.
         _currentControllerListViewItem = _findListViewItem(selectedcontroller);
      }

      /// <summary>
      /// Rests the controller image to the controller's status.
      /// </summary>
      /// <param name="controller">The controller</param>
      private void _updateControllerIcon(IController controller)
      {
         // Controller status events can arrive off the UI thread; Invoke marshals the call back
         // onto it and blocks until it finishes, because ListView items may only be touched from
         // the creating thread.
         if (_networkListView.InvokeRequired)
         {
            UpdateControllerIconCallBack callBack = new UpdateControllerIconCallBack(_updateControllerIcon);
            _networkListView.Invoke(callBack, new Object[] { controller});
         }
         else
         {
            // Every item that matches is updated, so duplicates would all follow the status.
            foreach (ControllerListViewItem item in _networkListView.Items)
            {
               if (item.Controller == controller)
               {
                  item.UpdateImageStatus(controller.NetworkStatus);
               }
            }
         }
      }
      
      /// <summary>
      /// Event received when the mouse is up.
      /// </summary>
      /// <param name="sender">The origin of the event.</param>
      /// <param name="e">The event.</param>
      private void _networkListView_MouseUp(Object sender, MouseEventArgs e)
      {
         ListView.SelectedListViewItemCollection selectedItems = _networkListView.SelectedItems;
         // Clicking on an item clears any tree-driven highlight; clicking empty space keeps it.
         if (_networkListView.GetItemAt(e.X, e.Y) != null)
         {
            _resetHighlightedController();
         }
         // Only the first selected item becomes current, even when several are selected.
         if (selectedItems.Count > 0 && selectedItems[0] is ControllerListViewItem)
         {
            _currentControllerListViewItem = selectedItems[0] as ControllerListViewItem;
            _performeControllerSelection(_currentControllerListViewItem);
         }
         if (e.Button == MouseButtons.Right)
         {
            _handleContextMenu(sender);
         }
      }

      /// <summary>
      /// Fires when a key is pressed.
      /// </summary>
      /// <param name="sender">The listview control.</param>
      /// <param name="e">The key event argument.</param>
      private void _networkListView_KeyUp(Object sender, KeyEventArgs e)
      {
         if (e.KeyValue == (Int32)Keys.Delete)
         {
            // Removing a controller here also removes it from the engine, not only from the view.
            List<IController> devices = _getSelectedDevice();
            for (int i = 0; i < devices.Count; i++)
            {
               RemoveController(devices[i]);
            }
         }
         else if (e.KeyData == Keys.Up || e.KeyData == Keys.Down || e.KeyData == Keys.Left || e.KeyData == Keys.Right)
         {
            ListView.SelectedListViewItemCollection selectedItems = _networkListView.SelectedItems;
            if (selectedItems.Count == 1 && selectedItems[0] is ControllerListViewItem)
            {
               _currentControllerListViewItem = selectedItems[0] as ControllerListViewItem;
               _performeControllerSelection(_currentControllerListViewItem);
            }
         }
      }

      void _networkListView_AfterLabelEdit(Object sender, LabelEditEventArgs e)
      {
         // The edited item is renamed: a click elsewhere that ends the edit may have made another
         // controller current. A label of null is an edit that changed nothing.
         if (e.Label == null)
         {
            return;
         }
         ControllerListViewItem item = (ControllerListViewItem)_networkListView.Items[e.Item];
         item.ChangeControllerName(e.Label);
         if (ControllerNameChangedEvent != null)
         {
            ControllerNameChangedEvent(this, new NetworkEventArgs(item.Controller, NetworkOperation.eControllerSelection, OperationStatus.eSuccess));
         }
      }

      /// <summary>
      /// Hightlights the controller. Called when a component is selected in the network tree.
      /// </summary>
      /// <param name="controller"></param>
      public void HighlightControllerHandler(Object sender, ObjectBaseEventArgs e)
      {
         IController controller = e.Object.Owner;
         _resetHighlightedController();
         foreach (ControllerListViewItem item in _networkListView.Items)
         {
            if (item.Controller == controller)
            {
               item.EnsureVisible();
               // LightSteelBlue marks the highlight, and _resetHighlightedController matches on
               // this same colour, so the two must stay in step.
               item.BackColor = Color.LightSteelBlue;
               // Select it if needed.
               if (_networkManager.CurrentController() != controller)
               {
                  _networkManager.SelectController(controller);
               }
            }
         }  
      }

      /// <summary>
      /// Returns the backcolor to the default background color.
      /// </summary>
      private void _resetHighlightedController()
      {
         foreach (ControllerListViewItem item in _networkListView.Items)
         {
            if (item.BackColor == Color.LightSteelBlue)
            {
               item.BackColor = SystemColors.Window;
            }
         }
      }

      /// <summary>
      /// Processes the controller selction.
      /// </summary>
      /// <param name="itemUI">The selected controller.</param>
      /// <returns>True if the action succeeded, False otherwise.</returns>
      private bool _performeControllerSelection(ControllerListViewItem itemUI)
      {
         bool result = false;
         // Uses the current item field rather than the itemUI parameter; callers always pass that
         // same field.
         IController selectedControllerInUI = _currentControllerListViewItem.Controller;
         _networkManager.SelectController(selectedControllerInUI);
         result = true;
         return result;
      }

      /// <summary>
      /// Called by the main UI when the context menu strip needs to be opened.
      /// </summary>
      /// <param name="sender">The sender object.</param>
      private void _handleContextMenu(Object sender)
      {
         List<IController> list = _getSelectedDevice();
         CommProContextMenu contextMenu = null;
         // With any controller selected, the controller menu is shown; otherwise the network-wide
         // menu is shown.
         if (list.Count > 0)
         {
            contextMenu = new ControllerContextMenu(this, _engineManager, true, list, new LoggerCallback(_owner.AddMessageToLogger));
         }
         else
         {
            contextMenu = new NetworkContextMenu(this, new LoggerCallback(_owner.AddMessageToLogger));
         }
         contextMenu.Show();
      }

      private ControllerListViewItem _findListViewItem(IController controller)
      {
         ControllerListViewItem target = null;
         foreach (ListViewItem item in _networkListView.Items)
         {
            if (item is ControllerListViewItem)
            {
               ControllerListViewItem itemUI = item as ControllerListViewItem;
               if (itemUI.Controller == controller)
               {
                  target = itemUI;
                  break;
               }
            }
         }
         return target;
      }

      /// <summary>
      /// Returns the seclected devices.
      /// </summary>
      /// <returns>The controllers of the selected items.</returns>
      private List<IController> _getSelectedDevice()
      {
         List<IController> devices = new List<IController>();
         ListView.SelectedListViewItemCollection selectedItems = _networkListView.SelectedItems;
         foreach (ListViewItem item in selectedItems)
         {
            if (item is ControllerListViewItem)
            {
               ControllerListViewItem itemUI = item as ControllerListViewItem;
               devices.Add(itemUI.Controller);
            }
         }
         return devices;
      }

      /// <summary>
      /// Creates the listview groups for each controller NetworkNumber.
      /// </summary>
      private void _createListViewGroupsMap()
      {
         _controllerGroupsMap.Clear();
         List<String> group = new List<String>();
         String networkNumber = null;
         foreach (IController controller in _networkManager.ControllerList())
         {
            
            networkNumber = controller.NetworkNumber.ToString();
            // The list keeps the network numbers in first-seen order and without duplicates, so
            // Add below cannot hit a duplicate key.
            if (!group.Contains(networkNumber))
            {
               group.Add(networkNumber);
            }
         }
         String stringNetworkNr;
         foreach (String number in group)
         {
            // The group label is the localized prefix followed by the number, for example the
            // prefix text then "5" for network 5.
            stringNetworkNr = BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_DNET) + number;
            _controllerGroupsMap.Add(number, new ListViewGroup(stringNetworkNr, HorizontalAlignment.Left));
         }
      }

      private void _p2pPluginUnloaded(Object sender, EventArgs e)
      {
         // Set by the provider when the plugin unloads, so LaunchP2PPlugin can open it again.
         _p2pPlugin = false;
      }
   }
}
