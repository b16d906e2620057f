/*
 * ListView that shows every object of one controller as a flat list, serving as an IProfileControl
 * for the main form. MakeProfileItems copies the controller's objects from its repository, and
 * _fill sorts them by name or instance number before rebuilding the items; Sort reuses the objects
 * already listed. A single selection raises SelectedObjectEvent, a double-click raises
 * AddToWatchObjectEvent for each selected object, and a right-click opens a ProfileContextMenu
 * built for the selection. The methods that check InvokeRequired re-enter themselves on the UI
 * thread through Invoke.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.Graphics;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;

namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
    /// <summary>
    /// BACnet profile of the current controller as a flat list of its objects.
    /// </summary>
    public class BACnetProfileListView : ListView, IProfileControl
    {
        /// <summary>
        /// These delegates match MakeProfileItems, EnableProfileItems and HighlightObject, so those
        /// methods can call themselves back through Invoke.
        /// </summary>
        delegate void ControllerCallBack(IController controller);
        delegate void HighlightItemCallback(ICommProObject obj);

        private MainForm _owner;
        private UIProfileManager _uiProfileManager;
        private UIWatchManager _watchManager;
        private BACnetResourcesManager _resourcesManager;
        /// <summary>
        /// The controller whose objects are shown; it is null after RemoveProfileItems, and
        /// EnableProfileItems compares against it.
        /// </summary>
        private IController _controller;
        /// <summary>
        /// Defaults to sorting by name and is kept across MakeProfileItems calls, so a reloaded
        /// controller keeps the chosen order.
        /// </summary>
        private SortingMode _sortingMode = SortingMode.eByName;

        public event EventHandler<ProfileControlEventArgs> SelectedObjectEvent;
        public event EventHandler<ProfileControlEventArgs> AddToWatchObjectEvent;

        public BACnetProfileListView(UIProfileManager uiProfileManager, MainForm owner, BACnetResourcesManager resourcesManager)
        {
            _uiProfileManager = uiProfileManager;
            _owner = owner;
            _resourcesManager = resourcesManager;

            Dock = DockStyle.Fill;
            View = View.List;
            SmallImageList = ImageListBuilder.Instance().GetTotalObjectImageList();
            // The same image list serves both sizes, so icons appear in every View mode.
            LargeImageList = SmallImageList;
            // Keeps a selection set by HighlightObject visible while focus is elsewhere.
            HideSelection = false;
            FullRowSelect = true;

            SelectedIndexChanged += new EventHandler(_selectedIndexChanged);
            DoubleClick += new EventHandler(_doubleClick);
            MouseUp += new MouseEventHandler(_mouseUp);
        }

        /// <summary>
        /// Until this is called, context menus receive a null watch manager.
        /// </summary>
        public void SetWatchManager(UIWatchManager WatchManager)
        {
            _watchManager = WatchManager;
        }

        public void MakeProfileItems(IController controller)
        {
            if (InvokeRequired)
            {
                // Invoke blocks the caller until the list has been rebuilt on the UI thread.
                Invoke(new ControllerCallBack(MakeProfileItems), new object[] { controller });
                return;
            }

            _controller = controller;
            List<ICommProObject> objs = new List<ICommProObject>();
            // The repository is indexed from 0 to Count() - 1, with Count() evaluated again on
            // each pass.
            IObjectRepository objRepo = controller.Objects();
            for (int i = 0; i < objRepo.Count(); i++)
                objs.Add(objRepo.Object(i));
            _fill(objs);
        }

        /// <summary>
        /// Unlike the other update methods, this one does not marshal through Invoke, so callers
        /// must already be on the UI thread.
        /// </summary>
        public void RemoveProfileItems()
        {
            Items.Clear();
            _controller = null;
        }

        public void EnableProfileItems(IController controller)
        {
            if (InvokeRequired)
            {
                Invoke(new ControllerCallBack(EnableProfileItems), new object[] { controller });
                return;
            }
            // Calls for any controller other than the one shown are ignored; when the shown
            // controller goes offline, the whole list is disabled.
            if (_controller == controller)
                Enabled = (controller.NetworkStatus == NetworkStatus.Online);
        }

        public void UpdateControllerName(IController controller)
        {
        }

        public void HighlightObject(ICommProObject obj)
        {
            if (InvokeRequired)
            {
                Invoke(new HighlightItemCallback(HighlightObject), new object[] { obj });
                return;
            }
            // Linear scan comparing by reference; an object not in the list leaves the selection
            // unchanged.
            foreach (ListViewItem lvi in Items)
            {
                ObjectListViewItem item = lvi as ObjectListViewItem;
                if (item != null && item.Object == obj)
                {
                    // The selection is reset only when needed, so highlighting an already selected
                    // object raises no SelectedIndexChanged, and so no SelectedObjectEvent goes
                    // back out.
                    if (!item.Selected)
                    {
                        SelectedItems.Clear();
                        item.Selected = true;
                    }
                    item.EnsureVisible();
                    return;
                }
            }
        }

        /// <summary>
        /// Rebuilds from the items currently shown, so it works without asking the controller
        /// again; every item must be an ObjectListViewItem or the cast throws.
        /// </summary>
        public void Sort(SortingMode sortingMode)
        {
            _sortingMode = sortingMode;
            List<ICommProObject> objs = new List<ICommProObject>();
            foreach (ListViewItem lvi in Items)
                objs.Add(((ObjectListViewItem)lvi).Object);
            _fill(objs);
        }

        private void _fill(List<ICommProObject> objs)
        {
            // Sorts the given list in place before any items are replaced.
            if (_sortingMode == SortingMode.eByName)
                objs.Sort(new ByNameComparer());
            else
                objs.Sort(new ByInstanceNumberComparer());

            // BeginUpdate and EndUpdate suppress redrawing while the list is cleared and refilled;
            // clearing also drops the current selection.
            BeginUpdate();
            Items.Clear();
            foreach (ICommProObject obj in objs)
                Items.Add(new ObjectListViewItem(obj));
            EndUpdate();
        }

        private List<ICommProObject> _selectedObjects()
        {
            List<ICommProObject> objs = new List<ICommProObject>();
            foreach (ListViewItem lvi in SelectedItems)
                objs.Add(((ObjectListViewItem)lvi).Object);
            return objs;
        }

        private void _selectedIndexChanged(object sender, EventArgs e)
        {
            // Multi-selection raises nothing here, so listeners follow only single selections.
            if (SelectedItems.Count == 1 && SelectedObjectEvent != null)
                SelectedObjectEvent(this, new ProfileControlEventArgs(((ObjectListViewItem)SelectedItems[0]).Object));
        }

        private void _doubleClick(object sender, EventArgs e)
        {
            if (AddToWatchObjectEvent != null)
            {
                // Raises one event per selected object, in the order SelectedItems returns them.
                foreach (ICommProObject obj in _selectedObjects())
                    AddToWatchObjectEvent(this, new ProfileControlEventArgs(obj));
            }
        }

        private void _mouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right)
                return;

            List<ICommProObject> objs = _selectedObjects();
            ProfileContextMenu profileMenu;
            // Three menu forms are chosen by selection size: one object, several objects, or none.
            if (objs.Count == 1)
                profileMenu = new ProfileContextMenu(_uiProfileManager, _watchManager, objs[0], new LoggerCallback(_owner.AddMessageToLogger));
            else if (objs.Count > 1)
                profileMenu = new ProfileContextMenu(_uiProfileManager, _watchManager, objs, new LoggerCallback(_owner.AddMessageToLogger));
            else
                profileMenu = new ProfileContextMenu(_uiProfileManager, _watchManager, new LoggerCallback(_owner.AddMessageToLogger));
            profileMenu.Show();
        }
    }
}
