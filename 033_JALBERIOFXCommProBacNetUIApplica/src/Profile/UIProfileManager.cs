/*
 * Builds and runs the profile area of the main window: a DotNetBar tab control with two panels,
 * the first showing the BACnet profile as a tree or a list, the second an FX custom point tree.
 * Engine events (connection change, object explore, service completion) are handled privately,
 * while the public handlers are for network-side code to hook to controller selection, removal,
 * status and highlight events. Selection and double-click in the active profile control come back
 * through _changeSelectedObject and _addWatch, which raise HighlightObjectEvent or
 * DoubleClickedObjectEvent. Reading an FX custom point opens a modal wait form that
 * _serviceCompletedEvent closes before it opens a value editor and writes the result back.
 */
#region Using Directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Resources;

using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;

using JALBERIO.BACnet.Core;

using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.DesignByContract;

using JALBERIO.UI.Controls;

using JALBERIO.CommPro.UI.Layout;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.Services;

using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.Profile;
using JALBERIO.FXCommProBacNet.UI.Application.Network;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;

using JALBERIO.UI.Editors;
using DevComponents.DotNetBar;
#endregion

namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
	/// <summary>
	/// UIProfileManager class:
	/// All graphical components regarding profile/fx custom point view
	/// </summary>
	public class UIProfileManager
	{
		#region Members definition
		private BACnetResourcesManager _resourcesManager;
		private LayoutManager _layoutManager;

		// service and object data
		private IObjectManager _objectManager;
		private IServicesManager _servicesManager = null;
		private UIWatchManager _watchManager = null;
		private UINetworkManager _uiNetworkManager = null;
		
		// reference to the main form
		private MainForm _owner = null;

		/// <summary>
		/// Index 0 is the BACnet profile tab panel and index 1 the FX custom points panel; both are
		/// created in _createTabControl before any view is added.
		/// </summary>
		private List<Panel> _profileViewPanelList = null;		// list of panel (1 for each profile view)
		private BACnetProfileListView _profileListView = null;	// profile list view
		private BACnetProfileTreeView _profileTreeView = null;	// profile tree view
		private FxCustomProfileTreeView _fxCustomProfileTreeView = null; // profile tree view
		/// <summary>
		/// Whichever of _profileListView or _profileTreeView currently sits in panel 0;
		/// SetProfileViewMode swaps it and moves the event subscriptions with it.
		/// </summary>
		private IProfileControl _profileControl = null;			// pointer to profile list view or tree view
		private ProfileViewMode _currentViewMode = ProfileViewMode.eTree;	// current profile view mode
		/// <summary>
		/// Keeps the enum default until SortObjects changes it; the views are not sorted with it at
		/// construction.
		/// </summary>
		private SortingMode _currentSortingMode; // current sorting mode
		
		private Hashtable _objectGroupsMap = new Hashtable();	// mapping of object for creating tree
		private DevComponents.DotNetBar.TabControl _tabProfileView = null;
		private TabCreatorHepler _tabCreator;
		/// <summary>
		/// Set by ReadFxcustomPoint and cleared by _serviceCompletedEvent, so a non-null, visible
		/// value means an FX read is still waiting.
		/// </summary>
		private frmScanning _frmWaitForScan = null;
        /// <summary>
        /// Passed to the editor factory when an FX custom point is edited after a successful read.
        /// </summary>
        private eMeasureSystem _currentMeasureSystem;
		#endregion

		#region Events
		// event raised when an object needs to be highlighted
		public event EventHandler<ObjectBaseEventArgs> HighlightObjectEvent;
		/// <summary>
		/// Raised both by AddWatch and by a double-click in the profile control; subscribers do the
		/// actual watch handling.
		/// </summary>
		public event EventHandler<ObjectBaseEventArgs> DoubleClickedObjectEvent;
		#endregion
		#region Methods
		/// <summary>
		/// Fields are assigned before the event subscriptions and _initUI, because _initUI builds
		/// the views with this instance and uses the resources, layout and tab helpers.
		/// </summary>
		public UIProfileManager(LayoutManager lM, IEngineManager eM,UINetworkManager eNM, MainForm owner)
		{
			_resourcesManager = BACnetResourcesManager.Instance();

			_layoutManager = lM;

			_objectManager = eM.ObjectManager;
			_servicesManager = eM.ServicesManager;

			this._owner = owner;

			// create tab control helper
			_tabCreator = new TabCreatorHepler(_resourcesManager);
            _uiNetworkManager = eNM;


            // A lost connection (status false) clears the profile through RemoveProfile.
            eM.ConnectionManager.ConnectionStatusChangeEvent +=
                new ConnectionStatusChangeHandler(_connectionStatusChangeEventHandler);
			
			// register delegates to receive events
            _objectManager.ExploreObjectEvent +=
                new EventHandler<ObjectEventArgs>(_exploreObjectEvent);

            _servicesManager.ServiceCompletedEvent +=
                new EventHandler<ServiceEventArgs>(_serviceCompletedEvent);

            // Must come after every field above is set; it leaves _profileControl pointing at the
            // view for _currentViewMode, which the public methods then use.
            _initUI();
		}

        /// <summary>
        /// Nothing is shown if the services manager refuses the request, but the log message is
        /// added in both cases.
        /// </summary>
        public void ReadFxcustomPoint(IFxCustomItem customItem)
        {
            //	retrieve objects list from the profile
            bool ret = this._servicesManager.ReadFxCustomItem(customItem);

            if (ret)
            {
                // start service state
                string text = _resourcesManager.GetTextFromKey(eLocalization.KEY_READ_FX_CUSTOM_DATA);

                // creates the sincro object
                ServiceManagerSynchOperation sycro = new ServiceManagerSynchOperation(_servicesManager);

                // creates the form
                _frmWaitForScan = new frmScanning(text, sycro);
                _frmWaitForScan.Owner = this._owner;
                // Blocks until the form is closed; _serviceCompletedEvent does that when the read
                // finishes and then opens the editor or error report.
                _frmWaitForScan.ShowDialog();
            }

            // add message to the main form text area
            _owner.AddMessageToLogger(_resourcesManager.GetTextFromKey(eLocalization.KEY_READ_FX_CUSTOM_DATA));
        }

		public void SetWatchManager(UIWatchManager WatchManager)
		{
			_watchManager = WatchManager;

			// Only the BACnet list and tree views get the watch manager; the FX custom tree view
			// is not given it here.
			_profileListView.SetWatchManager(_watchManager);
			_profileTreeView.SetWatchManager(_watchManager);
		}

		// empty profile data
		public void RemoveProfile()
		{
			// Clears the on-screen items before the engine's profile data, then disables the FX
			// tab so it cannot show stale points.
			_profileControl.RemoveProfileItems();
			_objectManager.RemoveProfile();

			// disable fx tab
			this._tabCreator.SetTabPageState(_resourcesManager.GetString(TabProfileView.KEY_FX_CUSTOM_POINTS.ToString()), false);
		}

		public void AddWatch(ICommProObject o)
		{
			// Needs SetWatchManager to have been called first, since the check goes through
			// _watchManager.
			Check.Ensure(_watchManager.IsWatchSupported(o.Type()));

			// add message to the main form text area
			string str = Utilities.GetTextFromKey(eLocalization.KEY_ADD_WATCH) + " " + Utilities.GetTextFromKey(eLocalization.KEY_OBJECT_NAME) + " " + o.Name();
			_owner.AddMessageToLogger(str);

			// add request to add watch
			if (this.DoubleClickedObjectEvent != null)
			{
				// Passes the same success status that _addWatch uses, so subscribers cannot tell
				// the two sources apart.
				this.DoubleClickedObjectEvent(this, new ObjectBaseEventArgs(o, OperationStatus.eSuccess));
			}
		}

		public IController CurrentController()
		{
			return _objectManager.CurrentController();
		}

		public ICommProObject CurrentObject()
		{
			return _objectManager.CurrentObject();
		}

		public bool IsP2PPluginOpen
		{
			get
			{
				return _uiNetworkManager.IsP2PPluginOpen;
			}
		}
		#endregion

		#region Properties definition
		public ProfileViewMode CurrentViewMode
		{
			get { return _currentViewMode; }
		}

		public SortingMode CurrentSortingMode
		{
			get { return _currentSortingMode; }
		}
		#endregion

		#region Private methods
		// change the profile view according to passed mode
		public void SetProfileViewMode(ProfileViewMode mode)
		{
			// Unsubscribing before the swap stops the outgoing control from still raising
			// selection or watch events; removal works because a new delegate to the same method
			// and target compares equal.
			_profileControl.SelectedObjectEvent -= new EventHandler<ProfileControlEventArgs>(_changeSelectedObject);
			_profileControl.AddToWatchObjectEvent -= new EventHandler<ProfileControlEventArgs>(_addWatch);

			// Clears the outgoing control; items are rebuilt below only when the current
			// controller's profile has been explored.
			_profileControl.RemoveProfileItems();
			_currentViewMode = mode;

			// Only panel 0 changes; the FX custom tree in panel 1 is untouched by the mode.
			Panel panel = _profileViewPanelList[0];

			if (mode == ProfileViewMode.eList)
			{
				panel.Controls.Remove(_profileTreeView);
				panel.Controls.Add(_profileListView);
				_profileControl = _profileListView;
			}
			else
			{
				panel.Controls.Remove(_profileListView);
				panel.Controls.Add(_profileTreeView);
				_profileControl = _profileTreeView;
			}
			
			_profileControl.SelectedObjectEvent += new EventHandler<ProfileControlEventArgs>(_changeSelectedObject);
			_profileControl.AddToWatchObjectEvent += new EventHandler<ProfileControlEventArgs>(_addWatch);

			// CurrentController() is called twice here, and a null controller or an unexplored
			// profile leaves the new control empty.
			if ((_objectManager.CurrentController() != null) && (_objectManager.CurrentController().IsProfileExplored))
				_makeAllProfileItems(_objectManager.CurrentController());
		
			// Restores the previous selection in the new control, except when the selected object
			// is the Device object.
			if ((_objectManager.CurrentObject() != null) && (_objectManager.CurrentObject().Type() != eBACnetObjectTypes.Device))
				_profileControl.HighlightObject(_objectManager.CurrentObject());
		}

		public void SortObjects(SortingMode mode)
		{
			// A repeated mode does nothing, so the control is not re-sorted needlessly.
			if (_currentSortingMode != mode)
			{
				_currentSortingMode = mode;

				if (_profileControl != null)
					_profileControl.Sort(mode);
			}
		}
		#region EngineEventsHandlers
		public void ExploreProfileHandler(object sender, ExploreProfileArgs e)
		{
			// Only a successful explore rebuilds the items and brings the BACnet profile tab
			// (index 0) to the front.
			if (e.OperationStatus == OperationStatus.eSuccess)
			{
				//	make items of profile view
				_makeAllProfileItems(_objectManager.CurrentController());

				// make profile visible
				_tabProfileView.SelectedTabIndex = 0;

				// set osition to FX custom tab
				string key = _resourcesManager.GetString(TabProfileView.KEY_FX_CUSTOM_POINTS.ToString());
			}
		}

		public void SelectedControllerHandler(object sender, NetworkEventArgs e)
		{
			// Only the first controller in the list is used, so the list must hold at least one.
			_changeSelectedController(e.controllerList[0]);
			_objectManager.SelectObject(e.controllerList[0].DeviceObject());
		}

		public void RemoveProfileHandler(object sender, ServiceEventArgs e)
		{
			RemoveProfile();
		}

		public void RemoveControllerHandler(object sender, NetworkEventArgs e)
		{
			RemoveProfile();
		}

		public void ControllerStatusHandler(object sender, NetworkEventArgs e)
		{
			// Again only the first controller of the list is applied.
			_profileControl.EnableProfileItems(e.controllerList[0]);
		}

		public void ControllerNameChangedHandler(object sender, NetworkEventArgs e)
		{
		}
		
		public void HighlightObjectHandler(object sender, ObjectBaseEventArgs ev)
		{
			// Rejects an event carrying no object before it reaches the profile control.
			Check.Ensure(ev.Object != null);
			_profileControl.HighlightObject(ev.Object);
		}
		#endregion

		#region Private methods
		private void _exploreObjectEvent(object sender, ObjectEventArgs e)
		{
			// set default cursor
			_owner.Cursor = Cursors.Default;
		}

        private void _connectionStatusChangeEventHandler(object sender, ConnectionEventArgs e) 
        {

            // False means the connection dropped; a true status leaves the profile as it is.
            if (e.ConnectionStatus == false)
			{
				RemoveProfile();
            }
        }

		// which service has completed?
		private void _serviceCompletedEvent(object sender, ServiceEventArgs e)
		{
			// Null when the event is not an FX custom service; fx is dereferenced only inside the
			// branches below.
			FxCustomServiceArgs fx = e as FxCustomServiceArgs;

			// default cursor
			_owner.Cursor = Cursors.Default;
			
			// manage only WAIT FOM with FX custom point
			if ((_frmWaitForScan != null) && _frmWaitForScan.Visible)
			{
				// Disposed only once the editor or the report below is closed: Mono ends a modal dialog at
				// once when it is opened inside the loop of a modal form already disposed.
				frmScanning waitForm = _frmWaitForScan;
				// Closing and nulling here ends the ShowDialog in ReadFxcustomPoint and stops a
				// later completion from taking this branch again.
				_frmWaitForScan.Close();
				_frmWaitForScan = null;

				// Example: a successful eReadFxCustomItem opens an editor on the read item; any
				// other successful service just closes the wait form.
				if (e.type == ServiceType.eReadFxCustomItem && e.OperationStatus == OperationStatus.eSuccess)
				{
					// creates editor factory
					IEditorfactory factory = new EditorFactory();

					// editor factory generation
					IItemEditor editor = factory.CreateEditor(_currentMeasureSystem, fx.FxCustomItem.IItem);

					// start editor
					editor.ControlOwner = _owner;
					// Centers the editor on the main form, which is set as its owner just above.
					editor.StartPos = FormStartPosition.CenterParent;
					editor.ShowEditor();

					// if values have changed send signal
					if (editor.DialogResult == DialogResult.OK)
					{
						// Only OK writes the edited value; a cancelled editor leaves the item and
						// the controller unchanged.
						fx.FxCustomItem.IItem.Value = editor.Value;
						_servicesManager.WriteFxCustomItem(fx.FxCustomItem);
					}
				}
				else if (e.OperationStatus == OperationStatus.eError)
				{
					// build messages
					string Title_col1 = _resourcesManager.GetTextFromKey(eLocalization.KEY_OBJECT_NAME);
					// The second column title joins the localized object-name label with the name
					// of the FX point's owner object.
					string Title_col2 = _resourcesManager.GetTextFromKey(eLocalization.KEY_OBJECT_NAME) + ":" + fx.FxCustomItem.Owner.Name();
					string fixMessage = _resourcesManager.GetTextFromKey(eLocalization.KEY_ERROR_READING_FX_CUSTOM_POINT);
					string ObjectType = _resourcesManager.GetTextFromKey(eLocalization.KEY_FX_CUSTOM_POINT);

					// creates for showing operation report
					FrmOperationReport frmOpeRepo = new FrmOperationReport(
						Title_col1, Title_col2, ObjectType, fixMessage);
					// The error report is shown modally, so the wait form is disposed only after
					// the user closes it.
					frmOpeRepo.ShowDialog();
				}
				waitForm.Dispose();
			}
		}
		#endregion

		// init the profile UI
		protected void _initUI()
		{
			// create list manager tool window
			_createTabControl();

			// _createTabControl must have assigned _tabProfileView before it is docked by the
			// layout manager.
			Check.Ensure(_tabProfileView != null);
            // Docks the tab control as the profile view window, oriented horizontally, with only
            // the second dimension set to a maximum percentage.
            _layoutManager.AddWindow(eWindowIDs.KEY_WIN_PROFILE_VIEW.ToString(), (int)dockType.Manager, _tabProfileView, 0, eWindowOrientation.Horizontal, eDimension.NONE, eDimension.Percentage_Max);			
			
			_profileListView = new BACnetProfileListView(this, _owner, _resourcesManager);
			_profileTreeView = new BACnetProfileTreeView(this, _owner, _resourcesManager);
			_fxCustomProfileTreeView = new FxCustomProfileTreeView(this, _owner);
			// The FX tree goes straight into panel 1; panel 0 is filled by SetProfileViewMode
			// below.
			_profileViewPanelList[1].Controls.Add(_fxCustomProfileTreeView);

			// Gives SetProfileViewMode a control to unsubscribe and clear; with the default eTree
			// it removes the tree view (not yet added) and then adds it.
			_profileControl = _profileTreeView;
			_tabProfileView.SelectedTabIndex = 0;

			SetProfileViewMode(_currentViewMode);
		} //end

		private void _changeSelectedController(IController controller)
		{
			// With a previous controller, its profile is cleared first and the FX tab state
			// follows whether the new controller is an FX one.
			if (_objectManager.CurrentController() != null)
			{
				RemoveProfile();
				// modify the state of fx custom tab
				this._tabCreator.SetTabPageState(_resourcesManager.GetString(TabProfileView.KEY_FX_CUSTOM_POINTS.ToString()), controller.IsFx());
			}

			// The later calls read the controller back through _objectManager.CurrentController()
			// rather than using the parameter.
			_objectManager.SelectObject(controller.DeviceObject());

			// if the device object has not bee explored, show the proper form
			if (!controller.DeviceObject().IsExplored)
			{
				if (controller.IsProfileExplored)
					_makeAllProfileItems(_objectManager.CurrentController());

				_showWaitForm();
			}
			else
			{
				if (controller.IsProfileExplored)
					_makeAllProfileItems(_objectManager.CurrentController());
			}

			// Item enabling is applied on both the explored and unexplored paths.
			_profileControl.EnableProfileItems(_objectManager.CurrentController());

			string msg = Utilities.GetTextFromKey(eLocalization.KEY_SELECTION_CONTROLLER);
			// The log text ends with the MAC address of the newly current controller.
			msg += _objectManager.CurrentController().MacAddress.ToString();
			_owner.AddMessageToLogger(msg);
		}

		private void _changeSelectedObject(object sender, ProfileControlEventArgs e)
		{
			ICommProObject o = e.Object;

			// A null object breaks the contract; a missing or offline controller only makes the
			// selection ignored.
			Check.Require(o != null);
			if (_objectManager.CurrentController() == null)
				return;
			if (_objectManager.CurrentController().NetworkStatus == NetworkStatus.Online)
			{
				_objectManager.SelectObject(o);

				if (this.HighlightObjectEvent != null)
				{
					this.HighlightObjectEvent(this, new ObjectBaseEventArgs(o, OperationStatus.eSuccess));
				}
				
				if (!o.IsExplored)
					_showWaitForm();

				// modify the request message
                string str = Utilities.GetTextFromKey(eLocalization.KEY_SELECTION_OBJECT);
                // An empty name falls back to the BACnet object identifier, so the log line never
                // ends with an empty object name.
                if (o.Name().Length > 0)
                    str += o.Name();
                else
                    str += o.BACnetObjectIdentifier().ToString();
				_owner.AddMessageToLogger(str);
			}
		} //end

		private void _showWaitForm()
		{
		}

		// update the profile with selected controller
		private void _makeAllProfileItems(IController controller)
		{
			// make the items of the selected controller profile
			_profileControl.MakeProfileItems(controller);

			// make components
			if (controller.IsFx())
				_fxCustomProfileTreeView.MakeProfileItems(controller);

			// modify the state of fx custom tab
			this._tabCreator.SetTabPageState(_resourcesManager.GetString(TabProfileView.KEY_FX_CUSTOM_POINTS.ToString()), controller.IsFx());
		}

		// create the tab control
		private bool _createTabControl()
		{
			bool isPosDone = true;

			// creates panel
			_profileViewPanelList = new List<Panel>();

			// tab 1
			Panel p = new Panel();
			p.Dock = DockStyle.Fill;
			_profileViewPanelList.Add(p);

			// tab 2
			p = new Panel();
			p.Dock = DockStyle.Fill;
			this._profileViewPanelList.Add(p);

            string title = _resourcesManager.GetString(TabProfileView.KEY_BACNET_PROFILE.ToString());
            // Both tabs are keyed by the enum name; the FX custom points tab is added with false,
            // the state RemoveProfile later sets through SetTabPageState.
            _tabCreator.AddTabPage(title, TabProfileView.KEY_BACNET_PROFILE.ToString(), Resources.Ashrae, _profileViewPanelList[0], true);

            title = _resourcesManager.GetString(TabProfileView.KEY_FX_CUSTOM_POINTS.ToString());
            _tabCreator.AddTabPage(title, TabProfileView.KEY_FX_CUSTOM_POINTS.ToString(), Resources.Custom_Point, _profileViewPanelList[1], false);

            // The helper's tab control is what _initUI docks and what the public handlers select
            // tabs on.
            _tabProfileView = _tabCreator.GetDotNetBarTabControl();

			return isPosDone;
		}//end createTabControl

		private void _addWatch(object sender, ProfileControlEventArgs e)
		{
			ICommProObject o = e.Object;

			Check.Require(o != null);
			// Double-clicks on objects whose owning controller is offline are ignored, so no watch
			// request is raised for them.
			if (o.Owner.NetworkStatus != NetworkStatus.Online)
				return;

			// add the object to the watch manager
			if (this.DoubleClickedObjectEvent != null)
			{
				this.DoubleClickedObjectEvent(this, new ObjectBaseEventArgs(o, OperationStatus.eSuccess));
			}
		}
		#endregion
	}
}
