/*
 * Builds the application's menu bar and toolbars as DotNetBar ButtonItems, hands them to the
 * LayoutManager, and turns item clicks into calls on the session, connection, network and watch
 * managers. Every item is created disabled. Engine and watch-template events then enable or
 * disable items by position: an enum value cast to int picks the entry, so enum values and the
 * order of Add calls must stay in step. Each item name carries a prefix plus a key name. The click
 * callback registered in the constructor strips the prefix and compares the rest with enum member
 * names.
 */
using DevComponents.DotNetBar;
using JALBERIO.CommPro.UI;
using JALBERIO.CommPro.UI.Layout;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Connection;
using JALBERIO.FXCommProBacNet.UI.Application.Network;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.UI.Application.Session;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;
using JALBERIO.UI;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Collections.Generics;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application.Forms
{
	public class UIBarsHandler
	{
		/// <summary>
		/// Menu and toolbar names start with one of these prefixes so the click callback can strip
		/// them back to the bare key name.
		/// </summary>
		private const string MENU_BAR_ITEM_PREFIX = "_mnuBar";
		private const string TOOL_BAR_ITEM_PREFIX = "_toolBar";

		private BACnetResourcesManager _rsm;
		private LayoutManager _layoutManager;
		private MainForm _mainForm;

		private UINetworkManager _UINetworkManager;
		private UISessionManager _UISessionManager;
		private UIConnectionManager _UIConnManager;
		private UIWatchManager _UIWatchManager;

		/// <summary>
		/// Top-level menus in the order they were added; SetSubMenuItemStatus reaches the Nth entry
		/// with an eMenuBar value of N.
		/// </summary>
		private List<ButtonItem> _MenuBar;
		/// <summary>
		/// Buttons of each toolbar; a button's position in its list is the index used by
		/// _toolBarSetSubMenuItemStatus.
		/// </summary>
		private Dictionary<eToolBar, List<ButtonItem>> _toolbarsMap;

		public UIBarsHandler (LayoutManager lM, MainForm mainForm)
		{
			_rsm = BACnetResourcesManager.Instance ();
			_layoutManager = lM;
			// The click callback is wired before any manager is supplied; the manager fields stay
			// null until the Set... methods below run.
			_layoutManager.SetClickedItemCallBack (_itemClickedCallBack);
			_mainForm = mainForm;
			_MenuBar = new List<ButtonItem> ();
			_toolbarsMap = new Dictionary<eToolBar, List<ButtonItem>> ();
		}

		/// <summary>
		/// On ConnectionEventArgs, a status of true enables save session, close connection, scan,
		/// remove all, box flow test and the toolbar close and scan buttons, and disables both
		/// open-connection entries; false reverses each of these. On NetworkEventArgs, save session
		/// is enabled only when the sender reports at least one controller. Any other argument type
		/// changes nothing.
		/// </summary>
		public void UIBarsStatusChanged (object sender, EngineEventArgs e)
		{
			if (e is ConnectionEventArgs) {
				ConnectionEventArgs arg = (ConnectionEventArgs)e;
				SetSubMenuItemStatus (eMenuBar.KEY_FILE, (int)eMenuBarFile.KEY_SAVE_SESSION, arg.ConnectionStatus);
				SetSubMenuItemStatus (eMenuBar.KEY_CONNECTION, (int)eMenuBarConnection.KEY_OPEN_CONNECTION, !arg.ConnectionStatus);
				SetSubMenuItemStatus (eMenuBar.KEY_CONNECTION, (int)eMenuBarConnection.KEY_CLOSE_CONNECTION, arg.ConnectionStatus);
				SetSubMenuItemStatus (eMenuBar.KEY_NETWORK, (int)eMenuBarNetwork.KEY_SCAN, arg.ConnectionStatus);
				SetSubMenuItemStatus (eMenuBar.KEY_NETWORK, (int)eMenuBarNetwork.KEY_REMOVE_ALL, arg.ConnectionStatus);
				SetSubMenuItemStatus (eMenuBar.KEY_TOOLS, (int)eMenuBarTools.KEY_BOX_FLOW_TEST, arg.ConnectionStatus);
				_toolBarSetSubMenuItemStatus (eToolBar.Connection, (int)eToolBarConnection.KEY_OPEN_CONNECTION, !arg.ConnectionStatus);
				_toolBarSetSubMenuItemStatus (eToolBar.Connection, (int)eToolBarConnection.KEY_CLOSE_CONNECTION, arg.ConnectionStatus);
				_toolBarSetSubMenuItemStatus (eToolBar.Network, (int)eToolBarNetwork.KEY_SCAN, arg.ConnectionStatus);
			} else if (e is NetworkEventArgs) {
				// For network events the sender must be an INetworkManager, otherwise this cast
				// throws InvalidCastException.
				INetworkManager networkManager = (INetworkManager)sender;
				// The controllers are copied only so they can be counted.
				VisitableList<IController> networks = new VisitableList<IController> ();
				networks.AddRange (networkManager.ControllerList ());
				if (networks.Count > 0) {
					SetSubMenuItemStatus (eMenuBar.KEY_FILE, (int)eMenuBarFile.KEY_SAVE_SESSION, true);
				} else {
					SetSubMenuItemStatus (eMenuBar.KEY_FILE, (int)eMenuBarFile.KEY_SAVE_SESSION, false);
				}
			}
		}

		/// <summary>
		/// While a template is being defined only template save is enabled, otherwise only template
		/// load.
		/// </summary>
		public void UIWatchTemplateStatusChanged (object sender, UIWatchManager.WatchTemplateEventArgs e)
		{
			SetSubMenuItemStatus (eMenuBar.KEY_FILE, (int)eMenuBarFile.KEY_DEVICE_TEMPLATE_SAVE, e.DefiningTemplate);
			SetSubMenuItemStatus (eMenuBar.KEY_FILE, (int)eMenuBarFile.KEY_DEVICE_TEMPLATE_LOAD, !e.DefiningTemplate);
		}

		/// <summary>
		/// This setter and the three below only store the reference that _itemClickedCallBack uses
		/// later.
		/// </summary>
		public void SetUIConnectionManager (UIConnectionManager UIConnManager)
		{
			this._UIConnManager = UIConnManager;
		}

		public void SetUINetworkManager (UINetworkManager UINetworkManager)
		{
			this._UINetworkManager = UINetworkManager;
		}

		public void SetUISessionManager (UISessionManager session)
		{
			this._UISessionManager = session;
		}

		public void SetUIWatchManager (UIWatchManager UIWatchManager)
		{
			this._UIWatchManager = UIWatchManager;
		}

		#region Create File_Menu, Tools_Menu, Network_Menu, Connection_Menu and all subMenuItems

		/// <summary>
		/// Adds six top-level menus, File, Connection, Network, Tools, View and About, in that
		/// order, then passes them to the layout manager. Within each menu, the order of the
		/// SubItems.Add calls is what the eMenuBarFile, eMenuBarConnection and similar indices
		/// refer to, so reordering them changes which item a status call reaches.
		/// </summary>
		public void CreateFxCommProMenuBar ()
		{

			string keyString = "";
			ButtonItem btnItem;
			ButtonItem subBtn;

			keyString = eMenuBar.KEY_FILE.ToString ();
			btnItem = new ButtonItem (MENU_BAR_ITEM_PREFIX + keyString, _rsm.GetTextFromKey (eLocalization.KEY_FILE));
			_MenuBar.Add (btnItem);
			{
				subBtn = _createSubMenuItem (eLocalization.KEY_LOAD_SESSION, Resources.Load, false);
				btnItem.SubItems.Add (subBtn);

				subBtn = _createSubMenuItem (eLocalization.KEY_SAVE_SESSION, Resources.save, false);
				btnItem.SubItems.Add (subBtn);
				// BeginGroup true starts a new group before the template entries, and again before
				// Exit.
				subBtn = _createSubMenuItem (eLocalization.KEY_DEVICE_TEMPLATE_LOAD, Resources.Load, true);
				btnItem.SubItems.Add (subBtn);
				subBtn = _createSubMenuItem (eLocalization.KEY_DEVICE_TEMPLATE_SAVE, Resources.save, false);
				btnItem.SubItems.Add (subBtn);
				btnItem.SubItems.Add (_createSubMenuItem (eLocalization.KEY_EXIT, null, true));
			}

			keyString = eMenuBar.KEY_CONNECTION.ToString ();
			btnItem = new ButtonItem (MENU_BAR_ITEM_PREFIX + keyString, _rsm.GetTextFromKey (eLocalization.KEY_CONNECTION));
			_MenuBar.Add (btnItem);
			{
				subBtn = _createSubMenuItem (eLocalization.KEY_OPEN_CONNECTION, Resources.web_connect, false);
				btnItem.SubItems.Add (subBtn);

				subBtn = _createSubMenuItem (eLocalization.KEY_CLOSE_CONNECTION, Resources.delete, false);
				btnItem.SubItems.Add (subBtn);
			}

			keyString = eMenuBar.KEY_NETWORK.ToString ();
			btnItem = new ButtonItem (MENU_BAR_ITEM_PREFIX + keyString, _rsm.GetTextFromKey (eLocalization.KEY_NETWORK));
			_MenuBar.Add (btnItem);
			{
				subBtn = _createSubMenuItem (eLocalization.KEY_SCAN, Resources.network_find, false);
				// F5 triggers Scan; Settings below gets F7.
				subBtn.Shortcuts.Add (eShortcut.F5);
				btnItem.SubItems.Add (subBtn);

				subBtn = _createSubMenuItem (eLocalization.KEY_REMOVE_ALL, Resources.remove, false);
				btnItem.SubItems.Add (subBtn);
			}

			keyString = eMenuBar.KEY_TOOLS.ToString ();
			btnItem = new ButtonItem (MENU_BAR_ITEM_PREFIX + keyString, _rsm.GetTextFromKey (eLocalization.KEY_TOOLS));
			_MenuBar.Add (btnItem);
			{
				subBtn = _createSubMenuItem (eLocalization.KEY_SETTINGS, null, false);
				subBtn.Shortcuts.Add (eShortcut.F7);
				btnItem.SubItems.Add (subBtn);

				// The icon resource is converted to a bitmap because _createSubMenuItem takes an
				// Image.
				subBtn = _createSubMenuItem (eLocalization.KEY_BOX_FLOW_TEST, Resources.FXVMA.ToBitmap (), true);
				btnItem.SubItems.Add (subBtn);

			}

			// View gets no sub-items here; SetSubMenuItemStatus does nothing for a menu with an
			// empty SubItems list.
			keyString = eMenuBar.KEY_VIEW.ToString ();
			btnItem = new ButtonItem (MENU_BAR_ITEM_PREFIX + keyString, _rsm.GetTextFromKey (eLocalization.KEY_VIEW));
			_MenuBar.Add (btnItem);

			keyString = eMenuBar.KEY_ABOUT.ToString ();
			btnItem = new ButtonItem (MENU_BAR_ITEM_PREFIX + keyString, _rsm.GetTextFromKey (eLocalization.KEY_ABOUT));
			_MenuBar.Add (btnItem);
			{
				btnItem.SubItems.Add (_createSubMenuItem (eLocalization.KEY_ABOUT_INFO, null, false));
			}

			// The localized Windows caption and index 4 go to AddMenuBar together with the menu
			// list.
			string windowFormItem = _rsm.GetTextFromKey (eLocalization.KEY_WINDOWS);
			int windowFormIndex = 4;
			_layoutManager.AddMenuBar (_MenuBar, windowFormItem, windowFormIndex);
		}

		/// <summary>
		/// Builds the Generic, Network and Connection toolbars, each button created disabled,
		/// stores them in _toolbarsMap and adds each one to the layout. It then sets the
		/// disconnected starting state: open connection, settings and about are enabled, while
		/// close connection and scan are disabled. AutoScan is never enabled here.
		/// </summary>
		public void CreateFxCommProToolBars ()
		{
			string toolBarItems = string.Empty;
			List<ButtonItem> buttonItemsList = new List<ButtonItem> ();

			buttonItemsList = new List<ButtonItem> ();
			toolBarItems = eToolBarGeneric.KEY_SETTINGS.ToString ();
			buttonItemsList.Add (_createButtonItem (toolBarItems, Resources.exec));
			toolBarItems = eToolBarGeneric.KEY_ABOUT_INFO.ToString ();
			buttonItemsList.Add (_createButtonItem (toolBarItems, Resources.about));
			// Dictionary.Add throws ArgumentException on a repeated key, so a second call of this
			// method fails here.
			_toolbarsMap.Add (eToolBar.Generic, buttonItemsList);

			buttonItemsList = new List<ButtonItem> ();
			toolBarItems = eToolBarNetwork.KEY_SCAN.ToString ();
			buttonItemsList.Add (_createButtonItem (toolBarItems, Resources.search));
			toolBarItems = eToolBarNetwork.KEY_AUTOSCAN.ToString ();
			buttonItemsList.Add (_createButtonItem (toolBarItems, Resources.favorits));
			_toolbarsMap.Add (eToolBar.Network, buttonItemsList);

			buttonItemsList = new List<ButtonItem> ();
			toolBarItems = eToolBarConnection.KEY_OPEN_CONNECTION.ToString ();
			buttonItemsList.Add (_createButtonItem (toolBarItems, Resources.web_connect));
			toolBarItems = eToolBarConnection.KEY_CLOSE_CONNECTION.ToString ();
			buttonItemsList.Add (_createButtonItem (toolBarItems, Resources.delete));
			_toolbarsMap.Add (eToolBar.Connection, buttonItemsList);

			foreach (List<ButtonItem> items in _toolbarsMap.Values) {
				_layoutManager.AddToolBar (0, items);
			}
			// This is the state shown before any ConnectionEventArgs arrives.
			_toolBarSetSubMenuItemStatus (eToolBar.Connection, (int)eToolBarConnection.KEY_OPEN_CONNECTION, true);
			_toolBarSetSubMenuItemStatus (eToolBar.Connection, (int)eToolBarConnection.KEY_CLOSE_CONNECTION, false);
			_toolBarSetSubMenuItemStatus (eToolBar.Network, (int)eToolBarNetwork.KEY_SCAN, false);
			_toolBarSetSubMenuItemStatus (eToolBar.Generic, (int)eToolBarGeneric.KEY_SETTINGS, true);
			_toolBarSetSubMenuItemStatus (eToolBar.Generic, (int)eToolBarGeneric.KEY_ABOUT_INFO, true);
		}

		/// <summary>
		/// Looks up the top-level menu by the enum's integer value and its sub-item by ItemIdx,
		/// then sets Enabled. Nothing happens before CreateFxCommProMenuBar has filled _MenuBar, or
		/// for a menu without sub-items.
		/// </summary>
		public void SetSubMenuItemStatus (eMenuBar MenuBar, int ItemIdx, bool State)
		{
			int idxMenu = (int)MenuBar;
			if (_MenuBar != null && _MenuBar.Count > 0 && idxMenu <= _MenuBar.Count) {
				ButtonItem btnItem = _MenuBar [idxMenu];
				if (btnItem.SubItems.Count > 0 && ItemIdx <= btnItem.SubItems.Count) {
					btnItem.SubItems [ItemIdx].Enabled = State;
				}
			}
		}

		/// <summary>
		/// Nothing happens for an unknown toolbar or an empty list; otherwise ItemIdx indexes the
		/// list directly, and an index past the end throws ArgumentOutOfRangeException.
		/// </summary>
		private void _toolBarSetSubMenuItemStatus (eToolBar ToolBar, int ItemIdx, bool State)
		{
			List<ButtonItem> buttonItemsList = null;
			bool result = _toolbarsMap.TryGetValue (ToolBar, out buttonItemsList);
			if (result && buttonItemsList != null && buttonItemsList.Count > 0) {
				buttonItemsList [ItemIdx].Enabled = State;
			}
		}

		#endregion

		/// <summary>
		/// The name is the menu prefix plus the eLocalization key name, so the click callback gets
		/// the key name back; the caption is the localized text for that same key.
		/// </summary>
		private ButtonItem _createSubMenuItem (eLocalization localizationString, Image btnImage, bool BeginGroup)
		{
			ButtonItem subBtn = new ButtonItem (MENU_BAR_ITEM_PREFIX + localizationString.ToString (), _rsm.GetTextFromKey (localizationString));
			subBtn.Enabled = false;
			if (btnImage != null) {
				subBtn.Image = btnImage;
			}
			subBtn.BeginGroup = BeginGroup;
			return subBtn;
		}

		/// <summary>
		/// The caption and tooltip both come from the same localized key text.
		/// </summary>
		private ButtonItem _createButtonItem (string ItemKey, Image btnImage)
		{
			ButtonItem btnItem = new ButtonItem (TOOL_BAR_ITEM_PREFIX + ItemKey, _rsm.GetTextFromKey (ItemKey));
			btnItem.Image = btnImage;
			btnItem.Tooltip = _rsm.GetTextFromKey (ItemKey);
			btnItem.Enabled = false;
			return btnItem;
		}

		/// <summary>
		/// Shown instead of the requested action when the network manager is missing or reports its
		/// P2P plugin open.
		/// </summary>
		private void _showP2PWarning ()
		{
			BACnetResourcesManager rsm = BACnetResourcesManager.Instance ();
			MessageBox.Show (rsm.GetTextFromKey (eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsm.GetTextFromKey (eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
		}

		/// <summary>
		/// Strips the prefix, for example "_mnuBar" plus "KEY_SCAN" becomes "KEY_SCAN". The rest is
		/// compared with both menu and toolbar enum names, so a menu item and a toolbar button with
		/// the same key name run the same action. The prefix is removed from the start, assuming
		/// the name begins with it.
		/// </summary>
		private void _itemClickedCallBack (string ItemName)
		{
			if (ItemName.Contains (MENU_BAR_ITEM_PREFIX)) {
				ItemName = ItemName.Substring (MENU_BAR_ITEM_PREFIX.Length);
			} else if (ItemName.Contains (TOOL_BAR_ITEM_PREFIX)) {
				ItemName = ItemName.Substring (TOOL_BAR_ITEM_PREFIX.Length);
			}

			if (ItemName == eMenuBarFile.KEY_LOAD_SESSION.ToString ()) {
				// Only FxSerializeSessionException is caught and shown; any other exception
				// propagates to the caller of the callback.
				try {
					_UISessionManager.LoadSession ();
				} catch (FxSerializeSessionException ex) {
					MessageBox.Show (ex.Message, "Error during session loading.", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}

			if (ItemName == eMenuBarFile.KEY_SAVE_SESSION.ToString ()) {
				try {
					_UISessionManager.SaveSession ();
				} catch (FxSerializeSessionException ex) {
					MessageBox.Show (ex.Message, "Error during session saving.", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}

			if (ItemName == eMenuBarFile.KEY_DEVICE_TEMPLATE_LOAD.ToString ()) {
				try {
					_UIWatchManager.LoadDeviceTemplate ();
				} catch (FxSerializeSessionException ex) {
					MessageBox.Show (ex.Message, "Error during device template loading.", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
			if (ItemName == eMenuBarFile.KEY_DEVICE_TEMPLATE_SAVE.ToString ()) {
				try {
					_UIWatchManager.SaveDeviceTemplate ();
				} catch (FxSerializeSessionException ex) {
					MessageBox.Show (ex.Message, "Error during device template saving.", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}

			// Exit and the connection and network actions run only when _UINetworkManager is set
			// and its P2P plugin is not open.
			if (ItemName == eMenuBarFile.KEY_EXIT.ToString ()) {
				if (_UINetworkManager != null && !_UINetworkManager.IsP2PPluginOpen) {
					_mainForm.Close ();
				} else {
					_showP2PWarning ();
				}
			}

			if ((ItemName == eMenuBarConnection.KEY_OPEN_CONNECTION.ToString ()) ||
				(ItemName == eToolBarConnection.KEY_OPEN_CONNECTION.ToString ())) {
				if (_UINetworkManager != null && !_UINetworkManager.IsP2PPluginOpen) {
					_UIConnManager.ShowConnectionForm ();
				} else {
					_showP2PWarning ();
				}
			}

			if (ItemName == eMenuBarConnection.KEY_CLOSE_CONNECTION.ToString ()) {
				if (_UINetworkManager != null && !_UINetworkManager.IsP2PPluginOpen) {
					_UIConnManager.ShowConnectionFormClosing ();
				} else {
					_showP2PWarning ();
				}
			} else if ((ItemName == eMenuBarNetwork.KEY_SCAN.ToString ()) ||
				(ItemName == eToolBarNetwork.KEY_SCAN.ToString ())) {
				if (_UINetworkManager != null && !_UINetworkManager.IsP2PPluginOpen) {
					_UINetworkManager.ScanNetwork ();
				} else {
					_showP2PWarning ();
				}
			} else if (ItemName == eMenuBarNetwork.KEY_REMOVE_ALL.ToString ()) {
				if (_UINetworkManager != null && !_UINetworkManager.IsP2PPluginOpen) {
					_UINetworkManager.RemoveAllControllers ();
				} else {
					_showP2PWarning ();
				}
			} else if ((ItemName == eMenuBarTools.KEY_SETTINGS.ToString ()) ||
				(ItemName == eToolBarGeneric.KEY_SETTINGS.ToString ())) {
				// Settings does nothing when no session manager has been set.
				if (_UISessionManager != null) {
					_UISessionManager.ShowSettingsForm ();
				}
			} else if (ItemName == eMenuBarTools.KEY_BOX_FLOW_TEST.ToString ()) {
				_UINetworkManager.LaunchFxVMAPlugIn ();
			}

			if ((ItemName == eMenuBarAbout.KEY_ABOUT_INFO.ToString ()) ||
				(ItemName == eToolBarGeneric.KEY_ABOUT_INFO.ToString ())) {
				// The About dialog is modal and owned by the main form.
				AboutForm about = new AboutForm ();
				about.Owner = _mainForm;
				about.ShowDialog ();
			}
		}

	}
}
