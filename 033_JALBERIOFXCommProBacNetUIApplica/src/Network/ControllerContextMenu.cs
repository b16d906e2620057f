/*
 * Builds the right-click menu for one or more controllers selected in the network view, and wires
 * each entry to an action on the UI network manager, the engine manager or a file dialog. The
 * constructor stores the selection and at once calls CreateDeviceContextMenu. That method reads
 * the capabilities of the first controller only and, group by group, calls the _add helpers, which
 * create items, decide their Enabled state and hand them to the base class, with separators
 * between non-empty groups. Most enable checks look at the first controller's online status, while
 * the template and firmware checks walk the whole list. Most click handlers refuse to act while
 * the peer-to-peer plug-in is open and show a localized warning instead.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;
using JALBERIO.FXCommProBacNet.UI.Application.FXServices;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    /// <summary>
    /// A typical controller context menu
    /// </summary>
    internal class ControllerContextMenu : CommProContextMenu
    {
        #region Enumeration

        /// <summary>
        /// This type is used to determine operations which are executable and specific to a controller.
        /// </summary>
        private enum eControllerCtxMenuOperation
        {
            /// <summary>
            /// Explore profile button
            /// </summary>
            KEY_EXPLORE_PROFILE,
            /// <summary>
            /// Remove selected device button
            /// </summary>
            KEY_REMOVE_SELECTED_DEVICE,
            /// <summary>
            /// Rename button
            /// </summary>
            KEY_RENAME,
            /// <summary>
            /// Time and Date button
            /// </summary>
            KEY_TIME_DATE,
            /// <summary>
            /// UTC Time Synchronization button
            /// </summary>
            KEY_TYME_SYNCH_UTC_DEVICE,
            /// <summary>
            /// Time Synchronization button
            /// </summary>
            KEY_TYME_SYNCH_DEVICE,
            /// <summary>
            /// Reinitialize button
            /// </summary>
            KEY_REINITIALIZE,
            /// <summary>
            /// Cold Restart button
            /// </summary>
            KEY_REINITIALIZE_COLD,
            /// <summary>
            /// Warm Restart button
            /// </summary>
            KEY_REINITIALIZE_WARM,
            /// <summary>
            /// Application button
            /// </summary>
            KEY_APPLICATION,
            /// <summary>
            /// Application Download button
            /// </summary>
            KEY_APPLICATION_DOWNLOAD,
            /// <summary>
            /// Application Upload button
            /// </summary>
            KEY_APPLICATION_UPLOAD,
            /// <summary>
            /// Firmware button
            /// </summary>
            KEY_FIRMWARE,
            /// <summary>
            /// Firmware Download button
            /// </summary>
            KEY_FIRMWARE_DOWNLOAD,
            /// <summary>
            /// P2P button
            /// </summary>
            KEY_P2P,
            /// <summary>
            /// P2P Download button
            /// </summary>
            KEY_P2P_DOWNLOAD,
            /// <summary>
            /// P2P Upload button
            /// </summary>
            KEY_P2P_UPLOAD,
            /// <summary>
            /// Device Watch Template button
            /// </summary>
            KEY_DEVICE_WATCH_TEMPLATE,
            /// <summary>
            /// Define Device Template button
            /// </summary>
            KEY_DEFINE_DEVICE_TEMPLATE,
            /// <summary>
            /// Apply Device Template button
            /// </summary>
            KEY_APPLY_DEVICE_TEMPLATE,
            /// <summary>
            /// Remove Device Template button
            /// </summary>
            KEY_REMOVE_DEVICE_TEMPLATE
        }

        #endregion Enumeration

        #region Members

        /// <summary>
        /// True until the constructor sees more than one controller; it switches between
        /// single-device items (explore, rename, P2P, upload, define template) and multi-device
        /// behaviour. An empty list also leaves it true.
        /// </summary>
        private bool _bOneDeviceSelected = true;
        private bool _bHandleMultiDevice;
        /// <summary>
        /// Shared UI network manager that carries out the actions and answers the template-watch
        /// and P2P-plug-in state queries used for enabling items.
        /// </summary>
        private UINetworkManager _UINetworkManager;
        /// <summary>
        /// The selection the menu acts on. Element 0 stands for the whole selection in the
        /// capability, online and P2P checks, so the list must hold at least one controller.
        /// </summary>
        private List<IController> _selectedControllerList;
        /// <summary>
        /// Passed on to the upload and download progress forms.
        /// </summary>
        private IEngineManager _engineManager;

        #endregion Members

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ControllerContextMenu class.
        /// </summary> 
        /// <param name="UINetworkManager">Network Manager of UI project</param>
        /// <param name="engine">Engine reference</param>
        /// <param name="HandleMultiDevice">Indicates if the manager has the focus to handle the Multisouscription</param>
        /// <param name="list">List of controllers to which the context menu will be used</param>
        /// <param name="loggerCallBack">The logger callback function</param>
        public ControllerContextMenu(UINetworkManager UINetworkManager, IEngineManager engine, bool HandleMultiDevice, List<IController> list, LoggerCallback loggerCallBack)
            : base(BACnetResourcesManager.Instance(), loggerCallBack)
        {
            _UINetworkManager = UINetworkManager;
            _engineManager = engine;
            _selectedControllerList = list;
            _bHandleMultiDevice = HandleMultiDevice;

            // With exactly one controller the flag keeps its default of true. It must be set
            // before CreateDeviceContextMenu runs, because every _add helper reads it when
            // choosing items and enabled states.
            if (_selectedControllerList.Count > 1)
            {
                _bOneDeviceSelected = false;
            }

            // The menu is built once here, so each item's Enabled state reflects controller status
            // at the moment of construction.
            CreateDeviceContextMenu();
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// Creates the device context menu.
        /// </summary> 
        private void CreateDeviceContextMenu()
        {
            // Capabilities come from the first controller only, so in a mixed selection the groups
            // shown follow whichever controller is first. For example, if the first supports
            // DOWNLOAD_FIRMWARE and the second does not, the firmware group still appears, and its
            // download entry then relies on _checkControllersConsistency.
            List<eControllerCapability> capabilities = _selectedControllerList[0].SupportedCapability;
            // Records whether the current group added anything, so a separator is drawn only after
            // a non-empty group; it is reset after each separator.
            bool bAddSeparator = false;

            if (capabilities.Contains(eControllerCapability.DOWNLOAD_APPLICATION))
            {
                _addApplicationItem();
                bAddSeparator = true;
            }

            if (capabilities.Contains(eControllerCapability.DOWNLOAD_FIRMWARE))
            {
                _addFirmwareItem();
                bAddSeparator = true;
            }

            if (bAddSeparator)
            {
                AddSeparatorToContextMenu();
                bAddSeparator = false;
            }

            // Explore profile and Rename are offered only for a single controller, so a
            // multi-selection skips them entirely.
            if (_bOneDeviceSelected)
            {
                _addExploreProfileItem();
                _addRenameControllerItem();
                bAddSeparator = true;
            }

            // P2P needs a single selection and the P2P capability. _addP2PItem still disables the
            // item unless the controller is FX and online.
            if ((_selectedControllerList.Count == 1) && (capabilities.Contains(eControllerCapability.P2P)) && _bOneDeviceSelected)                   //P2P (only for FX)
            {
                _addP2PItem();
                bAddSeparator = true;
            }

            if (bAddSeparator)
            {
                AddSeparatorToContextMenu();
                bAddSeparator = false;
            }

            // The device watch template group is added unconditionally, so the separator below it
            // is always drawn.
            _addDeviceWatchTemplateItem();
            bAddSeparator = true;

            if (bAddSeparator)
            {
                AddSeparatorToContextMenu();
                bAddSeparator = false;
            }

            // Time synchronization and reinitialize form one section. The separator after it
            // appears only if either was added, so Remove stays last without a doubled separator
            // before it.
            if (capabilities.Contains(eControllerCapability.TIME_SYNC))
            {
                _addTimeSynchItem();
                bAddSeparator = true;
            }

            if (capabilities.Contains(eControllerCapability.REINITIALIZE))
            {
                _addReinitializeItem();
                bAddSeparator = true;
            }

            if (bAddSeparator)
            {
                AddSeparatorToContextMenu();
            }

            // Remove is always last and always enabled, whatever the selection size.
            _addRemoveControllerItem();
        }

        /// <summary>
        /// Determines whether all controllers are consistent in the device context menu
        /// </summary>
        /// <returns>true or false depending on the analysis</returns>
        private Boolean _checkControllersConsistency()
        {
            // Returns true only when every selected controller is an IFxController with the same
            // FamilyID as the first. For example, family IDs 12, 12, 12 give true, while 12, 12,
            // 40 stop the loop at the third entry and give false.
            Boolean bCompatible = true;
            IController CurrentController = null;
            UInt16 nFamilyID = 0;
            CurrentController = _selectedControllerList[0];
            // The first entry is cast directly, so it must be an IFxController. The loop then
            // checks it against itself, which always passes.
            nFamilyID = ((IFxController)CurrentController).FamilyID;
            foreach (IController controller in _selectedControllerList)
            {
                if (!(controller is IFxController) || ((IFxController)controller).FamilyID != nFamilyID)
                {
                    bCompatible = false;
                    break;
                }
            }
            return bCompatible;
        }

        /// <summary>
        /// Determines whether the first selected controller is online
        /// </summary>
        /// <returns>true or false depending on the analysis</returns>
        private Boolean _isCurrentControllerOnLine()
        {
            bool bOnLine = false;

            // Only the first controller's status is read, so in a multi-selection an offline
            // second controller does not disable items that depend on this method.
            if (_selectedControllerList[0].NetworkStatus == NetworkStatus.Online)
            {
                bOnLine = true;
            }

            return bOnLine;
        }

        /// <summary>
        /// This method will add device watch item in device context menu
        /// </summary>
        private void _addDeviceWatchTemplateItem()
        {
            // Builds three sub-items (define, apply, remove) under one device watch template
            // group. Each item gets a Click handler only when it is enabled.
            string strText = null;
            bool bCreate = false;
            bool bOnLine = _isCurrentControllerOnLine();

            ToolStripMenuItem newItem = null;
            List<ToolStripMenuItem> ctxMenu = new List<ToolStripMenuItem>();

            // Define device template button
            strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_DEFINE_DEVICE_TEMPLATE.ToString());

            // Define is enabled only for a single, online controller that, if it is FX, also
            // reports operational. An online non-FX controller qualifies; an online FX controller
            // that is not operational does not.
            bCreate = bOnLine;
            if (bCreate && _selectedControllerList[0].IsFx())
            {
                // The &= only narrows the result: once false, it stays false.
                bCreate &= _selectedControllerList[0].IsOperational();
            }
            if (!_bOneDeviceSelected)
            {
                bCreate = false;
            }

            newItem = new ToolStripMenuItem(strText);
            newItem.Image = Resources.NewWatch.ToBitmap();
            newItem.Enabled = bCreate;
            if (newItem.Enabled)
            {
                newItem.Click += new EventHandler(_actionDefineDeviceTemplate);
            }
            ctxMenu.Add(newItem);

            // Apply device template button
            strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_APPLY_DEVICE_TEMPLATE.ToString());

            // Apply needs a template that is either already active or still being defined;
            // _actionApplyDeviceTemplate later tells these two cases apart.
            bCreate = _UINetworkManager.DeviceTemplateActive || _UINetworkManager.DefiningDeviceTemplate;
            if (bCreate)
            {
                // The online test still looks only at the first controller, even in the
                // multi-device branch below.
                bCreate = _isCurrentControllerOnLine();

                if (_bOneDeviceSelected)
                {
                    if (bCreate && _selectedControllerList[0].IsFx())
                    {
                        bCreate &= _selectedControllerList[0].IsOperational();
                    }
                    if (bCreate)
                    {
                        // A controller already under device watch disables Apply, while Remove
                        // below requires exactly that, so for one controller Apply and Remove are
                        // never enabled together.
                        bCreate &= !_UINetworkManager.IsUnderDeviceWatch(_selectedControllerList[0]);
                    }
                }
                else
                {
                    // Every selected controller must pass: FX ones must be operational, and none
                    // may already be under device watch. The loop stops at the first failure with
                    // bCreate false.
                    foreach (IController controller in _selectedControllerList)
                    {
                        if (bCreate && controller.IsFx())
                        {
                            bCreate &= controller.IsOperational();
                        }
                        if (bCreate)
                        {
                            bCreate &= !_UINetworkManager.IsUnderDeviceWatch(controller);
                        }
                        if (!bCreate)
                        {
                            break;
                        }
                    }
                }
            }

            newItem = new ToolStripMenuItem(strText);
            newItem.Image = Resources.apply.ToBitmap();
            newItem.Enabled = bCreate;
            if (newItem.Enabled)
            {
                newItem.Click += new EventHandler(_actionApplyDeviceTemplate);
            }
            ctxMenu.Add(newItem);

            // Remove device template button
            strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_REMOVE_DEVICE_TEMPLATE.ToString());

            // Remove mirrors Apply: it is enabled only when a template is active and every
            // selected controller is already under device watch. Online status is not checked.
            bCreate = _UINetworkManager.DeviceTemplateActive;

            if (_bOneDeviceSelected)
            {
                if (bCreate)
                {
                    bCreate &= _UINetworkManager.IsUnderDeviceWatch(_selectedControllerList[0]);
                }
            }
            else
            {
                foreach (IController controller in _selectedControllerList)
                {
                    if (bCreate)
                    {
                        bCreate &= _UINetworkManager.IsUnderDeviceWatch(controller);
                    }
                    if (!bCreate)
                    {
                        break;
                    }
                }
            }

            newItem = new ToolStripMenuItem(strText);
            newItem.Image = Resources.remove;
            newItem.Enabled = bCreate;
            if (newItem.Enabled)
            {
                newItem.Click += new EventHandler(_actionRemoveDeviceTemplate);
            }
            ctxMenu.Add(newItem);

            string group = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_DEVICE_WATCH_TEMPLATE.ToString());
            // The three items are handed to the base class as one submenu, titled with the
            // KEY_DEVICE_WATCH_TEMPLATE text and shown with the watch icon.
            AddGroupToContextMenu(ref ctxMenu, group, Resources.Watch.ToBitmap());
        }

        /// <summary>
        /// Adds the explore profile item.
        /// </summary>
        private void _addExploreProfileItem()
        {
            // define the main menu name: "Explore profile"
            string strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_EXPLORE_PROFILE.ToString());
            ToolStripMenuItem newItem = new ToolStripMenuItem(strText);
            newItem.Image = Resources.network_find;

            // Exploring needs the first controller online, and an FX controller must also report
            // operational.
            bool bExplore = _isCurrentControllerOnLine();

            if (bExplore && _selectedControllerList[0].IsFx())
            {
                bExplore &= _selectedControllerList[0].IsOperational();
            }

            if (_bOneDeviceSelected)
            {
                // With one device, the item is also disabled once that profile has been explored.
                newItem.Enabled = bExplore && (!_selectedControllerList[0].IsProfileExplored);
            }
            else
            {
                //enable the command if at least one device has not been explored
                if (_selectedControllerList.TrueForAll(x => x.IsProfileExplored)) //All are explored
                {
                    newItem.Enabled = false;
                }
                else
                {
                    // At least one unexplored controller is enough to enable the item.
                    newItem.Enabled = true;
                }
            }

            // Whether the handler is attached depends only on bExplore, not on the Enabled value
            // computed above.
            if (bExplore)
            {
                newItem.Click += new EventHandler(_actionExploreProfile);
            }

            AddItemToContextMenu(ref newItem);
        }

        /// <summary>
        /// Adds the remove selected device item.
        /// </summary>
        private void _addRemoveControllerItem()
        {
            // define the main menu name: "Remove selected device"
            string strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_REMOVE_SELECTED_DEVICE.ToString());
            ToolStripMenuItem newItem = new ToolStripMenuItem(strText);
            // Always enabled with its handler attached; _actionRemoveController passes the whole
            // selection.
            newItem.Click += new EventHandler(_actionRemoveController);
            newItem.Image = Resources.remove;

            AddItemToContextMenu(ref newItem);
        }

        /// <summary>
        /// Adds the rename item.
        /// </summary>
        private void _addRenameControllerItem()
        {
            // define the main menu name: "Rename"
            string strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_RENAME.ToString());
            ToolStripMenuItem newItem = new ToolStripMenuItem(strText);
            // Rename acts on the first controller; this helper is called only for a single
            // selection.
            newItem.Click += new EventHandler(_actionRenameController);
            newItem.Image = Resources.edit;

            AddItemToContextMenu(ref newItem);
        }

        /// <summary>
        /// Adds the time synchronization item.
        /// </summary>
        private void _addTimeSynchItem()
        {
            string strText = null;
            ToolStripMenuItem newItem = null;
            List<ToolStripMenuItem> ctxMenu = new List<ToolStripMenuItem>();
            // Both time-sync entries take their Enabled state from the first controller's online
            // status, and their handlers send the service to that controller only.
            bool bEnable = _isCurrentControllerOnLine();

            // Time synch button
            strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_TYME_SYNCH_DEVICE.ToString());

            newItem = new ToolStripMenuItem(strText);
            newItem.Enabled = bEnable;
            // This entry leads to TimeSynchronization with the UTC flag false; the next entry
            // passes true.
            newItem.Click += _actionTimeSynch;
            ctxMenu.Add(newItem);

            // UTC Time synch button
            strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_TYME_SYNCH_UTC_DEVICE.ToString());

            newItem = new ToolStripMenuItem(strText);
            newItem.Enabled = bEnable;
            newItem.Click += new EventHandler(_actionTimeUTCSynch);
            ctxMenu.Add(newItem);

            string group = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_TIME_DATE.ToString());
            AddGroupToContextMenu(ref ctxMenu, group, Resources.Time);
        }

        /// <summary>
        /// Adds the reinitialize item.
        /// </summary>
        private void _addReinitializeItem()
        {
            string strText = null;
            ToolStripMenuItem newItem = null;
            List<ToolStripMenuItem> ctxMenu = new List<ToolStripMenuItem>();
            // Both restart entries are enabled from the first controller's online status, but
            // their handlers send the request to every selected controller.
            bool bEnable = _isCurrentControllerOnLine();

            // Cold restart button
            strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_REINITIALIZE_COLD.ToString());

            newItem = new ToolStripMenuItem(strText);
            newItem.Enabled = bEnable;
            newItem.Click += new EventHandler(_actionColdRestart);
            ctxMenu.Add(newItem);

            // Warm restart button
            strText = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_REINITIALIZE_WARM.ToString());

            newItem = new ToolStripMenuItem(strText);
            newItem.Enabled = bEnable;
            newItem.Click += new EventHandler(_actionWarmRestart);
            ctxMenu.Add(newItem);

            string group = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_REINITIALIZE.ToString());
            // This group is added without an icon, unlike the other groups.
            AddGroupToContextMenu(ref ctxMenu, group);
        }

        /// <summary>
        /// Adds the application item.
        /// </summary>
        private void _addApplicationItem()
        {
            // Define application context menu to be used
            List<eControllerCtxMenuOperation> operationList = new List<eControllerCtxMenuOperation>(2);
            // Download is always part of the application group; Upload is added only when the
            // first controller also reports UPLOAD_APPLICATION.
            operationList.Add(eControllerCtxMenuOperation.KEY_APPLICATION_DOWNLOAD);
            if (_selectedControllerList[0].SupportedCapability.Contains(eControllerCapability.UPLOAD_APPLICATION))
            {
                operationList.Add(eControllerCtxMenuOperation.KEY_APPLICATION_UPLOAD);
            }

            // _addSubItemOperation turns the chosen operations into items with enabled states and
            // handlers, which are then wrapped in a titled group.
            List<ToolStripMenuItem> ctxMenu = _addSubItemOperation(operationList);

            string group = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_APPLICATION.ToString());

            AddGroupToContextMenu(ref ctxMenu, group, Resources.application);
        }

        /// <summary>
        /// Adds the firmware item.
        /// </summary>
        private void _addFirmwareItem()
        {
            // Define firmware context menu to be used
            List<eControllerCtxMenuOperation> operationList = new List<eControllerCtxMenuOperation>(2);
            // The firmware group has a single download entry.
            operationList.Add(eControllerCtxMenuOperation.KEY_FIRMWARE_DOWNLOAD);

            List<ToolStripMenuItem> ctxMenu = _addSubItemOperation(operationList);

            string group = Utilities.GetTextFromKey(_rsM, eControllerCtxMenuOperation.KEY_FIRMWARE.ToString());

            AddGroupToContextMenu(ref ctxMenu, group, Resources.FwDownload);
        }

        /// <summary>
        /// Adds the sub item operation.
        /// </summary>
        /// <param name="operationList">The operation list.</param>
        /// <returns>the list of sub item operation</returns>
        private List<ToolStripMenuItem> _addSubItemOperation(List<eControllerCtxMenuOperation> operationList)
        {
            ToolStripMenuItem newItem = null;
            List<ToolStripMenuItem> ctxMenu = new List<ToolStripMenuItem>();
            // All possible items share the first controller's online status as their base
            // condition.
            bool bEnable = _isCurrentControllerOnLine();

            // Download button
            if (operationList.Contains(eControllerCtxMenuOperation.KEY_APPLICATION_DOWNLOAD))
            {
                // Application download opens FrmDownloadApps for the whole selection through
                // _actionAppDownload; no file dialog is shown first.
                string strText = ((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_DOWNLOAD);
                newItem = new ToolStripMenuItem(strText);
                newItem.Enabled = bEnable;
                newItem.Image = Resources.Download;
                newItem.Click += new EventHandler(_actionAppDownload);
                ctxMenu.Add(newItem);
            }

            // Upload button
            if (operationList.Contains(eControllerCtxMenuOperation.KEY_APPLICATION_UPLOAD))
            {
                string strText = ((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_UPLOAD);
                newItem = new ToolStripMenuItem(strText);
                // Upload reads from one controller into one file, so it is disabled for a
                // multi-selection even when online.
                newItem.Enabled = bEnable && _bOneDeviceSelected;
                newItem.Image = Resources.Upload;
                newItem.Click += new EventHandler(_actionUpload);
                ctxMenu.Add(newItem);
            }

            // Firmware download button
          if (operationList.Contains(eControllerCtxMenuOperation.KEY_FIRMWARE_DOWNLOAD))
            {
                string strText = ((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_DOWNLOAD);
                newItem = new ToolStripMenuItem(strText);
                // Firmware download also requires _checkControllersConsistency, meaning every
                // selected controller is FX and in the same family, because one chosen file is
                // sent to the whole selection.
                newItem.Enabled = bEnable && _checkControllersConsistency();
                newItem.Image = Resources.Download;
                newItem.Click += new EventHandler(_actionFwDownload);
                ctxMenu.Add(newItem);
            }

            // Holds one or two items, depending on which operations were requested.
            return ctxMenu;
        }

        /// <summary>
        /// Adds the P2P item.
        /// </summary>
        private void _addP2PItem()
        {
            // define the main menu name: "Peer to Peer"
            string strText = ((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_PEER_TO_PEER);
            ToolStripMenuItem newItem = new ToolStripMenuItem(strText);
            // The handler is attached even when the item ends up disabled; a disabled
            // ToolStripMenuItem does not raise Click.
            newItem.Click += new EventHandler(_actionLaunchP2PPlugIn);
            newItem.Image = Resources.p2p.ToBitmap();

            // Starts disabled. Only an FX first controller can enable it, and then only while it
            // is online and alone in the selection.
            bool bEnable = false;

            if (_selectedControllerList[0].IsFx())
            {
                // Peer to peer button
                bEnable = _isCurrentControllerOnLine() && _bOneDeviceSelected;
            }

            newItem.Enabled = bEnable;

            AddItemToContextMenu(ref newItem);
        }

        private void _actionDefineDeviceTemplate(Object sender, EventArgs e)
        {
            // Starts a template definition from the first selected controller; no P2P-plug-in
            // check is made here.
            _UINetworkManager.DefineDeviceWatchTemplate(_selectedControllerList[0]);
        }

        private void _actionApplyDeviceTemplate(Object sender, EventArgs e)
        {
            // Blocked while the P2P plug-in is open; the user gets a localized warning instead.
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                // An active template is applied at once, to the single controller or to the whole
                // list through the list overload of AddDeviceWatch.
                if (_UINetworkManager.DeviceTemplateActive)
                {
                    if (_bOneDeviceSelected)
                    {
                        _UINetworkManager.AddDeviceWatch(_selectedControllerList[0]);
                    }
                    else
                    {
                        _UINetworkManager.AddDeviceWatch(_selectedControllerList);
                    }
                }
                else if (_UINetworkManager.DefiningDeviceTemplate)
                {
                    ((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_DOWNLOAD);
                    // A template that is still being defined cannot be applied yet. The user is
                    // told to save it first, and nothing else happens.
                    MessageBox.Show(((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_MUST_SAVE_TEMPLATE), ((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_TEMPLATE_INFORMATION), MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void _actionRemoveDeviceTemplate(Object sender, EventArgs e)
        {
            // Always passes the whole list, even when one controller is selected.
            _UINetworkManager.RemoveDeviceWatch(_selectedControllerList);
        }

        /// <summary>
        /// Action when a file is selected to be uploaded
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionUpload(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                // Defaults to Cancel, so the empty path is used only if the dialog actually
                // returns OK.
                System.Windows.Forms.DialogResult dResult = System.Windows.Forms.DialogResult.Cancel;
                string path = string.Empty;
                // A Save dialog with the .apd filter picks where the uploaded application is
                // written. It is disposed before the progress form opens, so the chosen path is
                // kept in a local variable.
                using (FileDialog createDialog = _getFileDialog(eFileDialogType.Save, ((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_FILE_TITLE_UPLOAD), eFileDialogFilterType.Application))
                {
                    dResult = createDialog.ShowDialog();
                    path = createDialog.FileName;
                }

                // Cancelling the dialog ends the action with no transfer.
                if (dResult == DialogResult.OK)
                {
                    // DoEvents lets pending window messages, such as repainting the area behind
                    // the closed file dialog, run before the modal progress form blocks this
                    // thread.
                    System.Windows.Forms.Application.DoEvents();
                    // Upload uses only the first controller; the menu disables this entry for a
                    // multi-selection.
                    using (JALBERIO.FXCommProBacNet.UI.Application.FXServices.frmUploadProgress frmUploadProgress = new JALBERIO.FXCommProBacNet.UI.Application.FXServices.frmUploadProgress(_engineManager, _selectedControllerList[0], path))
                    {
                        // Owner ties the modal progress form to the main window; the cast expects
                        // the manager's Owner to be a Form.
                        frmUploadProgress.Owner = (System.Windows.Forms.Form)_UINetworkManager.Owner;
                        frmUploadProgress.ShowDialog();
                    }
                }
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Action when a file is selected to be downloaded
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionDownload(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                System.Windows.Forms.DialogResult dResult = System.Windows.Forms.DialogResult.Cancel;
                string path = string.Empty;
                // An Open dialog with the .apd filter. On OK, the chosen file goes to
                // FrmDownloadAppProgress for every selected controller, with the Application file
                // type.
                using (FileDialog createDialog = _getFileDialog(eFileDialogType.Open, ((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_FILE_TITLE_DOWNLOAD), eFileDialogFilterType.Application))
                {
                    dResult = createDialog.ShowDialog();
                    path = createDialog.FileName;
                }

                if (dResult == System.Windows.Forms.DialogResult.OK)
                {
                    System.Windows.Forms.Application.DoEvents();
                    using (FrmDownloadAppProgress dwnFrm = new FrmDownloadAppProgress(_UINetworkManager, _engineManager, path, _selectedControllerList, eJalberioFileTypeID.Application))
                    {
                        dwnFrm.Owner = (System.Windows.Forms.Form)_UINetworkManager.Owner;
                        dwnFrm.ShowDialog();
                    }
                }
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }            
        }

        /// <summary>
        /// Action when a file is selected to be downloaded on one or many controllers
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionAppDownload(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                // No file dialog here: FrmDownloadApps receives the manager, the engine and the
                // whole selection.
                using (FrmDownloadApps dwnFrm = new FrmDownloadApps(_UINetworkManager, _engineManager, _selectedControllerList))
                {
                    dwnFrm.Owner = (System.Windows.Forms.Form)_UINetworkManager.Owner;
                    dwnFrm.ShowDialog();
                }
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Action when a firmware file is selected to be downloaded
        /// </summary>        
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionFwDownload(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                System.Windows.Forms.DialogResult dResult = System.Windows.Forms.DialogResult.Cancel;
                string path = string.Empty;

                // Same flow as _actionDownload, but with the .a37 filter and the MotorolaFw file
                // type passed to the progress form.
                using (FileDialog createDialog = _getFileDialog(eFileDialogType.Open, ((BACnetResourcesManager)_rsM).GetTextFromKey(eLocalization.KEY_FILE_TITLE_DOWNLOAD), eFileDialogFilterType.Firmware))
                {
                    dResult = createDialog.ShowDialog();
                    path = createDialog.FileName;
                }

                if (dResult == System.Windows.Forms.DialogResult.OK)
                {
                    System.Windows.Forms.Application.DoEvents();
                    using (FrmDownloadAppProgress dwnFrm = new FrmDownloadAppProgress(_UINetworkManager, _engineManager, path, _selectedControllerList, eJalberioFileTypeID.MotorolaFw))
                    {
                        dwnFrm.Owner = (System.Windows.Forms.Form)_UINetworkManager.Owner;
                        dwnFrm.ShowDialog();
                    }
                }
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }        
        }

        /// <summary>
        /// Occurs when the user has selected "Explore profile" from the context menu.
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionExploreProfile(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                if (_bOneDeviceSelected)
                {
                    // One controller goes to the single-controller overload, and a multi-selection
                    // to the list overload.
                    _UINetworkManager.ExploreControllerProfile(_selectedControllerList[0]);
                }
                else
                {
                    _UINetworkManager.ExploreControllerProfile(_selectedControllerList);
                }
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Occurs when the user has selected "Rename" from the context menu.
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionRenameController(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                // Renaming edits only the first controller.
                _UINetworkManager.EditControllerName(_selectedControllerList[0]);
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Remove the controller
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionRemoveController(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                // The whole selection is removed in one call.
                _UINetworkManager.RemoveController(_selectedControllerList);
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Occurs when the user has selected Time Sync from the context menu
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionTimeSynch(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                // LoggerCallback() returns the delegate, which is then invoked, so logging is
                // skipped when no logger was supplied.
                if (LoggerCallback() != null)
                {
                    LoggerCallback()("Send a Time Synchronization Service");
                }
                // False selects plain time synchronization; _actionTimeUTCSynch passes true for
                // the UTC variant.
                _UINetworkManager.ServicesManager.TimeSynchronization(_selectedControllerList[0], false);
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Occurs when the user has selected Time UTC Sync form the context menu
        /// </summary>        
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionTimeUTCSynch(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                if (LoggerCallback() != null)
                {
                    LoggerCallback()("Send a UTC Time Synchronization Service");
                }
                _UINetworkManager.ServicesManager.TimeSynchronization(_selectedControllerList[0], true);
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Occurs when the user has selected "Warm Restart" from the context menu
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionWarmRestart(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                if (LoggerCallback() != null)
                {
                    LoggerCallback()("Send a WARM ReinitializeDevice service");
                }
                // A warm ReinitializeDevice request is sent to each selected controller in turn,
                // one call per controller.
                foreach (IController controller in _selectedControllerList)
                {
                    _UINetworkManager.ServicesManager.ReinitializeDevice(controller, ReinitializeDeviceType.Warm);
                }
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Occurs when the user has selected "Cold Restart" from the context menu
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionColdRestart(Object sender, EventArgs e)
        {
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                if (LoggerCallback() != null)
                {
                    LoggerCallback()("Send a COLD ReinitializeDevice service");
                }
                // Same loop as the warm restart, but with the Cold type.
                foreach (IController controller in _selectedControllerList)
                {
                    _UINetworkManager.ServicesManager.ReinitializeDevice(controller, ReinitializeDeviceType.Cold);
                }
            }
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Occurs when the user has selected "Peer to Peer" from the context menu
        /// </summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event arguments</param>
        private void _actionLaunchP2PPlugIn(Object sender, EventArgs e)
        {
            // Opens the plug-in directly; no P2P-open check is made here.
            _UINetworkManager.LaunchP2PPlugin();
        }

        /// <summary>
        /// Gets the file dialog.
        /// </summary>
        /// <param name="dialogType">Type of the dialog.</param>
        /// <param name="title">The title.</param>
        /// <param name="filterType">Type of the filter.</param>
        /// <returns>the file dialog</returns>
        private FileDialog _getFileDialog(eFileDialogType dialogType, String title, eFileDialogFilterType filterType)
        {
            // Filters use FileDialog's "label|pattern" format, with the enum member name as label
            // text, for example "Application (*.apd)" paired with the pattern *.apd.
            string appFilter = eJalberioFileTypeID.Application.ToString() + " (*.apd)|*.apd";
            string fwFilter = eJalberioFileTypeID.MotorolaFw.ToString() + " (*.a37)|*.a37";

            FileDialog fileDialog = null;

            // Open yields an OpenFileDialog and Save a SaveFileDialog. The caller owns the
            // returned dialog and disposes it with using.
            switch (dialogType)
            {
            case eFileDialogType.Open:
            {
                fileDialog = new OpenFileDialog();
            }
            break;
            case eFileDialogType.Save:
            {
                fileDialog = new SaveFileDialog();
            }
            break;
            }

            switch (filterType)
            {
            case eFileDialogFilterType.Application:
            {
                fileDialog.Filter = appFilter;
            }
            break;
            case eFileDialogFilterType.Firmware:
            {
                fileDialog.Filter = fwFilter;
            }
            break;
            }

            fileDialog.Title = title;
            // RestoreDirectory puts the process's current directory back after the dialog closes,
            // so browsing does not shift relative paths used elsewhere.
            fileDialog.RestoreDirectory = true;

            return fileDialog;
        }

        #endregion Methods
    }
}
