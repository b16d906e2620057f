/*
 * Builds the profile view's right-click menu and carries out the chosen action. Every menu gets a
 * view-mode group (list or tree) and a sort group (by name or instance number), each with the
 * current mode checked. Watch entries follow when the watch manager is in object watch view, or in
 * device watch view while a device template is being defined. These are add and remove entries for
 * one object or for a selection, depending on which constructor filled the fields. Each entry's
 * enabled state is decided when the menu is built, and only enabled entries get a click handler.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;
 using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;

namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
    internal class ProfileContextMenu : CommProContextMenu
    {

        #region Fields
        private UIProfileManager _UIProfileManager;
        private UIWatchManager _watchManager;
        /// <summary>
        /// The first two constructors set exactly one of _commProObj and _commProObjsList. The
        /// third leaves both null, so its menu has only the view and sort groups.
        /// </summary>
        private ICommProObject _commProObj;
        
        private List<ICommProObject> _commProObjsList;

        /// <summary>
        /// Enum names serve as resource keys; the DEVICE variants are chosen when the watch manager
        /// is in device watch view.
        /// </summary>
        enum eProfileCtxMenuOperation
        {
            KEY_ADD_SINGLE_WATCH,
            KEY_REMOVE_SINGLE_WATCH,
            KEY_ADD_MULTI_WATCH,
            KEY_REMOVE_MULTI_WATCH,
            KEY_ADD_SINGLE_DEVICE_WATCH,
            KEY_REMOVE_SINGLE_DEVICE_WATCH,
            KEY_ADD_MULTI_DEVICE_WATCH,
            KEY_REMOVE_MULTI_DEVICE_WATCH,
            KEY_CHANGE_VIEW,
            KEY_TREEVIEW,
            KEY_LISTVIEW
        }

        #endregion

        #region Constructors
        /// <summary>
        /// Targets one object; its add and remove entries are tested only against that object.
        /// </summary>
        public ProfileContextMenu(UIProfileManager manager, UIWatchManager WatchManager,ICommProObject o, LoggerCallback loggerCallBack):base(BACnetResourcesManager.Instance(), loggerCallBack)
        {
            _UIProfileManager = manager;
            _watchManager = WatchManager;
            _commProObj = o;
            // CreateContextMenu runs last in every constructor, because the entries it builds read
            // the fields set just before.
            CreateContextMenu();
        }

        /// <summary>
        /// Targets a selection; its entries reflect the watch state of the whole list.
        /// </summary>
        public ProfileContextMenu(UIProfileManager manager, UIWatchManager WatchManager,List<ICommProObject> listObjs, LoggerCallback loggerCallBack):base(BACnetResourcesManager.Instance(), loggerCallBack)
        {
            _UIProfileManager = manager;
            _watchManager = WatchManager;
            _commProObjsList = listObjs;
            CreateContextMenu();
        }

        /// <summary>
        /// Used when no object is targeted.
        /// </summary>
        public ProfileContextMenu(UIProfileManager manager, UIWatchManager WatchManager, LoggerCallback loggerCallBack): base(BACnetResourcesManager.Instance(), loggerCallBack)
        {
            _UIProfileManager = manager;
            _watchManager = WatchManager;
            _commProObj = null;
            CreateContextMenu();
        }
        #endregion

        #region Contruction of ContextMenu
        private void CreateContextMenu()
        {
            // Group order is fixed: view mode first, then sorting, then any watch entries.
            _addProfileViewItem();
            _addSortItems();

            // A null or empty selection gets no watch entries.
            if (_watchManager.DeviceWatchView && _watchManager.DefiningDeviceTemplate)
            {
                if (_commProObj != null)
                {
                    _addSingleWatchItem();
                    _removeSingleWatchItem();
                }
                else if (_commProObjsList != null && _commProObjsList.Count > 0)
                {
                    _addMultiWatchItem();
                    _removeMultiWatchItem();
                }
            }

            if (_watchManager.ObjectWatchView)
            {
                if (_commProObj != null)
                {
                    _addSingleWatchItem();
                    _removeSingleWatchItem();
                }
                else if (_commProObjsList != null && _commProObjsList.Count > 0)
                {
                    _addMultiWatchItem();
                    _removeMultiWatchItem();
                }
            }
        }

       

        private void _addSortItems()
        {
            String str = null;
            ToolStripMenuItem item = null;

            List<ToolStripMenuItem> itemsList = new List<ToolStripMenuItem>();
            BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
            // The two sort entries form one named group. The checked one mirrors the manager's
            // sorting mode, read once when the menu is built.
            SortingMode mode = _UIProfileManager.CurrentSortingMode;

            // NAME
            str = rsM.GetTextFromKey(eLocalization.KEY_SORT_BY_NAME);
            item = new ToolStripMenuItem(str);
            item.Click += new EventHandler(_actionSortProfileViewByName);
            item.Checked = (mode == SortingMode.eByName) ? true : false;
            itemsList.Add(item);

            // INSTANCE NUMBER
            str = rsM.GetTextFromKey(eLocalization.KEY_SORT_BY_INSTANCE_NUMBER);
            item = new ToolStripMenuItem(str);
            item.Click += new EventHandler(_actionSortProfileViewByInstanceNumber);
            item.Checked = (mode == SortingMode.eByInstanceNumber) ? true : false;
            itemsList.Add(item);

            String groupName = rsM.GetTextFromKey(eLocalization.KEY_SORT_BY);
            AddGroupToContextMenu(ref itemsList, groupName);
        }

        private void _addProfileViewItem()
        {
            String str = null;
            ToolStripMenuItem item = null;

            List<ToolStripMenuItem> itemsList  = new List<ToolStripMenuItem>();
            BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
            // Same pattern as the sort group, using the manager's current view mode.
            ProfileViewMode mode = _UIProfileManager.CurrentViewMode;

            // LIST VIEW ITEM
            str = rsM.GetTextFromKey(eLocalization.KEY_LIST);
            item = new ToolStripMenuItem(str);
            item.Click += new EventHandler(_actionProfileListView);
            item.Checked = (mode == ProfileViewMode.eList) ? true : false;
            itemsList.Add(item);

            // TREE VIEW ITEM
            str = rsM.GetTextFromKey(eLocalization.KET_TREE);
            item = new ToolStripMenuItem(str);
            item.Click += new EventHandler(_actionProfileTreeView);
            item.Checked = (mode == ProfileViewMode.eTree) ? true : false;
            itemsList.Add(item);

            String groupName = rsM.GetTextFromKey(eLocalization.KEY_PROFILE_VIEW_MODE);
            AddGroupToContextMenu(ref itemsList, groupName);
        }

        private void _addSingleWatchItem()
        {
            // Objects whose type the watch manager does not support get neither the add nor the
            // remove entry.
            if (_watchManager.IsWatchSupported(_commProObj.Type()))
            {
                String text = string.Empty;

                // The caption differs by watch view kind, but both kinds attach the same handler.
                if (_watchManager.DeviceWatchView)
                {
                    text = Utilities.GetTextFromKey(_rsM, eProfileCtxMenuOperation.KEY_ADD_SINGLE_DEVICE_WATCH.ToString());
                }
                else
                {
                    text = Utilities.GetTextFromKey(_rsM, eProfileCtxMenuOperation.KEY_ADD_SINGLE_WATCH.ToString());
                }


                ToolStripMenuItem item = new ToolStripMenuItem(text);
                item.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.TrendIco;

                // Enabling runs as a chain, and the current controller must be online first. In
                // device watch view the controller itself must also be under device watch and the
                // object not yet in it. Otherwise the object must not already be under object
                // watch. Example: online controller, object view, object already watched gives a
                // disabled entry.
                item.Enabled = (_UIProfileManager.CurrentController().NetworkStatus == NetworkStatus.Online);

                if (_watchManager.DeviceWatchView)
                {
                    if (item.Enabled)
                    {
                        // Each step runs only while the entry is still enabled, so later watch
                        // queries are skipped once one fails.
                        item.Enabled &= _watchManager.IsUnderDeviceWatch(_UIProfileManager.CurrentController());
                    }
                    if (item.Enabled)
                    {
                        item.Enabled &= !_watchManager.IsUnderDeviceWatch(_commProObj);
                    }
                }
                else
                {
                    item.Enabled &= !_watchManager.IsUnderObjectWatch(_commProObj);
                }

                item.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.AddWatch;

                // A disabled entry is still shown but has no click handler.
                if (item.Enabled)
                {
                    item.Click += new EventHandler(_actionAddWatch);
                }


                AddItemToContextMenu(ref item);
            }
        }

        private void _removeSingleWatchItem()
        {
            if (_watchManager.IsWatchSupported(_commProObj.Type()))
            {
                String text = string.Empty;

                if (_watchManager.DeviceWatchView)
                {
                    text = Utilities.GetTextFromKey(_rsM, eProfileCtxMenuOperation.KEY_REMOVE_SINGLE_DEVICE_WATCH.ToString());
                }
                else
                {
                    text = Utilities.GetTextFromKey(_rsM, eProfileCtxMenuOperation.KEY_REMOVE_SINGLE_WATCH.ToString());
                }

                ToolStripMenuItem item = new ToolStripMenuItem(text);
                item.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.TrendIco;

                // Remove is enabled only when the object is under the watch of the current view
                // kind. Unlike add, it does not depend on the controller being online.
                if (_watchManager.DeviceWatchView)
                {
                    item.Enabled = _watchManager.IsUnderDeviceWatch(_commProObj);
                }
                else
                {
                    item.Enabled = _watchManager.IsUnderObjectWatch(_commProObj);
                }

                item.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.remove;

                if (item.Enabled)
                {
                    item.Click += new EventHandler(_actionRemoveWatch);
                }

                AddItemToContextMenu(ref item);
            }
        }

        private void _addMultiWatchItem()
        {
            String text = string.Empty;

            if (_watchManager.DeviceWatchView)
            {
                text = Utilities.GetTextFromKey(_rsM, eProfileCtxMenuOperation.KEY_ADD_MULTI_DEVICE_WATCH.ToString());
            }
            else
            {
                text = Utilities.GetTextFromKey(_rsM, eProfileCtxMenuOperation.KEY_ADD_MULTI_WATCH.ToString());
            }

            ToolStripMenuItem item = new ToolStripMenuItem(text);
            item.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.remove;

            // Add for a selection is enabled when the controller is online and, in device watch
            // view, itself under device watch, and at least one selected object is not yet
            // watched. Example: three objects with two already watched gives an enabled entry; all
            // three watched gives a disabled one.
            item.Enabled = (_UIProfileManager.CurrentController().NetworkStatus == NetworkStatus.Online);

            if (_watchManager.DeviceWatchView)
            {
                if (item.Enabled)
                {
                    item.Enabled &= _watchManager.IsUnderDeviceWatch(_UIProfileManager.CurrentController());
                }

                if (item.Enabled)
                {
                    Boolean allItemsAlreadyInWatch = true;

                    // The scan stops at the first object not under device watch, since one is
                    // enough to enable the entry.
                    foreach (ICommProObject obj in _commProObjsList)
                    {
                        if (!_watchManager.IsUnderDeviceWatch(obj))
                        {
                            allItemsAlreadyInWatch = false;
                            break;
                        }
                    }

                    item.Enabled = !allItemsAlreadyInWatch;
                }
                
            }
            else if(_watchManager.ObjectWatchView && item.Enabled)
            {
                Boolean allItemsAlreadyInWatch = true;

                foreach (ICommProObject obj in _commProObjsList)
                {
                    if (!_watchManager.IsUnderObjectWatch(obj))
                    {
                        allItemsAlreadyInWatch = false;
                        break;
                    }
                }

                item.Enabled = !allItemsAlreadyInWatch;
            }

            item.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.AddWatch;

            if (item.Enabled)
            {
                item.Click += new EventHandler(_actionAddWatch);
            }

            AddItemToContextMenu(ref item);
        }

        private void _removeMultiWatchItem()
        {
            String text = string.Empty;

            if (_watchManager.DeviceWatchView)
            {
                text = Utilities.GetTextFromKey(_rsM, eProfileCtxMenuOperation.KEY_REMOVE_MULTI_DEVICE_WATCH.ToString());
            }
            else
            {
                text = Utilities.GetTextFromKey(_rsM, eProfileCtxMenuOperation.KEY_REMOVE_MULTI_WATCH.ToString());
            }

            ToolStripMenuItem item = new ToolStripMenuItem(text);
            item.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.remove;

            // A new ToolStripMenuItem starts enabled, so this check passes and the scan alone
            // decides. Remove is enabled when at least one selected object is watched, with no
            // online check. Example: one of three watched gives an enabled entry.
            if (_watchManager.DeviceWatchView)
            {
                if (item.Enabled)
                {
                    Boolean someItemsAlreadyInWatch = false;

                    foreach (ICommProObject obj in _commProObjsList)
                    {
                        if (_watchManager.IsUnderDeviceWatch(obj))
                        {
                            someItemsAlreadyInWatch = true;
                            break;
                        }
                    }

                    item.Enabled = someItemsAlreadyInWatch;
                }

            }
            else if (_watchManager.ObjectWatchView && item.Enabled)
            {
                Boolean someItemsAlreadyInWatch = false;

                foreach (ICommProObject obj in _commProObjsList)
                {
                    if (_watchManager.IsUnderObjectWatch(obj))
                    {
                        someItemsAlreadyInWatch = true;
                        break;
                    }
                }

                item.Enabled = someItemsAlreadyInWatch;
            }

            item.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.remove;

            if (item.Enabled)
            {
                item.Click += new EventHandler(_actionRemoveWatch);
            }

            AddItemToContextMenu(ref item);
        }

        #endregion

        #region Actions
        private void _actionAddWatch(object sender, EventArgs e)
        {
            // SINGLE ITEM
            if (_commProObj != null)
            {
                // A single object is added through the profile manager, while a selection goes
                // straight to the watch manager as one list.
                _UIProfileManager.AddWatch(_commProObj);
            }
            else if (_commProObjsList != null)
            {
                _watchManager.AddToWatch(_commProObjsList);
            }
        }

        private void _actionRemoveWatch(object sender, EventArgs e)
        {
            if (_commProObj != null)
            {
                // Removal always goes to the watch manager, one object at a time for a selection.
                _watchManager.RemoveWatch(_commProObj);
            }
            else if (_commProObjsList != null)
            {
                // The list is not filtered first, so objects that are not watched are passed too.
                foreach (ICommProObject obj in _commProObjsList)
                {
                    _watchManager.RemoveWatch(obj);
                }
            }
        }

        private void _actionProfileListView(object sender, EventArgs e)
        {
            // View and sort clicks pass the chosen mode to the profile manager and do nothing else
            // here.
            _UIProfileManager.SetProfileViewMode(ProfileViewMode.eList);
        }

        private void _actionProfileTreeView(object sender, EventArgs e)
        {
            _UIProfileManager.SetProfileViewMode(ProfileViewMode.eTree);
        }

        private void _actionSortProfileViewByName(object sender, EventArgs e)
        {
            _UIProfileManager.SortObjects(SortingMode.eByName);
        }

        private void _actionSortProfileViewByInstanceNumber(object sender, EventArgs e)
        {
            _UIProfileManager.SortObjects(SortingMode.eByInstanceNumber);
        }
        #endregion
    }
}
