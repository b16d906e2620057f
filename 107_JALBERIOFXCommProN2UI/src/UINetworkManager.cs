/*
 * Shows the devices reachable over the active connection in a two-tab DotNetBar tab control: one
 * list view for devices on the direct interface and one for the subnet behind a master device. The
 * tab control is registered with the layout manager at construction. Both list views share one
 * ImageList and one set of handlers, and each handler works on whichever view belongs to the
 * selected tab. Key presses, context-menu choices, label edits and device status changes are
 * passed to the host through PerformOperationEvent, and single selections through
 * SelectedItemEvent. Closing a group unregisters each item's events, removes its device from the
 * client and disposes it before the items are cleared.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Resources;
using System.Drawing;

using JALBERIO.UI.Controls;
using JALBERIO.CommPro;
using JALBERIO.CommPro.UI;
using JALBERIO.CommPro.UI.Layout;
using JALBERIO.CommPro.UI.Device;

using JALBERIO.FXCommProN2.UI.Properties;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;

using JALBERIO.FXCommProN2.UI.Graphics;
using DevComponents.DotNetBar;
using JALBERIO.UI;
using JALBERIO.UI.Editors;

namespace JALBERIO.FXCommProN2.UI
{
    public class UINetworkManager
    {
        /// <summary>
        /// Indexes into _TabCtrl.Tabs; they match the order in which CreateTabControl adds the two
        /// pages.
        /// </summary>
        private enum eTabs
        {
            Devices      = 0,
            SubNetDevices  = 1
        }
        /// <summary>
        /// Resource key whose text is put in front of a device's N2 address to form an item's
        /// tooltip.
        /// </summary>
        private const string KEY_TOOLTIP_DEVICE_TYPE = "KEY_TOOLTIP_DEVICE_ADDRESS";
        /// <summary>
        /// Used both as a resource key and as the tab name; handlers compare the selected tab's
        /// Name with it to tell the devices tab from the subnet tab.
        /// </summary>
        private const string KEY_DEVICES = "KEY_DEVICES";
        private const string KEY_SUBNET = "KEY_SUBNET";
        
        private const string SUBNET_LV_NAME = "SubnetLV";
        private const string DEVICE_LV_NAME = "DeviceLV";

        /// <summary>
        /// Starting width and height in pixels of the square list view icons, used until the icon
        /// size is changed.
        /// </summary>
        private const int   DEFAULT_ICO_DIMENSION = 48;
        
        private TabCreatorHepler    _TabCreator;
        private DevComponents.DotNetBar.TabControl _TabCtrl;
        private DoubleBufferListView _lvDeviceView  = null;
        private DoubleBufferListView _lvSubnetView  = null;

        private ResourceManager     _rsM;
        private ImageList           _deviceImageList = null;
        
        private NetworkManagerCommProContextMenu _cmListViewOperations = null;

        private ImageListBuilder _ilBuilder;
        /// <summary>
        /// Static, so it is shared by every instance of this class. FireReadEvent sets it on each
        /// single selection, and label edits rename this item's device.
        /// </summary>
        private static DeviceListViewItem _previousDevice;
        /// <summary>
        /// Static like _previousDevice; it holds the item that the last single selection chose.
        /// </summary>
        private static DeviceListViewItem _currentDevice;
        private Thread t;
        /// <summary>
        /// Set by FireReadEvent and read after the worker thread has been joined, to decide whether
        /// SelectedItemEvent is raised.
        /// </summary>
        private bool canFireSelect;

        /// <summary>
        /// When false, a device that reports Online through a status change also triggers a
        /// CloseConnection request. It is passed on to both context menus.
        /// </summary>
        private bool              _bMultiDeviceSupported;
        /// <summary>
        /// Right-click menus stay off until the host sets EnableContextMenu.
        /// </summary>
        private bool              _contextMenuEnabled;
        
        private IN2Client               _client;

        private int                     _DeviceIcoSize;
        private int                     _SubNetIcoSize;

        private LogThisMessageCallback  _LogThisMessage;
        private EnableNetworkButtonCallback _EnableNetworkButtonDelegate;
        
        // Event handling that the main app must know -------------------------------

        // from the networkView to the UI
        public event SelectedItemHandler      SelectedItemEvent;

        // from networkviews to main
        public event UIOperationHandler PerformOperationEvent;

        /// <summary>
        /// Lets _BlankItem re-invoke itself on the list view's UI thread.
        /// </summary>
        private delegate bool BlankItemCallback(ListView lv);
        /// <summary>
        /// Lets _HighlightItem re-invoke itself on the list view's UI thread.
        /// </summary>
        private delegate bool HighlightItemCallback(ListView lv, ICommProN2Point point);

        /// <summary>
        /// Subnet devices in the order they were added. _FillUpDeviceImageList uses it to reload
        /// their images, and CloseSubnetGroup clears it.
        /// </summary>
        private List<IN2Device>                 _discoveredDevices;
        private IUIWatchTemplateManager                _uiWatchTemplateMngr;
        private bool _enableIomAppDownload;

        /// <summary>
        /// UINetworkManager Constructor
        /// </summary>
        public UINetworkManager(Size                        actualScreenSize, 
                                LayoutManager               layMan, 
                                ResourceManager             rsm, 
                                IN2Client                   Client,
                                ImageListBuilder            ilBuilder, 
                                LogThisMessageCallback      LogThisMessage,
                                EnableNetworkButtonCallback EnableNetworkButtonDelegate,
                                bool enableIomAppDownload)
        {
            // The tab control and list views must exist before the layout manager receives
            // _TabCtrl, so CreateTabControl runs before AddWindowBase.
            _rsM = rsm;
            _enableIomAppDownload = enableIomAppDownload;
            _bMultiDeviceSupported = true;
            _contextMenuEnabled = false;

            _client              = Client;
            _ilBuilder           = ilBuilder;
            _DeviceIcoSize       = DEFAULT_ICO_DIMENSION;
            _SubNetIcoSize       = DEFAULT_ICO_DIMENSION;

            _LogThisMessage      = LogThisMessage;

            _EnableNetworkButtonDelegate = EnableNetworkButtonDelegate;
            
            CreateTabControl();
            
            _discoveredDevices = new List<IN2Device>();

            // Add the tab ctrl to the layout manager
            layMan.AddWindowBase(eWindowIDs.KEY_WIN_DEVICE_VIEW.ToString(), 
                                 0, 
                                 _TabCtrl, 
                                 (eDimension)65,
                                 (eDimension)25);
        }

        #region Lisview operation events
        /// <summary>
        /// Ctrl+A selects every item in the active view. The Delete key and key value 113 raise
        /// DeviceRemove and DeviceRename with no device list, so subscribers have to work out the
        /// targets themselves, for example from SelectedDevices.
        /// </summary>
        void _lvDeviceView_KeyUp(object sender, KeyEventArgs e)
        {
            bool bCtrl = e.Control;
            ListView lvActiveView = _GetActiveListView();
            if(bCtrl && e.KeyCode == Keys.A)
            {
                for (int i = 0; i < lvActiveView.Items.Count; i++)
                {
                    lvActiveView.Items[i].Selected = true;
                }
                return;
            }
            
            // is a Del key?
            if (e.KeyValue == 46)
            {
                if (PerformOperationEvent != null)
                {
                    UIOperationEventArgs oea = new UIOperationEventArgs(eUIOperationType.DeviceRemove);
                    
                    PerformOperationEvent(this, oea);
                }
                return;
            }
            else if (e.KeyValue == 113)
            {
                if (PerformOperationEvent != null)
                {
                    UIOperationEventArgs oea = new UIOperationEventArgs(eUIOperationType.DeviceRename);
                    
                    PerformOperationEvent(this, oea);
                }
            }

        }

        /// <summary>
        /// Clears the selection of the active view whenever either list view loses focus, so a
        /// later selection of the same item raises SelectedIndexChanged again.
        /// </summary>
        void _lvDeviceView_LostFocus(object sender, EventArgs e)
        {
            ListView lvActiveView = _GetActiveListView();
            ListView.ListViewItemCollection lvic2 = lvActiveView.Items;
            foreach (ListViewItem lvi in lvic2)
            {
                if (lvi.Selected)
                {
                    lvi.Selected = false;
                }
            }
        }

        /// <summary>
        /// Acts only when exactly one DeviceListViewItem is selected. A worker thread runs
        /// FireReadEvent and is joined at once, so the UI thread waits at least its 50 ms sleep.
        /// canFireSelect is set by then, and stays true unless _currentDevice changed during the
        /// sleep. The subscriber then receives a one-element list holding the item's device.
        /// </summary>
        void _lvDeviceView_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ListView.SelectedListViewItemCollection lvic;
            ListView lvActiveView = _GetActiveListView();
            lvic = lvActiveView.SelectedItems;

            if (lvic.Count == 1 && lvic[0] is DeviceListViewItem)
            {
                _currentDevice = (DeviceListViewItem)lvic[0];
                t = new Thread(new ParameterizedThreadStart(FireReadEvent));
                t.Start(_currentDevice);
                t.Join();
                if(canFireSelect && SelectedItemEvent != null)
                {
                    List<ICommProN2Item> selectedItems = new List<ICommProN2Item>();
                    selectedItems.Add(_currentDevice.N2Device);
                    SelectedItemEventArgs ssia = new SelectedItemEventArgs(selectedItems);
                    SelectedItemEvent(this, ssia);
                }
            }
        }
        
        /// <summary>
        /// The menu opens only on right-button release, and only after the host has turned menus on
        /// through EnableContextMenu.
        /// </summary>
        void _lvDeviceView_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right && _contextMenuEnabled)
            {
                _HandleContextMenu(sender);
            }
        }

        /// <summary>
        /// Renames the device of _previousDevice, the item last chosen by a single selection, and
        /// not necessarily the item whose label was edited.
        /// </summary>
        void _lvDeviceView_AfterLabelEdit(object sender, LabelEditEventArgs e)
        {
            _ChangeN2DeviceName(_previousDevice, e);
        }

        /// <summary>
        /// The Network button is enabled only when the new tab's Name is KEY_DEVICES. It is
        /// disabled for the subnet tab, and nothing is done when no delegate was supplied.
        /// </summary>
        void _TabCtrl_SelectedTabChanged(object sender, TabStripTabChangedEventArgs e)
        {
            // Enable Network button only if() the devices tab is selected
            bool enabled = false;

            if (e.NewTab.Name.Equals(KEY_DEVICES))
            {
                enabled = true;
            }
            if (_EnableNetworkButtonDelegate != null)
            {
                _EnableNetworkButtonDelegate(enabled);
            }
        }
        #endregion

        #region public functions
        //------------------------------------
        /// <summary>
        /// Set image Size
        /// </summary>
        public void SetImageSize(int icoDim)
        {
            // Resizes the icons of both list views, because they share one ImageList.
            _FillUpDeviceImageList(icoDim);
        }

        /// <summary>
        /// Method to set the view mode to Details or back to what it was before the Details
        /// @since 11.03.16
        /// </summary>
        public void SetViewModeDetails(View viewMode)
        {
            // Affects only the devices list view. The subnet view keeps its own View.
            _lvDeviceView.View = viewMode;
            _lvDeviceView.Sort();
        }

        /// <summary>
        /// Set image Size
        /// </summary>
        public int ImageSize
        {
            get
            {
                // The width alone gives the icon size, because _FillUpDeviceImageList always sets
                // a square size (IcoDim by IcoDim).
                return _lvDeviceView.LargeImageList.ImageSize.Width;
            }
            // "set" method removed to be read only
        }

        /// <summary>
        /// Method to get the view mode
        /// @since 11.03.16
        /// </summary>
        public View ViewMode
        {
            get
            {
                return _lvDeviceView.View;
            }
            // "set" method removed to be read only
        }
        //------------------------------------
        #endregion

        #region create Tab functions
        private void CreateTabControl()
        {
            // The image list is created only after both pages are added. _FillUpDeviceImageList
            // then assigns it to both list views as LargeImageList.
            _TabCreator = new TabCreatorHepler(_rsM);
            _TabCtrl = _TabCreator.GetDotNetBarTabControl();
            _TabCtrl.SelectedTabChanged += new TabStrip.SelectedTabChangedEventHandler(_TabCtrl_SelectedTabChanged);

            _lvDeviceView = new DoubleBufferListView();
            _lvSubnetView = new DoubleBufferListView();

            AddTabPageWithListView(_TabCtrl, KEY_DEVICES, _lvDeviceView, Resources.DeviceIco, true, true);
            // The subnet page is added with Visible false, so its list view starts disabled until
            // AddSubnet turns it on.
            AddTabPageWithListView(_TabCtrl, KEY_SUBNET,  _lvSubnetView, Resources.NetDevIco, true, false);
            _lvDeviceView.Name = DEVICE_LV_NAME;
            _lvSubnetView.Name = SUBNET_LV_NAME;

            _deviceImageList = new ImageList();
            _FillUpDeviceImageList(_DeviceIcoSize);
        }

        /// <summary>
        /// Gives the list view its fill docking, editable labels, large icons and tooltips, and
        /// connects it to the shared handlers. The Visible flag also sets the list view's Enabled
        /// state. EnableContextMenu is accepted but not read here.
        /// </summary>
        private void AddTabPageWithListView(DevComponents.DotNetBar.TabControl TabControl, string TabPageName, 
                                            ListView ListViewInsidePage, Icon TabIcon, 
                                            bool EnableContextMenu, bool Visible)
        {
            ListViewInsidePage.Dock             = DockStyle.Fill;
            ListViewInsidePage.LabelEdit        = true;
            ListViewInsidePage.View             = System.Windows.Forms.View.LargeIcon;
            ListViewInsidePage.ShowItemToolTips = true;
            ListViewInsidePage.LargeImageList   = _deviceImageList;
            ListViewInsidePage.Enabled          = Visible;

            ListViewInsidePage.MouseUp                  += new MouseEventHandler(_lvDeviceView_MouseUp);
            ListViewInsidePage.SelectedIndexChanged     += new EventHandler(_lvDeviceView_SelectedIndexChanged);
            ListViewInsidePage.AfterLabelEdit           += new LabelEditEventHandler(_lvDeviceView_AfterLabelEdit);
            ListViewInsidePage.LostFocus                += new EventHandler(_lvDeviceView_LostFocus);
            ListViewInsidePage.KeyUp                    += new KeyEventHandler(_lvDeviceView_KeyUp);
            
            _TabCreator.AddTabPage(TabPageName, TabPageName, TabIcon, ListViewInsidePage, Visible);
        }
        #endregion
        
        #region Interface and Slave subnet methods
        /// <summary>
        /// Add a netiface either N2Direct Port or Modem
        /// </summary>
        public void AddInterface(IN2NetworkInterface    iface, 
                                 ConnectionType         connType)
        {
            // A connection type not listed below leaves connName empty, so the tab text then
            // starts with the "on" text.
            string connName = string.Empty;

            switch (connType)
            {
                case ConnectionType.DialUpConnection:
                    {
                        connName = Utils.GetTextFromKey(_rsM, "KEY_CONNFRM_LBENTERNUMBER");
                        break;
                    }
                case ConnectionType.DirectConnection:
                    {
                        connName = Utils.GetTextFromKey(_rsM, "KEY_CONNFRM_CONNTYPE_DIRCONN");
                        break;
                    }
                case ConnectionType.DisplayRemoteConnection:
                    {
                        connName = Utils.GetTextFromKey(_rsM, "KEY_CONNFRM_CONNTYPE_DISPLAY");
                        break;
                    }
                case ConnectionType.N2Connection:
                    {
                        connName = Utils.GetTextFromKey(_rsM, "KEY_CONNFRM_CONNTYPE_N2CONN");
                        break;
                    }
            }
            // For an interface named COM1 at 38400 baud, the text is the connection-type text, the
            // "on" text, then "COM1 (38400)".
            string tabName = connName + Utils.GetTextFromKey(_rsM, "KEY_NETVIEW_ON") + iface.Name + " (" + iface.RuntimeBaudRate.ToString() + ")";

            _TabCtrl.Tabs[(int)eTabs.Devices].Visible = true;
            _TabCtrl.Tabs[(int)eTabs.Devices].Text = tabName;
        }

        /// <summary>
        /// Add a subnet item to the App and select it to see the N2Openinformations
        /// </summary>
        public void AddSubnet(IFxMasterDevice device)
        {
            // Enables and shows the subnet list view and shows its tab in one chained assignment.
            // The tab text is the master device's name, a space, then the localized subnet text.
            _lvSubnetView.Enabled = _lvSubnetView.Visible = _TabCtrl.Tabs[(int)eTabs.SubNetDevices].Visible = true;
            string tabName = device.Name + " " + Utils.GetTextFromKey(_rsM, KEY_SUBNET);
            _TabCtrl.Tabs[(int)eTabs.SubNetDevices].Visible = true;
            _TabCtrl.Tabs[(int)eTabs.SubNetDevices].Text = tabName;
        }

        /// <summary>
        /// Close a group of N2Devices
        /// </summary>
        public void CloseInterfaceGroup()
        {
            // Only items whose device is non-null are released: their item events are unregistered
            // first, then the device is removed from the client and disposed. The tab remains
            // visible and only its icon and text go back to the defaults.
            for (int op=0; op < _lvDeviceView.Items.Count; op++)
            {
                if (_lvDeviceView.Items[op] is DeviceListViewItem)
                {
                    IN2Device device = ((DeviceListViewItem)this._lvDeviceView.Items[op]).N2Device;
                    if (device != null)
                    {
                        ((DeviceListViewItem)this._lvDeviceView.Items[op]).UnregisterEvents();
                        _client.RemoveDevice(device);
                        device.Dispose();
                    }
                }
            }
            _lvDeviceView.Items.Clear();

            _TabCtrl.Tabs[(int)eTabs.Devices].Icon        = Resources.DeviceIco;
            _TabCtrl.Tabs[(int)eTabs.Devices].Text        = Utils.GetTextFromKey(_rsM, KEY_DEVICES);
        }

        /// <summary>
        /// Releases subnet devices like CloseInterfaceGroup. It also empties _discoveredDevices,
        /// then disables and hides the subnet view and its tab.
        /// </summary>
        public void CloseSubnetGroup()
        {
            for (int op=0; op < this._lvSubnetView.Items.Count; op++)
            {
                if (this._lvSubnetView.Items[op] is DeviceListViewItem)
                {
                    IN2Device device = ((DeviceListViewItem)this._lvSubnetView.Items[op]).N2Device;
                    if (device != null)
                    {
                        ((DeviceListViewItem)this._lvSubnetView.Items[op]).UnregisterEvents();
                        _client.RemoveDevice(device);
                        device.Dispose();
                    }
                }
            }
            _discoveredDevices.Clear();
            _lvSubnetView.Items.Clear();
            _lvSubnetView.Enabled = _lvSubnetView.Visible = _TabCtrl.Tabs[(int)eTabs.SubNetDevices].Visible = false;
        }
        #endregion

        /// <summary>
        /// Formats the ID as four lowercase hex digits, high byte first, each byte padded to two
        /// digits. For 0x1A05, 6661 / 256 = 26 gives "1a" and 6661 % 256 = 5 gives "05", so the
        /// result is "1a05".
        /// </summary>
        private string FamilyIDToString(ushort familyID)
        {
            StringBuilder familyStr = new StringBuilder();
            string firtsHalf = Convert.ToString(familyID / 256, 16);
            string secondHalf = Convert.ToString(familyID % 256, 16);
            
            familyStr.AppendFormat("{0}{1}", firtsHalf.PadLeft(2, '0'), secondHalf.PadLeft(2, '0'));

            return familyStr.ToString();
        }

        /// <summary>
        /// AddDeviceItem
        /// </summary>
        public void AddDeviceItem(IN2Device device)
        {
            string sDeviceType = device.Name.ToString(); 
            sDeviceType = sDeviceType.Split(' ')[0];
            
            IDevicesImagesLoaderN2 ilEctNx = new DevicesImagesLoaderN2();

            // Loads the images for this device family into the shared image list, then takes the
            // index of the image for the eNone state.
            ilEctNx.CreateImageListOfFalmilyId(device.NetworkDevice.FamilyID, _deviceImageList);
            int deviceImageIndex = ilEctNx.GetIndexOfImageState(device.NetworkDevice.FamilyID, 
                                                                _deviceImageList, 
                                                                eDevicesStates.eNone);

            // _DeviceHasChangedStatus is handed to the item so that the item's status changes come
            // back here and go on to the host.
            DeviceListViewItem dlvi = new DeviceListViewItem(device, deviceImageIndex, _DeviceHasChangedStatus);
            dlvi.ToolTipText = Utils.GetTextFromKey(_rsM, KEY_TOOLTIP_DEVICE_TYPE) + dlvi.N2Device.N2Address;
            _lvDeviceView.Items.Add(dlvi);
            // SetIndexes is called only after the item is in the list view.
            dlvi.SetIndexes();

            // This force the event Selected
            dlvi.Selected = true;
            // The new item ends up unselected.
            dlvi.Selected = false;

            // Switching to the devices tab raises SelectedTabChanged if the tab changes, and that
            // enables the Network button.
            _TabCtrl.SelectedTabIndex = (int)eTabs.Devices;
        }

        public void AddSubNetDeviceItem(IN2Device device)
        {
            // Recording the device lets _FillUpDeviceImageList reload its family images after an
            // icon resize, and makes it available through DiscoveredDevices.
            _discoveredDevices.Add(device);

            string sDeviceType = device.Name.ToString(); 
            sDeviceType = sDeviceType.Split(' ')[0];
            
            IDevicesImagesLoaderN2 ilEctNx = new DevicesImagesLoaderN2();

            ilEctNx.CreateImageListOfFalmilyId(device.NetworkDevice.FamilyID, _deviceImageList);
            int deviceImageIndex = ilEctNx.GetIndexOfImageState(device.NetworkDevice.FamilyID, 
                                                                _deviceImageList, 
                                                                eDevicesStates.eNone);

            DeviceListViewItem dlvi = new DeviceListViewItem(device, deviceImageIndex, _DeviceHasChangedStatus);
            dlvi.ToolTipText = Utils.GetTextFromKey(_rsM, KEY_TOOLTIP_DEVICE_TYPE) + dlvi.N2Device.N2Address;
            _lvSubnetView.Items.Add(dlvi);
            dlvi.SetIndexes();

            // This force the event Selected
            dlvi.Selected = true;
            dlvi.Selected = false;

            // The Network button is disabled here directly, as well as through the tab change.
            _TabCtrl.SelectedTabIndex = (int)eTabs.SubNetDevices;
            _EnableNetworkButtonDelegate(false);
        }

        /// <summary>
        /// Searches the list views on every tab and matches items by device reference. Matching
        /// items have their events unregistered; the device itself is neither removed from the
        /// client nor disposed, unlike in the Close*Group methods.
        /// </summary>
        public void RemoveDeviceItem(IN2Device device)
        {
            foreach (TabItem ti in _TabCtrl.Tabs)
            {
                foreach (Control ctl in ti.AttachedControl.Controls)
                {
                    if (ctl is ListView)
                    {
                        foreach (ListViewItem item in (ctl as ListView).Items)
                        {
                            if (item is DeviceListViewItem && ((DeviceListViewItem)item).N2Device == device)
                            {
                                ((DeviceListViewItem)item).UnregisterEvents();
                                _lvDeviceView.Remove(item);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Label editing starts only with exactly one item selected. Committing the edit goes
        /// through AfterLabelEdit to _ChangeN2DeviceName.
        /// </summary>
        public void EditSelectedItemsName()
        {
            ListView lvActiveView = _GetActiveListView();
            if (lvActiveView.SelectedItems.Count == 1)
            {
                lvActiveView.SelectedItems[0].BeginEdit();
            }

        }

        #region OpenFileDialog class methods
        /// <summary>
        /// Returns a List of IN2Device items
        /// List retrieved from the selected devices in the DeviceCommProContextMenu class
        /// @since 11.02.02
        /// </summary>
        public List<IN2Device> SelectedDevices
        {
            get
            {
                List<IN2Device> temp = new List<IN2Device>();

                // The devices tab is also assumed when there is no tab control or no selected tab,
                // matching _GetActiveListView.
                if(_TabCtrl == null || _TabCtrl.SelectedTab == null || _TabCtrl.SelectedTab.Name == KEY_DEVICES)
                {
                    foreach (ListViewItem item in _lvDeviceView.Items)
                    {
                        if (item is DeviceListViewItem && item.Selected)
                        {
                            if (((DeviceListViewItem)item).N2Device is IFxDevice)
                            {
                                IFxDevice n2Dev = (IFxDevice)((DeviceListViewItem)item).N2Device;
                                temp.Add((IN2Device)n2Dev);
                            }
                            else
                            {
                                // A selected device that is not an IFxDevice is cast to
                                // I3rdPartyDevice, so any other device type makes this cast throw.
                                I3rdPartyDevice ncs = 
                                    (I3rdPartyDevice)((DeviceListViewItem)item).N2Device;
                                temp.Add((IN2Device)ncs);
                            }
                        }
                    }
                }
                else if(_TabCtrl.SelectedTabIndex == 1)
                {
                    foreach (ListViewItem item in _lvSubnetView.Items)
                    {
                        if (item is DeviceListViewItem && item.Selected)
                        {
                            if (((DeviceListViewItem)item).N2Device is IFxSlaveDevice)
                            {
                                IFxSlaveDevice n2Dev = (IFxSlaveDevice)((DeviceListViewItem)item).N2Device;
                                temp.Add((IN2Device)n2Dev);
                            }
                            else if (((DeviceListViewItem)item).N2Device is IFxGatewayDevice)
                            {
                                IFxGatewayDevice n2Dev = (IFxGatewayDevice)((DeviceListViewItem)item).N2Device;
                                temp.Add((IN2Device)n2Dev);
                            }
                            else if (((DeviceListViewItem)item).N2Device is I3rdPartyGatewayDevice)
                            {
                                I3rdPartyGatewayDevice ncs = (I3rdPartyGatewayDevice)((DeviceListViewItem)item).N2Device;
                                temp.Add((IN2Device)ncs);
                            } 
                        }
                    }
                }
                return temp;
            }
        }

        /// <summary>
        /// True is there are some devices selected in the Listview
        /// </summary>
        public bool ExistSelectedDevices
        {
            get
            {
                bool existSelected = false;
                // Looks only at the devices list view, whatever tab is active. Items named "fict"
                // are ignored, and the result is true if any other item is selected.
                foreach (ListViewItem item in _lvDeviceView.Items)
                {
                    if (item.Name != "fict")
                    {
                        if (item.Selected)
                        {
                            existSelected = true;
                        }
                    }
                }
                return existSelected;
            }
        }

        /// <summary>
        /// Number of srlected devices(items are 1 but devices could be 0,1 or more)
        /// @since 01.12.15
        /// </summary>
        public int SelectedDevicesNumber
        {
            get
            {
                ListView lvActiveView = _GetActiveListView();
                int count = 0;
                // Returns the active view's whole SelectedItems count as soon as one item not
                // named "fict" exists. With three items, two of them selected, the result is 2. It
                // is 0 for an empty view or one made up only of "fict" items.
                foreach (ListViewItem item in lvActiveView.Items)
                {
                    if (item.Name != "fict")
                    {
                        count = lvActiveView.SelectedItems.Count;
                    }
                }
                return count;
            }
        }
        #endregion

        /// <summary>
        /// Colour all list view items to white color
        /// </summary>
        public void SetWhiteBkgd()
        {
            // The devices view is checked only when no item in the subnet view was reset.
            if (!_BlankItem(_lvSubnetView))
            {
                _BlankItem(_lvDeviceView);
            }
        }

        /// <summary>
        /// Highlihts an item selected
        /// </summary>
        /// <param name="point">IN2Point</param>
        public void SelectItem(ICommProN2Point point)
        {
            // The subnet view is searched first, and the devices view only when no subnet item
            // matched the point's device address.
            if (!_HighlightItem(_lvSubnetView, point))
            {
                _HighlightItem(_lvDeviceView, point);
            }
        }

        public void SetWatchTemplateManager(IUIWatchTemplateManager wtm)
        {
            // The manager is used for the device context menu and to refresh template data after a
            // rename. It may stay null.
            _uiWatchTemplateMngr = wtm;
        }
        

        #region private functions ---------------------------------------
        /// <summary>
        /// Runs on the worker thread started by the selection handler. After a 50 ms pause it
        /// records the item as _previousDevice. canFireSelect becomes true only if _currentDevice
        /// still refers to that same item.
        /// </summary>
        private void FireReadEvent(object obj)
        {
            Thread.Sleep(50);
            _previousDevice = (DeviceListViewItem)obj;
            canFireSelect = _currentDevice == _previousDevice ? true : false;
        }

        private void _HandleContextMenu(object sender)
        {
            // The cursor position is read but not passed to either menu.
            Point p = Cursor.Position;
            List<IN2Device> _devices = this.SelectedDevices;
            // When devices are selected, a device-operation menu is shown for them. Otherwise a
            // list-view menu is shown for the active tab, with that tab's current icon size and a
            // flag that is false for the devices tab and true for the subnet tab.
            if (_devices.Count != 0)
            {
                DeviceCommProContextMenu ccm2 = new DeviceCommProContextMenu(_rsM, 
                                                                             new CommProContextMenu.SelectedOperationCallBack(this._HandleCtxMenuSelectedOperation),
                                                                             _devices, 
                                                                             _enableIomAppDownload,
                                                                             _bMultiDeviceSupported, 
                                                                             _client.ConnectionType,
                                                                             _uiWatchTemplateMngr);
                ccm2.Show();
            }
            else
            {
                if (_TabCtrl.SelectedTab.Name == KEY_DEVICES)
                {
                    _cmListViewOperations = new NetworkManagerCommProContextMenu(_rsM,
                                                                                  new CommProContextMenu.SelectedOperationCallBack(this._HandleCtxMenuSelectedOperation),
                                                                                  _lvDeviceView,
                                                                                  new NetworkManagerCommProContextMenu.ChangeIconDimensionOperationCallBack(_FillUpDeviceImageList),
                                                                                  _DeviceIcoSize,
                                                                                  _bMultiDeviceSupported,
                                                                                  false);
                }
                else
                {
                    _cmListViewOperations = new NetworkManagerCommProContextMenu(_rsM,
                                                                                  new CommProContextMenu.SelectedOperationCallBack(this._HandleCtxMenuSelectedOperation),
                                                                                  _lvSubnetView,
                                                                                  new NetworkManagerCommProContextMenu.ChangeIconDimensionOperationCallBack(_FillUpDeviceImageList),
                                                                                  _SubNetIcoSize,
                                                                                  _bMultiDeviceSupported,
                                                                                  true);
                }
                _cmListViewOperations.Show();
            }
        }

        /// <summary>
        /// Runs only when the host subscribes to PerformOperationEvent. Before a download
        /// operation, if the first selected device is a master with pass-through enabled, its
        /// subnet is closed on the client and the subnet tab is emptied. Only then is the operation
        /// raised.
        /// </summary>
        private void _HandleCtxMenuSelectedOperation(eUIOperationType Operation)
        {
            if (PerformOperationEvent != null)
            {
                if ((Operation == eUIOperationType.DownloadPlusApplication) ||
                    (Operation == eUIOperationType.DownloadStdApplication))
                {
                    List<IN2Device> devices = this.SelectedDevices;
                    IFxMasterDevice master;
                    if ((devices.Count > 0) && (devices[0] is IFxMasterDevice))
                    {
                        master = devices[0] as IFxMasterDevice;
                        if (master.IsPassThroughEnabled == true)
                        {
                            _client.CloseSubNet(master,true);
                            this.CloseSubnetGroup();
                        }
                    }
                }
                UIOperationEventArgs oea = new UIOperationEventArgs(Operation);

                PerformOperationEvent(this, oea);
            }
        }

        /// <summary>
        /// Called back by a DeviceListViewItem when its device's status changes. The host gets the
        /// single device with the operation first; then, with multi-device support off and the
        /// device Online, it gets a CloseConnection request. The name and status are logged even
        /// when no one subscribes.
        /// </summary>
        private void _DeviceHasChangedStatus(IN2Device device, eUIOperationType operation)
        {
            if(PerformOperationEvent != null)
            {
                List<IN2Device> devices = new List<IN2Device>();
                devices.Add(device);
                UIDeviceOperationEventArgs ea = new UIDeviceOperationEventArgs(devices, operation);
                
                PerformOperationEvent(this, ea);

                if(!_bMultiDeviceSupported && ea.Devices[0].NetworkStatus == NetworkStatus.Online)
                {
                    PerformOperationEvent(this, new UIOperationEventArgs(eUIOperationType.CloseConnection));
                }
            }
            if (_LogThisMessage != null)
                _LogThisMessage(device.Name + " " + device.NetworkStatus.ToString());
        }
       
        /// <summary>
        /// Resets at most one item: the first whose BackColor is neither White nor empty. It then
        /// stops and returns true. When called off the UI thread, the work is marshalled through
        /// Invoke, and this call returns false whatever the UI-thread call found.
        /// </summary>
        private bool _BlankItem(ListView lv)
        {
            bool existed = false;

            if (lv.InvokeRequired)
            {
                BlankItemCallback d = new BlankItemCallback(_BlankItem);
                lv.Invoke(d, new object[] { lv });
            }
            else
            {
                if(lv.Items != null && (lv.Items.Count > 0))
                {
                    for(int i=0 ; i < lv.Items.Count ; i++)
                    {
                        if (lv.Items[i].BackColor != Color.White)
                        {
                            if (!lv.Items[i].BackColor.IsEmpty)
                            {
                                lv.Items[i].BackColor = Color.White;
                                existed = true;
                                break;
                            }
                        }
                    }
                }
            }

            return existed;
        }

        /// <summary>
        /// Every item is cast to DeviceListViewItem. Items are set to White up to the first whose
        /// device address equals the point's, which turns LightSteelBlue; items after it keep their
        /// colour. As in _BlankItem, a call marshalled through Invoke returns false.
        /// </summary>
        private bool _HighlightItem(ListView lv, ICommProN2Point point)
        {
            bool found = false;
            if (lv.InvokeRequired)
            {
                HighlightItemCallback d = new HighlightItemCallback(_HighlightItem);
                lv.Invoke(d, new object[] { lv, point });
            }
            else
            {
                if(lv.Items != null && (lv.Items.Count > 0))
                {
                    for(int i=0 ; i < lv.Items.Count ; i++)
                    {
                        DeviceListViewItem dlvi = (DeviceListViewItem)lv.Items[i];
                        dlvi.BackColor = Color.White;
                        if (dlvi.N2Device.N2Address.Equals(point.DeviceAddress))
                        {
                            dlvi.BackColor = Color.LightSteelBlue;
                            found = true;
                            break;
                        }
                    }
                }
            }

            return found;
        }

        /// <summary>
        /// A null Label, as Windows Forms reports for a cancelled edit, leaves everything
        /// unchanged. Otherwise the name and tooltip are updated, a watch template using this
        /// address is refreshed, and the host receives DeviceDetails for the device.
        /// </summary>
        private void _ChangeN2DeviceName(DeviceListViewItem dlvi, LabelEditEventArgs e)
        {
            if (e.Label != null)
            {
                dlvi.N2Device.Name = e.Label;
                dlvi.ToolTipText = "Name:       " + dlvi.N2Device.Name + "\n" +
                                   "Address:   " + dlvi.N2Device.N2Address;
                if (_uiWatchTemplateMngr != null)
                {
                    if (_uiWatchTemplateMngr.IsDeviceAppliedOnTemplate(dlvi.N2Device.N2Address) == true)
                    {
                        _uiWatchTemplateMngr.RefreshDeviceInfo(dlvi.N2Device.N2Address);
                    }
                }
                List<IN2Device> devices = new List<IN2Device>();
                devices.Add(dlvi.N2Device);
                UIDeviceOperationEventArgs ea = new UIDeviceOperationEventArgs(devices, eUIOperationType.DeviceDetails);

                PerformOperationEvent(this, ea);
            }
        }

        /// <summary>
        /// Sets the dimensiones of the Icon to show at the UI
        /// </summary>
        private void _FillUpDeviceImageList(int IcoDim)
        {
            IDevicesImagesLoaderN2 ilEctNx = new DevicesImagesLoaderN2();

            // Pending window messages are processed before the list views are relaid out.
            Application.DoEvents();

            if(_lvDeviceView != null)
            {
                _lvDeviceView.SuspendLayout();

                _lvDeviceView.LargeImageList = this._deviceImageList;
                
                _lvDeviceView.PerformLayout();
                
                // The stored size is what the list-view context menu receives as the current icon
                // size.
                _DeviceIcoSize = IcoDim;
                
                // Both views share this ImageList, so this resizes the icons in both. The family
                // images of every device item on every tab are then loaded again through the
                // loader.
                _lvDeviceView.LargeImageList.ImageSize = new Size(IcoDim, IcoDim);
            
                foreach (TabItem ti in _TabCtrl.Tabs)
                {
                    foreach (Control ctl in ti.AttachedControl.Controls)
                    {
                        if (ctl is ListView)
                        {
                            foreach (ListViewItem item in (ctl as ListView).Items)
                            {
                                if (item is DeviceListViewItem)
                                {
                                    ilEctNx.CreateImageListOfFalmilyId(((DeviceListViewItem)item).N2Device.NetworkDevice.FamilyID, 
                                                                                 _deviceImageList);
                                }
                            }
                        }
                    }
                }
            }
            if (_lvSubnetView != null)
            {
                _lvSubnetView.SuspendLayout();

                _lvSubnetView.LargeImageList = this._deviceImageList;
                
                _lvSubnetView.PerformLayout();

                // Sets the same shared list to the same size again. It then reloads images for the
                // devices recorded in _discoveredDevices, which are the subnet items.
                _SubNetIcoSize = IcoDim;
                
                _lvSubnetView.LargeImageList.ImageSize = new Size(IcoDim, IcoDim);
                
                if(_discoveredDevices != null)
                {
                    foreach (IN2Device enconet in _discoveredDevices)
                    {
                        ilEctNx.CreateImageListOfFalmilyId(enconet.NetworkDevice.FamilyID, _deviceImageList);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the ListView the user is waorking with
        /// </summary>
        /// <returns></returns>
        private ListView _GetActiveListView()
        {
            // Falls back to the devices view when there is no tab control or selected tab. Any tab
            // not named KEY_DEVICES is treated as the subnet tab.
            if ((_TabCtrl == null) || (_TabCtrl.SelectedTab == null) || (_TabCtrl.SelectedTab.Name == KEY_DEVICES))
            {
                return _lvDeviceView;
            }
            else
            {
                return _lvSubnetView;
            }
        }
        #endregion
        
        // Public properties ----------------------------------------------------

        public List<IN2Device> DiscoveredDevices
        {
            // Returns the internal list itself, so callers see later additions and the clearing
            // done by CloseSubnetGroup.
            get
            {
                return _discoveredDevices;
            }
        }


        /// <summary>
        /// Read by the context menus, and it decides whether an Online status change triggers
        /// CloseConnection.
        /// </summary>
        public bool HandleMultiDevice
        {
            set
            {
                _bMultiDeviceSupported = value;
            }
            get
            {
                return _bMultiDeviceSupported;
            }
        }

        /// <summary>
        /// Write-only; it gates the right-click menu in the MouseUp handler.
        /// </summary>
        public bool EnableContextMenu
        {
            set
            {
                _contextMenuEnabled = value;
            }
        }

        public int DeviceItemNumber
        {
            get
            {
                // Counts every item in the devices view, including any named "fict", and ignores
                // the subnet view.
                return this._lvDeviceView.Items.Count;
            }
        }
    }
}
