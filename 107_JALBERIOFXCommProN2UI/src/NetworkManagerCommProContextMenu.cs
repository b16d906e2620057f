/*
 * Builds the context menu for the network manager's list views and applies the view and icon-size
 * choices made in it. The constructor stores the referenced ListView, the icon-size callback and
 * the flags before building, because the build reads them. The menu has an optional scan-device
 * entry and separator, then a view group and an icon-size group, and each item starts checked when
 * it matches the list's current view or the current icon size. View clicks change the ListView
 * directly and re-sort it. Icon-size clicks pass a fixed size to the callback, and the scan entry
 * reports DeviceAdd through the base callback.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FXCommProN2.UI.Properties;
using System.Resources;

namespace JALBERIO.FXCommProN2.UI
{
    internal class NetworkManagerCommProContextMenu : CommProContextMenu
    {
        /// <summary>
        /// Receives the icon size chosen in the menu; the handlers below pass 16, 32, 48, 64 or
        /// 128.
        /// </summary>
        public delegate void ChangeIconDimensionOperationCallBack(int Dimension);


        /// <summary>
        /// The member names are resource keys for the submenu titles.
        /// </summary>
        private enum eNetMgrCtxGroup
        {
            KEY_CM_GRP_NETMGR_VIEW,
            KEY_CM_GRP_NETMGR_SORT,
            KEY_CM_GRP_NETMGR_ICODIM
        }


        /// <summary>
        /// The member names are resource keys for the item texts; their numeric values are not
        /// used.
        /// </summary>
        private enum eNetMgrCtxMenuUiOPerations
        {
            KEY_CM_NETMGR_LARGE_ICON,
            KEY_CM_NETMGR_TILE,
            KEY_CM_NETMGR_LIST,
            KEY_CM_NETMGR_ADD_DEVICE,
            KEY_CM_NETMGR_ASCENDING,
            KEY_CM_NETMGR_DESCENDING,
            KEY_CM_NETMGR_ICODIM_VERYSMALL,
            KEY_CM_NETMGR_ICODIM_SMALL,
            KEY_CM_NETMGR_ICODIM_MEDIUM,
            KEY_CM_NETMGR_ICODIM_LARGE,
            KEY_CM_NETMGR_ICODIM_VERYLARGE
        }

        private const string SUBNET_LV_NAME = "SubnetLV";
        /// <summary>
        /// Compared with the ListView's Name to decide whether the scan-device entry belongs in the
        /// menu.
        /// </summary>
        private const string DEVICE_LV_NAME = "DeviceLV";

        /// <summary>
        /// The list whose View and Sorting the menu reads when it is built and changes on clicks;
        /// it must be non-null because construction reads its Name.
        /// </summary>
        private ListView _ReferencedListView;
        /// <summary>
        /// The current icon size, fixed at construction; it only decides which size item starts
        /// checked.
        /// </summary>
        private int _ActualIcoDim;
        /// <summary>
        /// Set by the caller; together with the list name and _OnlyGraphicInfo it decides whether
        /// the scan-device entry is added.
        /// </summary>
        private bool _bHandleMultiDevice;
        private ChangeIconDimensionOperationCallBack _ChangeIcoDimCallback;
        /// <summary>
        /// When true, the scan-device entry is left out even for the device list.
        /// </summary>
        private bool _OnlyGraphicInfo;


        public NetworkManagerCommProContextMenu
        (
            ResourceManager ResManager,
            CommProContextMenu.SelectedOperationCallBack SelectedOperation,
            ListView ReferencedListView,
            ChangeIconDimensionOperationCallBack ChangeIcoDimCallback,
            int ActualIcoDim,
            bool HandleMultiDevice,
            bool OnlyGraphicInfo
        ) :
            base
            (
                ResManager,
                SelectedOperation
            )
        {
            _ReferencedListView = ReferencedListView;
            _ChangeIcoDimCallback = ChangeIcoDimCallback;
            _ActualIcoDim = ActualIcoDim;
            _bHandleMultiDevice = HandleMultiDevice;
            _OnlyGraphicInfo = OnlyGraphicInfo;
            // Building comes last, after all fields are set, since it reads every one of them.
            CreateNetworkManagerContextMenu();
        }


        private void CreateNetworkManagerContextMenu()
        {
            // The scan entry and its separator appear only for the list named DeviceLV, when
            // multiple devices are handled and OnlyGraphicInfo is false; a list named SubnetLV,
            // for example, gets only the view and icon-size groups.
            if (_ReferencedListView.Name == DEVICE_LV_NAME && _bHandleMultiDevice && !_OnlyGraphicInfo)
            {
                AddScanDeviceItem();
                AddSeparatorToContextMenu();
            }

            CreateViewGroup();
            CreateIcoDimGroup();
        }


        private void CreateViewGroup()
        {
            string itemText = null;
            ToolStripMenuItem ctxItem = null;
            // The items are collected first and handed to AddGroupToContextMenu together, so they
            // form one submenu under the view title.
            List<ToolStripMenuItem> items = new List<ToolStripMenuItem>();

            itemText = Utils.GetTextFromKey(_rsM, eNetMgrCtxMenuUiOPerations.KEY_CM_NETMGR_LARGE_ICON.ToString());
            ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Click += new EventHandler(SetViewModeLargeIcon);
            // The checked state reflects the view at build time only; the click handlers here do
            // not update it.
            if (_ReferencedListView.View == System.Windows.Forms.View.LargeIcon)
            {
                ctxItem.Checked = true;
            }
            items.Add(ctxItem);

            itemText = Utils.GetTextFromKey(_rsM, eNetMgrCtxMenuUiOPerations.KEY_CM_NETMGR_TILE.ToString());
            ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Click += new EventHandler(SetViewModeTile);
            if (_ReferencedListView.View == System.Windows.Forms.View.Tile)
            {
                ctxItem.Checked = true;
            }
            items.Add(ctxItem);

            itemText = Utils.GetTextFromKey(_rsM, eNetMgrCtxMenuUiOPerations.KEY_CM_NETMGR_LIST.ToString());
            ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Click += new EventHandler(SetViewModeDetails);
            if (_ReferencedListView.View == System.Windows.Forms.View.List)
            {
                ctxItem.Checked = true;
            }
            items.Add(ctxItem);

            // The group title comes from the resource key, and AddGroupToContextMenu receives the
            // items collected above as its children.
            string groupText = Utils.GetTextFromKey(_rsM, eNetMgrCtxGroup.KEY_CM_GRP_NETMGR_VIEW.ToString());
            AddGroupToContextMenu(ref items, groupText);
        }

        private void CreateSortGroup()
        {
            string itemText = null;
            ToolStripMenuItem ctxItem = null;
            List<ToolStripMenuItem> items = new List<ToolStripMenuItem>();

            itemText = Utils.GetTextFromKey(_rsM, eNetMgrCtxMenuUiOPerations.KEY_CM_NETMGR_ASCENDING.ToString());
            ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Click += new EventHandler(SetSortModeAscending);
            if (_ReferencedListView.Sorting == SortOrder.Ascending)
            {
                ctxItem.Checked = true;
            }
            items.Add(ctxItem);

            itemText = Utils.GetTextFromKey(_rsM, eNetMgrCtxMenuUiOPerations.KEY_CM_NETMGR_DESCENDING.ToString());
            ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Click += new EventHandler(SetSortModeDescending);
            if (_ReferencedListView.Sorting == SortOrder.Descending)
            {
                ctxItem.Checked = true;
            }
            items.Add(ctxItem);

            string groupText = Utils.GetTextFromKey(_rsM, eNetMgrCtxGroup.KEY_CM_GRP_NETMGR_SORT.ToString());
            AddGroupToContextMenu(ref items, groupText);
        }


        private void CreateIcoDimGroup()
        {
            string itemText = null;
            ToolStripMenuItem ctxItem = null;
            List<ToolStripMenuItem> items = new List<ToolStripMenuItem>();

            // SMALL ICON
            itemText = Utils.GetTextFromKey(_rsM, eNetMgrCtxMenuUiOPerations.KEY_CM_NETMGR_ICODIM_SMALL.ToString());
            ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Click += new EventHandler(SetSmallIcon);
            // Only 32, 48 and 64 have items here, so with any other value, such as 16, no size
            // item starts checked.
            if (_ActualIcoDim == 32)
            {
                ctxItem.Checked = true;
            }
            items.Add(ctxItem);

            // MEDIUM ICON
            itemText = Utils.GetTextFromKey(_rsM, eNetMgrCtxMenuUiOPerations.KEY_CM_NETMGR_ICODIM_MEDIUM.ToString());
            ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Click += new EventHandler(SetMediumIcon);
            if (_ActualIcoDim == 48)
            {
                ctxItem.Checked = true;
            }
            items.Add(ctxItem);

            // LARGE ICON
            itemText = Utils.GetTextFromKey(_rsM, eNetMgrCtxMenuUiOPerations.KEY_CM_NETMGR_ICODIM_LARGE.ToString());
            ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Click += new EventHandler(SetLargeIcon);
            if (_ActualIcoDim == 64)
            {
                ctxItem.Checked = true;
            }
            items.Add(ctxItem);

            string groupText = Utils.GetTextFromKey(_rsM, eNetMgrCtxGroup.KEY_CM_GRP_NETMGR_ICODIM.ToString());
            AddGroupToContextMenu(ref items, groupText);
        }


        private void AddScanDeviceItem()
        {
            string itemText = Utils.GetTextFromKey(_rsM, eNetMgrCtxMenuUiOPerations.KEY_CM_NETMGR_ADD_DEVICE.ToString());
            ToolStripMenuItem ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Image = Resources.search;
            ctxItem.Click += new EventHandler(ScanDevice);

            base.AddItemToContextMenu(ref ctxItem);
        }


        private void SetViewModeLargeIcon(object sender, EventArgs e)
        {
            _ReferencedListView.View = System.Windows.Forms.View.LargeIcon;
            // Items without an image index get one assigned before the list is redrawn in this
            // view.
            RecalculateIndexes();
            // Sort re-applies the list's current Sorting order after the view switch.
            _ReferencedListView.Sort();
        }


        private void SetViewModeTile(object sender, EventArgs e)
        {
            _ReferencedListView.View = System.Windows.Forms.View.Tile;
            RecalculateIndexes();
            _ReferencedListView.Sort();
        }


        private void SetViewModeDetails(object sender, EventArgs e)
        {
            // Switching to the List view does not call RecalculateIndexes, unlike the other two
            // view switches.
            _ReferencedListView.View = System.Windows.Forms.View.List;
            _ReferencedListView.Sort();
        }


        /// <summary>
        /// Each item whose ImageIndex is -1 calls SetIndexes; items that already have an index
        /// are left as they are.
        /// </summary>
        private void RecalculateIndexes()
        {
            // The foreach casts each item to DeviceListViewItem, so every item in the list must be
            // of that type or the loop throws InvalidCastException.
            if (_ReferencedListView.Items != null)
            {
                foreach (DeviceListViewItem item in _ReferencedListView.Items)
                {
                    if (item.ImageIndex == -1)
                    {
                        item.SetIndexes();
                    }
                }
            }
        }


        private void SetSortModeAscending(object sender, EventArgs e)
        {
            _ReferencedListView.Sorting = SortOrder.Ascending;
            // Sort is called after Sorting is set so that the items are reordered by the new
            // order.
            _ReferencedListView.Sort();
        }


        private void SetSortModeDescending(object sender, EventArgs e)
        {
            _ReferencedListView.Sorting = SortOrder.Descending;
            _ReferencedListView.Sort();
        }


        private void SetVerySmallIcon(object sender, EventArgs e)
        {
            if (_ChangeIcoDimCallback != null)
            {
                // All the size handlers share this shape: a null callback means the click has no
                // effect.
                _ChangeIcoDimCallback(16);
            }
        }


        private void SetSmallIcon(object sender, EventArgs e)
        {
            if (_ChangeIcoDimCallback != null)
            {
                // 32 matches the value CreateIcoDimGroup checks to mark the small item, so a menu
                // built later with this size shows that item checked.
                _ChangeIcoDimCallback(32);
            }
        }


        private void SetMediumIcon(object sender, EventArgs e)
        {
            if (_ChangeIcoDimCallback != null)
            {
                _ChangeIcoDimCallback(48);
            }
        }


        private void SetLargeIcon(object sender, EventArgs e)
        {
            if (_ChangeIcoDimCallback != null)
            {
                _ChangeIcoDimCallback(64);
            }
        }


        private void SetVeryLargeIcon(object sender, EventArgs e)
        {
            if (_ChangeIcoDimCallback != null)
            {
                _ChangeIcoDimCallback(128);
            }
        }


        private void ScanDevice(object sender, EventArgs e)
        {
            if (_PerformSelectedOperation != null)
            {
                // Reports DeviceAdd; this class only reports the operation and performs no scan
                // itself.
                _PerformSelectedOperation(eUIOperationType.DeviceAdd);
            }
        }
    }
}
