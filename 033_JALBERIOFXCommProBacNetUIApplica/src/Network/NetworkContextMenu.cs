/*
 * Builds the right-click menu for the network device list: a scan entry, a separator, then a
 * view-mode group and an icon-size group. Every item is created once in the constructor, and the
 * current state of the shared network manager decides which entry is enabled or checked at that
 * moment. Labels are looked up in the resource manager given to the base class, keyed by the
 * string form of enum values. Clicking an item calls back into the same manager, which applies the
 * change.
 */
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    /// <summary>
    /// Holds no menu state of its own beyond the manager reference; the items themselves are owned
    /// by the base context menu once added.
    /// </summary>
    internal class NetworkContextMenu : CommProContextMenu
    {
        /// <summary>
        /// Read while building items (connection state, current mode and size) and called from
        /// every click handler, so it must be set before the menu is built.
        /// </summary>
        private UINetworkManager _UINetworkManager;

        /// <summary>
        /// The whole menu is built here, so a menu instance reflects the manager's state at
        /// construction time.
        /// </summary>
        public NetworkContextMenu(UINetworkManager UINetworkManager, LoggerCallback loggerCallBack)
            : base(BACnetResourcesManager.Instance(), loggerCallBack)
        {
            _UINetworkManager = UINetworkManager;
            // Runs after the field assignment because item creation reads the manager.
            CreateDeviceContextMenu();
        }

        private void CreateDeviceContextMenu()
        {
            // Sets the top-to-bottom order: scan item, then separator, then the view-mode group,
            // then the image-size group.
            _addScanItem();

            AddSeparatorToContextMenu();

            _addListViewMode();
            _addListViewImageSize();
        }

        private void _addListViewImageSize()
        {
            List<NetworkListViewImageSize> listImageSizeAvailable = new List<NetworkListViewImageSize>(3);
            listImageSizeAvailable.Add(NetworkListViewImageSize.eSmall);
            listImageSizeAvailable.Add(NetworkListViewImageSize.eMedium);
            listImageSizeAvailable.Add(NetworkListViewImageSize.eLarge);

            // Items come back in the fixed order small, medium, large, whatever order this list
            // has.
            List<ToolStripMenuItem> listItems = _addSubItemImageSize(listImageSizeAvailable);

            // The group heading is resolved from a key of the operation enum, not the image-size
            // enum.
            String groupName = Utilities.GetTextFromKey(_rsM, eNetworkMenuOperation.KEY_ICON_DIMENSION.ToString());

            AddGroupToContextMenu(ref listItems, groupName);
        }
        private void _addListViewMode()
        {
            List<eNetworkMenuViewMode> availableNetworkOperationList = new List<eNetworkMenuViewMode>(2);
            availableNetworkOperationList.Add(eNetworkMenuViewMode.KEY_LARGE_ICON);
            availableNetworkOperationList.Add(eNetworkMenuViewMode.KEY_TILE);
            availableNetworkOperationList.Add(eNetworkMenuViewMode.KEY_LIST);

            // The list holds three keys even though its initial capacity is two; the list grows as
            // needed.
            List<ToolStripMenuItem> listItems = _addSubItemViewMode(availableNetworkOperationList);

            String groupName = Utilities.GetTextFromKey(_rsM, eNetworkMenuOperation.KEY_VIEW.ToString());

            AddGroupToContextMenu(ref listItems, groupName);
        }
        /// <summary>
        /// Adds the entry that starts a network scan.
        /// </summary>
        private void _addScanItem()
        {
            String text = Utilities.GetTextFromKey(_rsM, eNetworkMenuOperation.KEY_ADD_DEVICES.ToString());
            ToolStripMenuItem menu = new ToolStripMenuItem(text);
            menu.Image = Resources.network_find;
            // Enabled is sampled once from the connection state.
            menu.Enabled = _UINetworkManager.IsConnectionOpen;
            // When the connection is closed, no click handler is attached, so the disabled item
            // can never start a scan.
            if (menu.Enabled)
            {
                menu.Click += new EventHandler(_actionScanNetwork);
            }
            AddItemToContextMenu(ref menu);
        }

        /// <summary>
        /// Each size present in the list adds one item; an empty list yields an empty result, and a
        /// duplicate in the list still adds only one item.
        /// </summary>
        private List<ToolStripMenuItem> _addSubItemImageSize(List<NetworkListViewImageSize> operationList)
        {
            ToolStripMenuItem menu = null;
            List<ToolStripMenuItem> items = new List<ToolStripMenuItem>();

            if (operationList.Contains(NetworkListViewImageSize.eSmall))
            {
                String text = Utilities.GetTextFromKey(_rsM, eNetworkMenuImageSize.KEY_SMALL.ToString());
                menu = new ToolStripMenuItem(text);
                // For example, with the current size at eMedium, only the second item is checked.
                menu.Checked = (_UINetworkManager.CurrentListViewImageSize == NetworkListViewImageSize.eSmall) ? true : false;
                // The handler attached here applies eSmall, so each entry sets the same size it is
                // checked against.
                menu.Click += new EventHandler(_actionNetworkListviewImageMedium);
                items.Add(menu);
            }

            if (operationList.Contains(NetworkListViewImageSize.eMedium))
            {
                String text = Utilities.GetTextFromKey(_rsM, eNetworkMenuImageSize.KEY_MEDIUM.ToString());
                menu = new ToolStripMenuItem(text);
                menu.Checked = (_UINetworkManager.CurrentListViewImageSize == NetworkListViewImageSize.eMedium) ? true : false;
                menu.Click += new EventHandler(_actionNetworkListviewImageLarge);
                items.Add(menu);
            }

            if (operationList.Contains(NetworkListViewImageSize.eLarge))
            {
                String text = Utilities.GetTextFromKey(_rsM, eNetworkMenuImageSize.KEY_LARGE.ToString());
                menu = new ToolStripMenuItem(text);
                menu.Checked = (_UINetworkManager.CurrentListViewImageSize == NetworkListViewImageSize.eLarge) ? true : false;
                menu.Click += new EventHandler(_actionNetworkListviewImageVeryLarge);
                items.Add(menu);
            }

            return items;
        }

        /// <summary>
        /// Same pattern as the image-size items: fixed order large icon, tile, list, each added
        /// only if its key is in the list.
        /// </summary>
        private List<ToolStripMenuItem> _addSubItemViewMode(List<eNetworkMenuViewMode> operationList)
        {
            ToolStripMenuItem menu = null;
            List<ToolStripMenuItem> items = new List<ToolStripMenuItem>();

            if (operationList.Contains(eNetworkMenuViewMode.KEY_LARGE_ICON))
            {
                String text = Utilities.GetTextFromKey(_rsM, eNetworkMenuViewMode.KEY_LARGE_ICON.ToString());
                menu = new ToolStripMenuItem(text);
                // The menu key enum differs from the manager's mode enum, so each key is paired
                // here with its matching view mode.
                menu.Checked = (_UINetworkManager.CurrentListViewMode == NetworkListViewMode.eLargeImage) ? true : false;
                menu.Click += new EventHandler(_actionNetworkListviewModeLargeIcon);
                items.Add(menu);
            }

            if (operationList.Contains(eNetworkMenuViewMode.KEY_TILE))
            {
                String text = Utilities.GetTextFromKey(_rsM, eNetworkMenuViewMode.KEY_TILE.ToString());
                menu = new ToolStripMenuItem(text);
                menu.Checked = (_UINetworkManager.CurrentListViewMode == NetworkListViewMode.eTile) ? true : false;
                menu.Click += new EventHandler(_actionNetworkListviewModeTile);
                items.Add(menu);
            }

            if (operationList.Contains(eNetworkMenuViewMode.KEY_LIST))
            {
                String text = Utilities.GetTextFromKey(_rsM, eNetworkMenuViewMode.KEY_LIST.ToString());
                menu = new ToolStripMenuItem(text);
                menu.Checked = (_UINetworkManager.CurrentListViewMode == NetworkListViewMode.eList) ? true : false;
                menu.Click += new EventHandler(_actionNetworkListviewModeList);
                items.Add(menu);
            }

            return items;
        }

        #region action
        /// <summary>
        /// Started from the scan item.
        /// </summary>
        private void _actionScanNetwork(object sender, EventArgs e)
        {
            // The scan runs only while the P2P plugin is not open; otherwise a localized warning
            // is shown and nothing is scanned.
            if (!_UINetworkManager.IsP2PPluginOpen)
            {
                _UINetworkManager.ScanNetwork();
            }
            else
            {
                // Text here is read from the shared resource singleton directly rather than
                // through the base class lookup.
                BACnetResourcesManager resourceManager = BACnetResourcesManager.Instance();
                MessageBox.Show(resourceManager.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), resourceManager.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Each view-mode handler passes one fixed mode to the manager, which applies it.
        /// </summary>
        private void _actionNetworkListviewModeLargeIcon(object sender, EventArgs e)
        {
            _UINetworkManager.SetListViewMode(NetworkListViewMode.eLargeImage);
        }
        private void _actionNetworkListviewModeTile(object sender, EventArgs e)
        {
            _UINetworkManager.SetListViewMode(NetworkListViewMode.eTile);
        }
        private void _actionNetworkListviewModeList(object sender, EventArgs e)
        {
            _UINetworkManager.SetListViewMode(NetworkListViewMode.eList);
        }

        /// <summary>
        /// Handles the eSmall entry; the handler below handles eMedium, and the last one handles
        /// eLarge.
        /// </summary>
        private void _actionNetworkListviewImageMedium(object sender, EventArgs e)
        {
            _UINetworkManager.SetListViewImageSize(NetworkListViewImageSize.eSmall);
        }
        private void _actionNetworkListviewImageLarge(object sender, EventArgs e)
        {
            _UINetworkManager.SetListViewImageSize(NetworkListViewImageSize.eMedium);
        }
        private void _actionNetworkListviewImageVeryLarge(object sender, EventArgs e)
        {
            _UINetworkManager.SetListViewImageSize(NetworkListViewImageSize.eLarge);
        }
        #endregion
    }
}
