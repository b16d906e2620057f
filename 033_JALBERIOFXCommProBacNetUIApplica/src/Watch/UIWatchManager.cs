/*
 * Manages the watch pane, which has two tabs: a grid of individually watched objects and a device
 * grid whose columns come from a device template. AddToWatch picks the grid from the selected tab,
 * and every added object is also registered with the engine's watch manager. Removing an object
 * from one grid unregisters it only when the other grid no longer shows it. A template is defined
 * from one controller's objects, then saved or loaded; other compatible controllers are then added
 * as rows, and their objects are matched to the columns by name and type. Session data that is
 * loaded is only stored until the engine's serialize-session event resolves it against live
 * controllers and watched objects.
 */
using System;
using JALBERIO.Utilities.Tracer;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Resources;
using System.Xml;
using JALBERIO.BACnet.Core;
using JALBERIO.CommPro.UI.Layout;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.Watch;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    public class UIWatchManager
    {
        /// <summary>
        /// Names used both as tab Tag values and as resource keys for tab titles; the view
        /// properties compare the selected tab's Tag string against these names.
        /// </summary>
        public enum eTabView
        {
            KEY_OBJECT_WATCH,
            KEY_DEVICE_WATCH
        }

        /// <summary>
        /// The numeric values double as tab indexes (eObject is 0, eDevice is 1), matching the
        /// order in which _createTabControl adds the pages; SetViewMode and the tab-title updates
        /// cast them to int.
        /// </summary>
        public enum WatchViewMode
        {
            eObject,
            eDevice
        }

        /// <summary>
        /// These delegates let the refresh and select methods re-invoke themselves on the grid's UI
        /// thread when they are called from another thread.
        /// </summary>
        private delegate void SelectObjectCallback(ICommProObject obj);
        private delegate void RefreshWatchGridDelegate();
        private delegate void RefreshDeviceDelegate();

        /// <summary>
        /// Carries the defining-template flag to WatchTemplateStatusEvent subscribers;
        /// _setDefiningDeviceTemplate raises the event on every call.
        /// </summary>
        public class WatchTemplateEventArgs : EventArgs
        {
            private bool _definingTemplate;

            public WatchTemplateEventArgs(bool defining)
            {
                _definingTemplate = defining;
            }

            public bool DefiningTemplate
            {
                get
                {
                    return _definingTemplate;
                }
            }
        }

        private ResourceManager _resourcesManager;
        private LayoutManager _layoutManager;
        private IObjectManager _objectManager;
        private IWatchManager _watchManager;
        private INetworkManager _networkManager;
        private MainForm _owner;

        private WatchedObjectDataGridView _dgvWatchView;
        private DevComponents.DotNetBar.TabControl _tabView;
        private TabCreatorHepler _tabCreator;

        /// <summary>
        /// Index 0 hosts the object watch grid and index 1 the device grid, in the same order as
        /// the tab pages.
        /// </summary>
        private List<Panel> _tabViewPanelList;

        /// <summary>
        /// Controller whose objects are being picked as template columns; set by
        /// _defineDeviceTemplate and set back to null when the template is removed or saved.
        /// </summary>
        private IController _templateDevice;
        private DeviceDataGridView _dgvDeviceView;

        /// <summary>
        /// Defining means columns are still being added from the template controller's objects (row
        /// 0). Active means the column set is fixed and further controllers can be added as rows.
        /// Saving a template moves it from defining to active.
        /// </summary>
        private bool _definingDeviceTemplate;
        private bool _deviceTemplateActive;
        /// <summary>
        /// The order of ObjectList matches the order of the object columns that follow the grid's
        /// leading device columns; loading a template replaces this instance.
        /// </summary>
        private DeviceTemplate _deviceTemplate = new DeviceTemplate();
        private DeviceTemplateManager _templateManager;
        /// <summary>
        /// Interval is the object polling rate in seconds times 1000 (a rate of 5 gives 5000 ms);
        /// it runs only while a template is being defined.
        /// </summary>
        private System.Timers.Timer _headerUpdateTimer;

        private WatchSerializationManager _serializationManager;
        /// <summary>
        /// Deserialized session lists held here until the serialize-session event turns them into
        /// real watches; ClearSessionInfo discards them.
        /// </summary>
        private FXWatchedDevicesData _fxDevicesData;
        private FXWatchedObjectsData _fxObjectsData;
        /// <summary>
        /// Types accepted by IsWatchSupported; filled once in the constructor with seven analog,
        /// binary and multistate types.
        /// </summary>
        private List<eBACnetObjectTypes> _supportedWatchType;

        public event EventHandler<WatchTemplateEventArgs> WatchTemplateStatusEvent;
        public event EventHandler<ObjectBaseEventArgs> HighlightObjectEvent;

        /// <summary>
        /// The managers come from the engine before any UI is built, and _InitUI runs last because
        /// it needs the resources manager and both grids. The timer is created here but is not
        /// started.
        /// </summary>
        public UIWatchManager(LayoutManager lM, IEngineManager eM, MainForm owner)
        {
            _resourcesManager = BACnetResourcesManager.Instance();
            _layoutManager = lM;
            _objectManager = eM.ObjectManager;
            _watchManager = eM.WatchManager;
            _networkManager = eM.NetworkManager;
            _owner = owner;
            _templateManager = new DeviceTemplateManager(_resourcesManager);
            _serializationManager = new WatchSerializationManager();
            // object types supported in watch mode
            _supportedWatchType = new List<eBACnetObjectTypes>();
            _supportedWatchType.Add(eBACnetObjectTypes.AI);
            _supportedWatchType.Add(eBACnetObjectTypes.AO);
            _supportedWatchType.Add(eBACnetObjectTypes.AV);
            _supportedWatchType.Add(eBACnetObjectTypes.BI);
            _supportedWatchType.Add(eBACnetObjectTypes.BO);
            _supportedWatchType.Add(eBACnetObjectTypes.BV);
            _supportedWatchType.Add(eBACnetObjectTypes.MSV);
            // Connection event
            eM.ConnectionManager.ConnectionStatusChangeEvent += _connectionStatusChangeHandler;
            eM.SerializeSessionEvent += _serializeSessionEvent;
            // Header update timer init
            _headerUpdateTimer = new System.Timers.Timer(_objectManager.Parameters.ObjectPollingRate * 1000);
            _headerUpdateTimer.Elapsed += _headerUpdateTimerTick;
            // Call Init
            _InitUI();
        }


        #region Events
        /// <summary>
        /// Refreshes both grids. Each refresh marshals itself onto the UI thread, so this handler
        /// may be raised from a non-UI thread.
        /// </summary>
        public void ControllerStatusHandler(object sender, NetworkEventArgs e)
        {
            RefreshWatchGrid();
            RefreshDeviceGrid();
        }

        public void HighlightObjectHandler(object sender, ObjectBaseEventArgs e)
        {
            SelectObject(e.Object);
        }

        /// <summary>
        /// Object grid rows owned by the controller are removed first, then the controller's device
        /// row.
        /// </summary>
        public void RemoveProfileEvent(object sender, ServiceEventArgs e)
        {
            _removeObjects(e.Controller);
            RemoveDevice(e.Controller);
        }
        #endregion

        #region Private Methods

        private void _connectionStatusChangeHandler(object sender, ConnectionEventArgs e)
        {
            // Acts only on disconnect; a status change to connected leaves both grids untouched.
            if (!e.ConnectionStatus)
            {
                // After each removal the index is reset to -1, so the loop restarts at row 0 and
                // ends only when the grid is empty; for example, three rows cause row 0 to be
                // removed three times.
                for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
                {
                    WatchedObjectDataRow row = (WatchedObjectDataRow)_dgvWatchView.Rows[i];
                    ICommProObject obj = row.Object;
                    _dgvWatchView.RemoveWatchRow(row);
                    // The object stays registered if the device grid still shows it, but the
                    // template teardown that follows releases those watches too.
                    RemoveWatchManagerObject(obj);
                    i = -1;
                }
                // empty device grid and stretch template
                RemoveDeviceTemplate();
            }
        }

        /// <summary>
        /// Restores watches only after a successful operation and only when the engine already
        /// holds watched objects; devices are restored before objects.
        /// </summary>
        private void _serializeSessionEvent(object sender, SerializeEventArgs e)
        {
            if (e.SerializeOperationStatus == SerializeOperationStatus.eSuccess)
            {
                if (_watchManager.WatchedObjectsList().Count > 0)
                {
                    _addSessionDevices();
                    _addSessionObjects();
                }
            }
        }

        private void _addSessionDeviceTemplate()
        {
            _initializeDeviceTemplate();
        }

        /// <summary>
        /// Needs an active template with at least one object, which LoadDeviceTemplate(XmlReader)
        /// can supply. Each stored device is matched to a live controller; unmatched devices are
        /// skipped, and _addDeviceWatch rejects duplicates and incompatible controllers.
        /// </summary>
        private void _addSessionDevices()
        {
            if (_deviceTemplateActive && _fxDevicesData != null)
            {
                if (_deviceTemplate.ObjectList.Count > 0)
                {
                    foreach (WatchedDevice wdevice in _fxDevicesData.Items)
                    {
                        IController controller = _findWatchedController(wdevice);
                        if (controller != null)
                        {
                            _addDeviceWatch(controller);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the first controller whose MAC address and network number both equal the stored
        /// ones, or null when none does.
        /// </summary>
        private IController _findWatchedController(WatchedDevice wdevice)
        {
            IController dev = null;
            foreach (IController controller in _networkManager.ControllerList())
            {
                if (controller.MacAddress == wdevice.PhysicalAddress && controller.NetworkNumber == wdevice.NetworkNumber)
                {
                    dev = controller;
                    break;
                }
            }
            return dev;
        }

        /// <summary>
        /// The row-enter event is unregistered during the bulk add so the grid's row-enter handling
        /// does not run for each new row, and it is registered again afterwards. It is registered
        /// again only if the loop finishes without an exception.
        /// </summary>
        private void _addSessionObjects()
        {
            if (_fxObjectsData != null)
            {
                if (_fxObjectsData.Items.Length > 0)
                {
                    _dgvWatchView.UnRegisterRowEnterEvent();
                    foreach (WatchedObject wobject in _fxObjectsData.Items)
                    {
                        ICommProObject obj = _findWatchedObject(wobject);
                        if (obj != null)
                        {
                            _addObjectWatch(obj);
                        }
                    }
                    _dgvWatchView.RegisterRowEnterEvent();
                }
            }
        }

        /// <summary>
        /// Searches only the engine's watched objects, not every controller object. A match needs
        /// the owner's MAC address and network number, a case-insensitive name match and an exact
        /// type string. Stored objects that are not in the engine's watch list are skipped.
        /// </summary>
        private ICommProObject _findWatchedObject(WatchedObject wobject)
        {
            ICommProObject dev = null;
            IController controller = null;
            List<ICommProObject> watchList = _watchManager.WatchedObjectsList();
            foreach (ICommProObject obj in watchList)
            {
                controller = obj.Owner;
                if (controller.MacAddress == wobject.DeviceAddress && controller.NetworkNumber == wobject.DeviceNetwork &&
                    string.Compare(obj.Name(), wobject.Name, true) == 0 && obj.Type().ToString() == wobject.Type)
                {
                    dev = obj;
                    break;
                }
            }
            return dev;
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// The Tags are enum values, so their ToString returns the same name as the key compared
        /// here; SelectedTab must not be null.
        /// </summary>
        public bool DeviceWatchView
        {
            get
            {
                if (_tabView.SelectedTab.Tag.ToString() == eTabView.KEY_DEVICE_WATCH.ToString())
                {
                    return true;
                }
                return false;
            }
        }

        public bool ObjectWatchView
        {
            get
            {
                if (_tabView.SelectedTab.Tag.ToString() == eTabView.KEY_OBJECT_WATCH.ToString())
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Any selected tab other than the device tab is reported as object mode.
        /// </summary>
        public WatchViewMode CurrentViewMode
        {
            get
            {
                if (_tabView.SelectedTab.Tag.ToString() == eTabView.KEY_DEVICE_WATCH.ToString())
                {
                    return WatchViewMode.eDevice;
                }
                return WatchViewMode.eObject;
            }
        }

        /// <summary>
        /// Does nothing if the mode is already selected; otherwise it selects the tab whose index
        /// equals the mode's numeric value.
        /// </summary>
        public void SetViewMode(WatchViewMode viewMode)
        {
            if (CurrentViewMode != viewMode)
            {
                switch (viewMode)
                {
                    case WatchViewMode.eDevice:
                        _tabView.SelectedTabIndex = (int)WatchViewMode.eDevice;
                        break;
                    case WatchViewMode.eObject:
                        _tabView.SelectedTabIndex = (int)WatchViewMode.eObject;
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// A plain membership test against the seven types added in the constructor.
        /// </summary>
        public bool IsWatchSupported(eBACnetObjectTypes type)
        {
            bool ret = false;
            if (_supportedWatchType.Contains(type))
                ret = true;
            return ret;
        }

        public bool isUnderWatch(ICommProObject obj)
        {
            return _watchManager.isUnderWatch(obj);
        }

        /// <summary>
        /// Off the UI thread, Invoke blocks until the UI thread has run this same method. On it,
        /// each row refreshes its own values and then the grid repaints.
        /// </summary>
        public void RefreshWatchGrid()
        {
            if (_dgvWatchView.InvokeRequired)
            {
                RefreshWatchGridDelegate d = new RefreshWatchGridDelegate(RefreshWatchGrid);
                _dgvWatchView.Invoke(d);
            }
            else
            {
                foreach (WatchedObjectDataRow row in _dgvWatchView.Rows)
                {
                    row.Refresh();
                }
                _dgvWatchView.Refresh();
            }
        }
        #endregion

        #region Object watch view methods

        #region Public Methods

        /// <summary>
        /// The target grid follows the selected tab; in the device tab the removal has an effect
        /// only while a template is being defined.
        /// </summary>
        public void RemoveWatch(ICommProObject obj)
        {
            if (DeviceWatchView)
            {
                RemoveTemplateWatch(obj);
            }
            else
            {
                RemoveObjectWatch(obj);
            }
        }

        /// <summary>
        /// Removes the controller from both grids, whichever tab is selected.
        /// </summary>
        public void RemoveWatch(IController controller)
        {
            _removeObjects(controller);
            RemoveDevice(controller);
        }

        /// <summary>
        /// Remove obj from watch manager if it is not in neither device watch nor object watch
        /// </summary>
        /// <param name="obj">object to remove</param>
        public void RemoveWatchManagerObject(ICommProObject obj)
        {
            // The caller must already have removed the object grid row; the engine watch is kept
            // while the device grid still shows the object.
            if (!IsUnderDeviceWatch(obj) && _watchManager.isUnderWatch(obj))
                _watchManager.RemoveWatch(obj);
        }

        /// <summary>
        /// Remove obj from watch manager if it is not neither object watch nor device watch
        /// </summary>
        /// <param name="obj">object to remove</param>
        public void RemoveWatchManagerDevice(ICommProObject obj)
        {
            // Mirror of RemoveWatchManagerObject: called after a device cell or column is removed,
            // it keeps the engine watch while the object grid still shows the object.
            if (!IsUnderObjectWatch(obj) && _watchManager.isUnderWatch(obj))
                _watchManager.RemoveWatch(obj);
        }

        public void RemoveWatchManagerDevice(List<ICommProObject> objList)
        {
            foreach (ICommProObject obj in objList)
                RemoveWatchManagerDevice(obj);
        }

        /// <summary>
        /// Removes every listed controller from both grids.
        /// </summary>
        public void RemoveByControllerHandler(object sender, NetworkEventArgs e)
        {
            foreach (IController controller in e.controllerList)
            {
                RemoveWatch(controller);
            }
        }

        /// <summary>
        /// Returns true only if the object was added. In the device tab this needs a template being
        /// defined, and in the object tab it needs an object that is not already in the grid.
        /// </summary>
        public bool AddToWatch(ICommProObject obj)
        {
            bool added = false;
            if (DeviceWatchView)
            {
                added = AddDeviceWatch(obj);
            }
            else
            {
                added = AddObjectWatch(obj);
            }
            return added;
        }

        /// <summary>
        /// Calls the private add methods directly and ignores their results. One poll read is
        /// queued for the whole list, including any rejected objects, before a single refresh.
        /// </summary>
        public void AddToWatch(List<ICommProObject> objsList)
        {
            foreach (ICommProObject obj in objsList)
            {
                if (DeviceWatchView)
                {
                    _addDeviceWatch(obj);
                }
                else
                {
                    _addObjectWatch(obj);
                }
            }
            _objectManager.EnqueueReadOnPollRequest(objsList);
            RefreshWatchGrid();
        }

        /// <summary>
        /// The dialog is modal, and cancelling it leaves every rate unchanged. On OK each object
        /// gets the chosen rate, and only the object grid row holding that same instance is
        /// refreshed; device grid rows are not.
        /// </summary>
        public void SetWatchesPollingRate(List<ICommProObject> objects)
        {
            double objPRate;
            using (FrmChgPollRate frmChgPRate = new FrmChgPollRate(_resourcesManager, _objectManager))
            {
                if (frmChgPRate.ShowDialog() == DialogResult.OK)
                {
                    objPRate = frmChgPRate.ObjectPollRate;
                    foreach (ICommProObject obj in objects)
                    {
                        SetWatchPollingRate(obj, objPRate);
                        // refresh row 
                        foreach (WatchedObjectDataRow row in _dgvWatchView.Rows)
                        {
                            if (row.Object == obj)
                            {
                                row.Refresh();
                                break;
                            }
                        }
                    }
                }
            }
        }

        public void SetWatchPollingRate(ICommProObject obj, double nv)
        {
            _watchManager.SetWatchPollingRate(obj, nv);
        }

        /// <summary>
        /// Raises the event only when there are subscribers and the object is not null.
        /// </summary>
        public void OnHighlightObject(ICommProObject obj, OperationStatus status)
        {
            if ((HighlightObjectEvent != null) && (obj != null))
            {
                HighlightObjectEvent(this, new ObjectBaseEventArgs(obj, status));
            }
        }

        /// <summary>
        /// A null object is reported as not watched instead of being passed to the grid.
        /// </summary>
        public bool IsUnderObjectWatch(ICommProObject obj)
        {
            return obj != null && _dgvWatchView.ContainsObject(obj);
        }

        /// <summary>
        /// Highlights every row whose object equals obj and clears the highlight on all others. The
        /// flags are written only when they change, and SuspendLayout/ResumeLayout group the
        /// updates into one layout pass.
        /// </summary>
        public void SelectObject(ICommProObject obj)
        {
            if (_dgvWatchView.InvokeRequired)
            {
                SelectObjectCallback d = new SelectObjectCallback(SelectObject);
                _dgvWatchView.Invoke(d, obj);
            }
            else
            {
                _dgvWatchView.SuspendLayout();
                foreach (WatchedObjectDataRow row in _dgvWatchView.Rows)
                {
                    if (row.Object.Equals(obj))
                    {
                        if (!row.Highlighted)
                            row.Highlighted = true;
                    }
                    else
                    {
                        if (row.Highlighted)
                            row.Highlighted = false;
                    }
                }
                _dgvWatchView.ResumeLayout();
            }
        }

        public void RemoveObjectWatch(ICommProObject obj)
        {
            _removeObjectWatch(obj);
        }

        public bool AddObjectWatch(ICommProObject obj)
        {
            return _addObjectWatch(obj);
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// The tab control must exist before the layout manager receives it and before the grids
        /// are placed in their panels. The object tab is selected last.
        /// </summary>
        protected void _InitUI()
        {
            _createTabControl();
            _createObjectGrid();
            _createDeviceGrid();

            _layoutManager.AddWindow(eWindowIDs.KEY_WIN_WATCH_VIEW.ToString(), 3, _tabView, 1,
                              eWindowOrientation.Vertical, eDimension.Percentage_50, eDimension.Percentage_50);

            _tabViewPanelList[0].Controls.Add(_dgvWatchView);
            _tabViewPanelList[1].Controls.Add(_dgvDeviceView);

            SetViewMode(WatchViewMode.eObject);
        }

        /// <summary>
        /// Builds one panel per tab, gives each a localized title and icon, and then builds the tab
        /// control from those pages; it returns true.
        /// </summary>
        private bool _createTabControl()
        {
            bool status = true;

            _tabCreator = new TabCreatorHepler(_resourcesManager);

            _tabViewPanelList = new List<Panel>();
            Panel panel;

            panel = new Panel();
            panel.Tag = eTabView.KEY_OBJECT_WATCH;
            panel.Dock = DockStyle.Fill;
            _tabViewPanelList.Add(panel);

            panel = new Panel();
            panel.Tag = eTabView.KEY_DEVICE_WATCH;
            panel.Dock = DockStyle.Fill;
            _tabViewPanelList.Add(panel);

            string tabText;

            // Tab titles are looked up by using the enum name as the resource key.
            tabText = Utilities.GetTextFromKey(_resourcesManager, eTabView.KEY_OBJECT_WATCH.ToString());
            _tabCreator.AddTabPage(tabText,
                                 eTabView.KEY_OBJECT_WATCH.ToString(),
                                 Resources.Ashrae,
                                 _tabViewPanelList[0],
                                 true);

            tabText = Utilities.GetTextFromKey(_resourcesManager, eTabView.KEY_DEVICE_WATCH.ToString());
            _tabCreator.AddTabPage(tabText,
                                 eTabView.KEY_DEVICE_WATCH.ToString(),
                                 Resources.WatchTemplate,
                                 _tabViewPanelList[1],
                                 true);

            // The control is taken from the helper only after both pages have been added.
            _tabView = _tabCreator.GetDotNetBarTabControl();

            // The Tags are set to the enum values so that SelectedTab.Tag.ToString() yields the
            // names the view properties compare against.
            _tabView.Tabs[0].Tag = eTabView.KEY_OBJECT_WATCH;
            _tabView.Tabs[1].Tag = eTabView.KEY_DEVICE_WATCH;
            _tabView.Tabs[1].Tag = eTabView.KEY_DEVICE_WATCH;

            return status;
        }

        /// <summary>
        /// Reads the object through SelectObject and sets its polling rate to the default. It then
        /// adds it to the engine watch only if it is not already watched, so an object shown in
        /// both grids is registered once.
        /// </summary>
        private void _addToWatchManager(ICommProObject obj)
        {
            _readWatch(obj);
            _setDefaultPollingRate(obj);
            if (!_watchManager.isUnderWatch(obj))
                _watchManager.AddWatch(obj);
        }

        private void _readWatch(ICommProObject obj)
        {
            _objectManager.SelectObject(obj);
        }

        private void _setDefaultPollingRate(ICommProObject obj)
        {
            // The polling rate is written only when it differs from the configured default.
            int rate = _objectManager.Parameters.ObjectPollingRate;
            if (obj.PollingRate != rate)
                obj.PollingRate = rate;
        }

        private void _createObjectGrid()
        {
            _dgvWatchView = new WatchedObjectDataGridView(this, _objectManager, _resourcesManager,
                                                          new LoggerCallback(_owner.AddMessageToLogger));
            // Postcondition check that the grid was created.
            Check.Ensure(_dgvWatchView != null);
        }

        /// <summary>
        /// Remove given controller's objects from object watch grid if it is there.
        /// </summary>
        /// <param name="controller">FXController</param>
        private void _removeObjects(IController controller)
        {
            // Rows are matched by the owner's DeviceId; after each removal the scan restarts at
            // row 0, because removing a row shifts the ones after it.
            for (int i = 0; i < _dgvWatchView.Rows.Count; i++)
            {
                WatchedObjectDataRow row = (WatchedObjectDataRow)_dgvWatchView.Rows[i];
                if (row.Object.Owner.DeviceId == controller.DeviceId)
                {
                    ICommProObject obj = row.Object;
                    _dgvWatchView.RemoveWatchRow(row);
                    RemoveWatchManagerObject(obj);
                    i = -1;
                }
            }
        }

        /// <summary>
        /// Remove given row from object watch grid
        /// </summary>
        /// <param name="watch">WatchedObjectDataRow</param>
        private void _removeWatchedObjectDataRowExplicit(WatchedObjectDataRow watch)
        {
            // Value-change notifications are unhooked before the row leaves the grid, and the
            // row-enter event is suspended only around the removal itself.
            watch.UnRegisterObjectValueChangedEvent();
            _dgvWatchView.UnRegisterRowEnterEvent();
            _dgvWatchView.Rows.Remove(watch);
            _dgvWatchView.RegisterRowEnterEvent();
            RemoveWatchManagerObject(watch.Object);                                  // Remove from subscription
        }

        /// <summary>
        /// Remove given object from object watch grid if it is there.
        /// </summary>
        /// <param name="obj">object</param>
        private void _removeObjectWatch(ICommProObject obj)
        {
            // After removing the row and possibly the engine watch, the highlight event is raised
            // with eSuccess so listeners can update their display of the object.
            _dgvWatchView.RemoveWatchRow(obj);
            RemoveWatchManagerObject(obj);
            OnHighlightObject(obj, OperationStatus.eSuccess);
        }

        /// <summary>
        /// An object that is already a row, compared by reference, returns false without touching
        /// the engine watch or the grid.
        /// </summary>
        private bool _addObjectWatch(ICommProObject obj)
        {
            bool isNewObject = _isNewItem(obj);
            if (isNewObject) // if the object is not watched before then add
            {
                _addToWatchManager(obj);
                _dgvWatchView.AddRow(obj);
            }
            return isNewObject;
        }

        /// <summary>
        /// A linear reference-equality scan; an empty grid skips the loop and reports the object as
        /// new.
        /// </summary>
        private bool _isNewItem(ICommProObject obj)
        {
            bool bNew = true;
            if (_dgvWatchView.Rows.Count > 0)
            {
                for (int j = 0; j < _dgvWatchView.Rows.Count; j++)
                {
                    if (((WatchedObjectDataRow)_dgvWatchView.Rows[j]).Object == obj)
                    {
                        bNew = false;
                        break;
                    }
                }
            }
            return bNew;
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// A double-clicked object is added to whichever grid matches the selected tab.
        /// </summary>
        public void DoubleClickedObjectHandler(object sender, ObjectBaseEventArgs e)
        {
            AddToWatch(e.Object);
        }
        #endregion

        #endregion

        #region Public Methods - Serialize/Deserialize
        /// <summary>
        /// The object list comes from the grid's current rows. Failures are logged and thrown again
        /// to the caller.
        /// </summary>
        public void SerializeWatchedObjects(XmlWriter writer)
        {
            try
            {
                List<ICommProObject> objectList = _dgvWatchView.GetObjects();
                _serializationManager.SerializeWatchObjects(objectList, writer);
            }
            catch (Exception exc)
            {
                LogTracer.WriteException("SerializeWatchedObjects Error: ", exc);
                throw exc;
            }
        }

        /// <summary>
        /// Only stores the parsed list; the rows are created later by _addSessionObjects when the
        /// serialize-session event reports success.
        /// </summary>
        public void LoadWatchedObjects(XmlReader reader)
        {
            try
            {
                _fxObjectsData = _serializationManager.DeseralizeWatchedObjectsData(reader);
            }
            catch (Exception exc)
            {
                LogTracer.WriteException("LoadWatchedObjects Error: ", exc);
                throw exc;
            }
        }
        #endregion

        #region Device watch view methods

        #region Public Methods

        public bool DefiningDeviceTemplate
        {
            get
            {
                return _definingDeviceTemplate;
            }
        }

        /// <summary>
        /// Returns false whenever the object tab is selected, even if a template is active.
        /// </summary>
        public bool DeviceTemplateActive
        {
            get
            {
                bool status = false;
                if (DeviceWatchView)
                    status = _deviceTemplateActive;
                return status;
            }
        }

        /// <summary>
        /// The existing template is always removed first, so a controller that is not an
        /// FxController leaves an empty device grid and returns false. On success the columns and
        /// the template's row 0 are created, the defining flag is set (which starts the header
        /// timer and raises the status event), and the device tab is selected.
        /// </summary>
        public bool DefineDeviceTemplate(IController controller)
        {
            bool success = false;
            RemoveDeviceTemplate();
            if (controller is FxController)
            {
                if (_defineDeviceTemplate(controller))
                {
                    _initializeDeviceTemplate(controller);
                    _setDefiningDeviceTemplate(true);
                    SetViewMode(WatchViewMode.eDevice);
                    success = true;
                }
            }
            return success;
        }

        public bool IsUnderDeviceWatch(ICommProObject obj)
        {
            return _dgvDeviceView.ContainsObject(obj);
        }

        /// <summary>
        /// FindDeviceRow returns a negative index when the controller has no row.
        /// </summary>
        public bool IsUnderDeviceWatch(IController controller)
        {
            int rowIndex = _dgvDeviceView.FindDeviceRow(controller);
            return (rowIndex >= 0);
        }

        public bool AddDeviceWatch(ICommProObject obj)
        {
            return _addDeviceWatch(obj);
        }

        /// <summary>
        /// Adding a controller row requires both the device tab to be selected and an active
        /// template.
        /// </summary>
        public bool AddDeviceWatch(IController controller)
        {
            bool success = false;
            if (DeviceWatchView && _deviceTemplateActive)
                success = _addDeviceWatch(controller);
            return success;
        }

        /// <summary>
        /// Each row is validated before the grid repaints; off the UI thread the call is marshalled
        /// with Invoke like RefreshWatchGrid.
        /// </summary>
        public void RefreshDeviceGrid()
        {
            if (_dgvDeviceView.InvokeRequired)
            {
                RefreshDeviceDelegate d = new RefreshDeviceDelegate(RefreshDeviceGrid);
                _dgvDeviceView.Invoke(d);
            }
            else
            {
                foreach (DeviceDataGridRow row in _dgvDeviceView.Rows)
                {
                    row.Validate();
                }
                _dgvDeviceView.Refresh();
            }
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Works only while defining: it removes the object's column, releases its watch unless the
        /// object grid shows it, and drops it from the template list.
        /// </summary>
        public void RemoveTemplateWatch(ICommProObject obj)
        {
            if (_definingDeviceTemplate)
            {
                _dgvDeviceView.RemoveObjectColumn(obj);
                RemoveWatchManagerDevice(obj);
                _deviceTemplate.RemoveObject(obj);
            }
        }

        /// <summary>
        /// Resets both flags, which stops the header timer and raises the status event. It then
        /// releases every row's watches, removes the object columns, empties the template and
        /// restores the default tab title.
        /// </summary>
        public void RemoveDeviceTemplate()
        {
            _deviceTemplateActive = false;
            _templateDevice = null;
            _setDefiningDeviceTemplate(false);
            _clearDeviceTemplate();
            _dgvDeviceView.RemoveDeviceColumns();
            _deviceTemplate.Clear();
            string tabTitle = Utilities.GetTextFromKey(_resourcesManager, eTabView.KEY_DEVICE_WATCH.ToString());
            _tabView.Tabs[(int)WatchViewMode.eDevice].Text = tabTitle;
        }

        /// <summary>
        /// Value-change events are unhooked and the objects released before the row is removed; a
        /// controller that has no row is ignored.
        /// </summary>
        public void RemoveDevice(IController controller)
        {
            int rowIndex = _dgvDeviceView.FindDeviceRow(controller);
            if (rowIndex >= 0)
            {
                _dgvDeviceView.UnRegisterRowObjectValueChangedEvent(rowIndex);
                List<ICommProObject> objList = _dgvDeviceView.GetRowObjects(rowIndex);
                RemoveWatchManagerDevice(objList);
                _dgvDeviceView.Rows.RemoveAt(rowIndex);
            }
        }

        private void _createDeviceGrid()
        {
            _dgvDeviceView = new DeviceDataGridView(this, _objectManager, _resourcesManager);
            Check.Ensure(_dgvDeviceView != null);
            // Rows that the grid removes itself report through this event so their objects'
            // watches are released.
            _dgvDeviceView.RemovingRowEvent += _removingDeviceRowHandler;
        }

        /// <summary>
        /// The template controller becomes row 0, the row that _addDeviceWatch(ICommProObject)
        /// writes its cells into.
        /// </summary>
        private void _initializeDeviceTemplate(IController controller)
        {
            _dgvDeviceView.InitializeDeviceColumns();
            _dgvDeviceView.AddRow(controller);
        }

        /// <summary>
        /// Builds columns from the template list without adding any rows, then marks the template
        /// active. BI, BO, BV and MSV (compared case-insensitively) get combo columns, AI, AO and
        /// AV get numeric columns, and other types get text columns. For example, a type of "ai"
        /// gives a numeric column.
        /// </summary>
        private void _initializeDeviceTemplate()
        {
            _dgvDeviceView.InitializeDeviceColumns();
            DeviceDataGridView.eColumnType type;
            foreach (TemplateObject obj in _deviceTemplate.ObjectList)
            {
                type = DeviceDataGridView.eColumnType.eText;
                if (string.Compare(obj.Type, eBACnetObjectTypes.BI.ToString(), true) == 0 ||
                    string.Compare(obj.Type, eBACnetObjectTypes.BO.ToString(), true) == 0 ||
                    string.Compare(obj.Type, eBACnetObjectTypes.BV.ToString(), true) == 0 ||
                    string.Compare(obj.Type, eBACnetObjectTypes.MSV.ToString(), true) == 0)
                {
                    type = DeviceDataGridView.eColumnType.eCombo;
                }
                else if (string.Compare(obj.Type, eBACnetObjectTypes.AI.ToString(), true) == 0 ||
                         string.Compare(obj.Type, eBACnetObjectTypes.AO.ToString(), true) == 0 ||
                         string.Compare(obj.Type, eBACnetObjectTypes.AV.ToString(), true) == 0)
                {
                    type = DeviceDataGridView.eColumnType.eNumeric;
                }
                // The header is the description when it is non-empty; otherwise the object name is
                // used as the header too.
                if (obj.Description != null && obj.Description != string.Empty)
                {
                    _dgvDeviceView.AddObjectColumn(obj.Name, obj.Description, type);
                }
                else
                {
                    _dgvDeviceView.AddObjectColumn(obj.Name, obj.Name, type);
                }
            }
            _deviceTemplateActive = true;
        }

        /// <summary>
        /// Updates the headers only while a template is being defined; the timer is stopped
        /// otherwise.
        /// </summary>
        private void _headerUpdateTimerTick(object sender, System.Timers.ElapsedEventArgs e)
        {
            if (_definingDeviceTemplate)
                _dgvDeviceView.UpdateObjectColumnHeaders();
        }

        /// <summary>
        /// Runs before the grid removes a row: it unhooks the row's value events and releases its
        /// objects' watches; a negative index is ignored.
        /// </summary>
        private void _removingDeviceRowHandler(object sender, DeviceDataGridView.RemovingRowEventArgs e)
        {
            if (e.RowIndex >= 0)
            {
                _dgvDeviceView.UnRegisterRowObjectValueChangedEvent(e.RowIndex);
                List<ICommProObject> objList = _dgvDeviceView.GetRowObjects(e.RowIndex);
                RemoveWatchManagerDevice(objList);
            }
        }

        /// <summary>
        /// The timer is started or stopped only when the flag actually changes, but the status
        /// event is raised on every call, including calls that change nothing.
        /// </summary>
        private void _setDefiningDeviceTemplate(bool value)
        {
            if (_definingDeviceTemplate != value)
            {
                _definingDeviceTemplate = value;
                if (_definingDeviceTemplate)
                {
                    _headerUpdateTimer.Start();
                }
                else
                {
                    _headerUpdateTimer.Stop();
                }
            }
            if (WatchTemplateStatusEvent != null)
            {
                WatchTemplateEventArgs args = new WatchTemplateEventArgs(_definingDeviceTemplate);
                WatchTemplateStatusEvent(this, args);
            }
        }

        /// <summary>
        /// For an FxController it records the controller, empties the object list, and copies the
        /// family ID and the application ID (as a string). For any other controller it returns
        /// false and leaves _templateDevice null.
        /// </summary>
        private bool _defineDeviceTemplate(IController controller)
        {
            bool success = false;
            _templateDevice = null;
            if (controller is FxController)
            {
                FxController fxController = (FxController)controller;
                _templateDevice = controller;
                _deviceTemplate.ObjectList.Clear();
                _deviceTemplate.FamilyID = fxController.FamilyID;
                _deviceTemplate.ApplicationID = fxController.ApplicationID().ToString();
                success = true;
            }
            return success;
        }

        /// <summary>
        /// Checks only the controller: it must be an FxController whose profile has been explored.
        /// The template argument is not consulted.
        /// </summary>
        private bool _isDeviceCompatible(DeviceTemplate template, IController controller)
        {
            if (!(controller is FxController) || !controller.IsProfileExplored)
                return false;
            return true;
        }

        /// <summary>
        /// Object cells start at the column index equal to DeviceColumns and advance once per
        /// template object, so column k lines up with ObjectList[k]. For example, with 2 device
        /// columns and three template objects the cells go to columns 2, 3 and 4. A template object
        /// missing on this controller still takes its column, with a null item.
        /// </summary>
        private bool _addDeviceWatch(IController controller)
        {
            if (!_deviceTemplateActive)
                return false;
            if (IsUnderDeviceWatch(controller))
                return false;
            if (!_isDeviceCompatible(_deviceTemplate, controller))
                return false;

            int row = _dgvDeviceView.AddRow(controller);
            int columnIndex = _dgvDeviceView.DeviceColumns;
            foreach (TemplateObject obj in _deviceTemplate.ObjectList)
            {
                ICommProObject item = _findObject(obj, controller);
                if (item != null)
                {
                    _addToWatchManager(item);
                }
                _dgvDeviceView.AddObjectWatch(item, row, columnIndex);
                ++columnIndex;
            }

            return true;
        }

        /// <summary>
        /// Returns the controller's first object whose name and type both match case-insensitively,
        /// or null when none does.
        /// </summary>
        private ICommProObject _findObject(TemplateObject templateObj, IController controller)
        {
            ICommProObject obj;
            string type;
            IObjectRepository objs = controller.Objects();
            int j;
            for (j = 0; j < objs.Count(); j++)
            {
                obj = objs.Object(j);
                if (string.Compare(obj.Name(), templateObj.Name, true) == 0)
                {
                    type = obj.Type().ToString();
                    if (string.Compare(type, templateObj.Type, true) == 0)
                    {
                        return obj;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Adds a column only while defining, for an object with a compatible owner that the device
        /// grid does not already show. The object is registered with the engine, appended to the
        /// template list and given a new column, and its cell goes in row 0.
        /// </summary>
        private bool _addDeviceWatch(ICommProObject obj)
        {
            bool success = _definingDeviceTemplate;
            if (success)
            {
                success = _isDeviceCompatible(_deviceTemplate, obj.Owner);
                if (success)
                {
                    success = !_dgvDeviceView.ContainsObject(obj);
                    if (success)
                    {
                        _addToWatchManager(obj);
                        string objectName = obj.Name();
                        string headerName = objectName;
                        DeviceDataGridView.eColumnType colType = DeviceDataGridView.eColumnType.eText;
                        switch (obj.Type())
                        {
                            case eBACnetObjectTypes.AI:
                            case eBACnetObjectTypes.AO:
                            case eBACnetObjectTypes.AV:
                                string units = UIPropertyTableConverter.Instance().GetUIFormatValue(obj[eBACnetPropertyIdentifier.Units]);
                                // Analog headers append the units text, so an object T1 with units
                                // U gets the header "T1 In U"; other types keep the bare name.
                                headerName = objectName + " In " + units;
                                colType = DeviceDataGridView.eColumnType.eNumeric;
                                break;
                            case eBACnetObjectTypes.BI:
                            case eBACnetObjectTypes.BO:
                            case eBACnetObjectTypes.BV:
                            case eBACnetObjectTypes.MSV:
                                colType = DeviceDataGridView.eColumnType.eCombo;
                                break;
                            default:
                                colType = DeviceDataGridView.eColumnType.eText;
                                break;
                        }
                        TemplateObject item = new TemplateObject(objectName, obj.Type().ToString(), headerName);
                        _deviceTemplate.ObjectList.Add(item);
                        int columnIndex = _dgvDeviceView.AddObjectColumn(objectName, headerName, colType);
                        // The result comes from AddObjectWatch, but the template entry and the
                        // column were already added before this call.
                        success = _dgvDeviceView.AddObjectWatch(obj, 0, columnIndex);
                    }
                }
            }

            return success;
        }

        /// <summary>
        /// Value events are unhooked first, then every row's objects are released unless the object
        /// grid shows them, and only then are the rows cleared.
        /// </summary>
        private void _clearDeviceTemplate()
        {
            _dgvDeviceView.UnRegisterObjectValueChangedEvent();
            for (int i = 0; i < _dgvDeviceView.Rows.Count; i++)
            {
                List<ICommProObject> objList = _dgvDeviceView.GetRowObjects(i);
                RemoveWatchManagerDevice(objList);
            }
            _dgvDeviceView.Rows.Clear();
        }
        #endregion

        #region Export/Import

        /// <summary>
        /// Builds an open or save dialog with a localized filter and title; any other dialog type
        /// throws.
        /// </summary>
        private FileDialog _getTemplateDialog(eFileDialogType dialogType)
        {
            string filter = Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_DEVICE_TEMPLATE_FILTER.ToString()) +
                            " (*.bcntem)|*.bcnttem";
            eLocalization msgKey;
            FileDialog dlg = null;
            switch (dialogType)
            {
                case eFileDialogType.Open:
                    dlg = new OpenFileDialog();
                    msgKey = eLocalization.KEY_LOAD_DEVICE_TEMPLATE_DIALOG_TITLE;
                    dlg.Filter = filter;
                    dlg.RestoreDirectory = true;
                    break;
                case eFileDialogType.Save:
                    dlg = new SaveFileDialog();
                    msgKey = eLocalization.KEY_SAVE_DEVICE_TEMPLATE_DIALOG_TITLE;
                    dlg.Filter = filter;
                    dlg.RestoreDirectory = true;
                    break;
                default:
                    throw new ApplicationException("");
            }
            dlg.Title = Utilities.GetTextFromKey(_resourcesManager, msgKey.ToString());
            return dlg;
        }

        /// <summary>
        /// Does nothing unless a template is active. Any failure, including one from the export
        /// itself, is shown in a message box instead of being thrown.
        /// </summary>
        public void ExportDeviceWatch()
        {
            if (!_deviceTemplateActive)
                return;
            try
            {
                FileDialog dlgSaveAs = new SaveFileDialog();
                string filter = Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_EXPORT_WATCH_DEVICE_FILTER.ToString()) + " (*.xls)|*.xls";
                string title = Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_DEVICE_WATCH_EXPORT_TITLE.ToString());
                dlgSaveAs.Title = title;
                dlgSaveAs.Filter = filter;

                dlgSaveAs.RestoreDirectory = true;
                if (dlgSaveAs.ShowDialog() == DialogResult.OK)
                {
                    DataTable dt = _dgvDeviceView.CreateDataTable();
                    string columneName;
                    foreach (DataColumn column in dt.Columns)
                    {
                        // Spaces, colons, percent signs, hashes, ampersands and slashes in column
                        // names become underscores; for example, "Zone Temp: A/B" becomes
                        // "Zone_Temp__A_B".
                        columneName = column.ColumnName.Replace(" ", "_");
                        columneName = columneName.Replace(":", "_");
                        columneName = columneName.Replace("%", "_");
                        columneName = columneName.Replace("#", "_");
                        columneName = columneName.Replace("&", "_");
                        columneName = columneName.Replace("/", "_");
                        column.ColumnName = columneName;
                    }

                    // The sanitized table is written in Excel format to the chosen path.
                    ExportHelper.Export(dt, dlgSaveAs.FileName, ExportHelper.ExportFormat.Excel);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_EXPORT_ERROR.ToString()) + ex.Message,
                                Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_EXPORT_ERROR_TITLE.ToString()),
                                MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }
        #endregion

        #region Serialize/Deserialize
        /// <summary>
        /// Clears the current template first. If deserialization returns null, no columns are built
        /// and the template stays inactive, yet the method still returns true; exceptions pass
        /// through to the caller. Unlike the file load, this does not set the tab title.
        /// </summary>
        public bool LoadDeviceTemplate(XmlReader reader) {
            bool status = false;
            try {
                RemoveDeviceTemplate();
                DeviceTemplate template = _templateManager.DeserializeTemplate(reader);
                if (template != null)
                {
                    _deviceTemplate = template;
                    _initializeDeviceTemplate();
                }
                status = true;
            }
            catch (Exception ex) {
                throw ex;
            }
            return status;
        }

        /// <summary>
        /// Refused while a template is being defined. After the user confirms a file, the current
        /// template is removed; on success the tab shows the template name and the columns are
        /// built, with no rows added.
        /// </summary>
        public void LoadDeviceTemplate()
        {
            if (_definingDeviceTemplate)
                return;
            try
            {
                FileDialog dlgOpen = _getTemplateDialog(eFileDialogType.Open);
                DialogResult dlgResult = dlgOpen.ShowDialog();
                if (dlgResult == DialogResult.OK)
                {
                    RemoveDeviceTemplate();
                    _deviceTemplate = _templateManager.LoadTemplate(dlgOpen.FileName);
                    if (_deviceTemplate != null)
                    {
                        _tabView.Tabs[(int)WatchViewMode.eDevice].Text = _deviceTemplate.TemplateName;
                        _initializeDeviceTemplate();
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_TEMPLATE_LOAD_ERROR.ToString()) + ex.Message,
                    Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_TEMPLATE_LOAD_ERROR_TITLE.ToString()),
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Allowed only while defining, with the template name as the default file name. On a
        /// successful write the template switches from defining to active, which keeps its rows and
        /// stops the header timer.
        /// </summary>
        public void SaveDeviceTemplate()
        {
            if (!_definingDeviceTemplate)
                return;
            try
            {
                FileDialog dlgSave = _getTemplateDialog(eFileDialogType.Save);
                dlgSave.FileName = _deviceTemplate.TemplateName;
                DialogResult dlgResult = dlgSave.ShowDialog();
                if (dlgResult == DialogResult.OK)
                {
                    // update template with user modifications
                    DataGridViewColumn column;
                    // Walks the columns from the first object column in template order. When a
                    // column's name equals the object's name but its header text differs
                    // (case-sensitive), the edited header becomes the description; for example,
                    // column T1 renamed to "Room" stores "Room".
                    int columnIndex = _dgvDeviceView.DeviceColumns;
                    foreach (TemplateObject obj in _deviceTemplate.ObjectList)
                    {
                        if (columnIndex >= 0 && columnIndex < _dgvDeviceView.Columns.Count)
                        {
                            column = _dgvDeviceView.Columns[columnIndex];
                            if (string.Compare(obj.Name, column.Name) == 0 &&
                                string.Compare(obj.Name, column.HeaderText) != 0)
                                obj.Description = column.HeaderText;
                        }
                        ++columnIndex;
                    }
                    if (_templateManager.SerializeTemplate(_deviceTemplate, dlgSave.FileName))
                    {
                        _tabView.Tabs[(int)WatchViewMode.eDevice].Text = _deviceTemplate.TemplateName;
                        _deviceTemplateActive = true;
                        _templateDevice = null;
                        _setDefiningDeviceTemplate(false);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_TEMPLATE_SAVE_ERROR.ToString()) + ex.Message,
                    Utilities.GetTextFromKey(_resourcesManager, eLocalization.KEY_TEMPLATE_SAVE_ERROR_TITLE.ToString()),
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Writes the template only when one is being defined or is active and the device grid has
        /// at least one row; otherwise it returns false.
        /// </summary>
        public bool SerializeDeviceTemplate(XmlWriter writer)
        {
            if (_definingDeviceTemplate || _deviceTemplateActive)
            {
                if (_dgvDeviceView.Rows.Count > 0)
                {
                    return _templateManager.SerializeTemplate(_deviceTemplate, writer);
                }
            }
            return false;
        }

        /// <summary>
        /// Dropping the pending data means a later serialize-session event restores no devices or
        /// objects.
        /// </summary>
        public void ClearSessionInfo()
        {
            _fxDevicesData = null;
            _fxObjectsData = null;
        }

        /// <summary>
        /// The device list comes from the controllers currently shown in the device grid; failures
        /// are logged and thrown again.
        /// </summary>
        public void SerializeWatchedDevices(XmlWriter writer)
        {
            try
            {
                List<IController> deviceList = _dgvDeviceView.GetControllers();
                _serializationManager.SerializeWatchDevices(deviceList, writer);
            }
            catch (Exception exc)
            {
                LogTracer.WriteException("SerializeWatchDevices Error: ", exc);
                throw exc;
            }
        }

        /// <summary>
        /// Only stores the parsed list for _addSessionDevices, which also needs an active template
        /// before any row is created.
        /// </summary>
        public void LoadWatchedDevices(XmlReader reader)
        {
            try
            {
                _fxDevicesData = _serializationManager.DeseralizeWatchedDevicesData(reader);
            }
            catch (Exception exc)
            {
                LogTracer.WriteException("LoadWatchedDevices Error: ", exc);
                throw exc;
            }
        }
        #endregion

        #endregion
    }
}
