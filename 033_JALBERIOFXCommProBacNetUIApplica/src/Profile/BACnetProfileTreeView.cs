/*
 * Shows one controller's objects as a three-level tree and turns user actions on it into events
 * and context menus. MakeProfileItems rebuilds the tree from the controller's object repository,
 * grouping objects under one node per type and ordering each group with the current sorting mode;
 * Sort reorders it later. The root node's Tag holds the controller, and the enable and rename
 * calls act only when passed that same instance; they and HighlightObject do nothing while no tree
 * is built. Calls from other threads are re-run on the control's thread with Invoke. Selecting an
 * object node raises SelectedObjectEvent, double-clicking raises AddToWatchObjectEvent, and a
 * right click opens a ProfileContextMenu.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using JALBERIO.BACnet.Core;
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
    /// BACnet profile of the current controller as a tree: the controller, one node per object
    /// type, the objects under it.
    /// </summary>
    public class BACnetProfileTreeView : TreeView, IProfileControl
    {
        /// <summary>
        /// Signatures used to re-run the public methods on the control's thread through Invoke.
        /// </summary>
        delegate void ControllerCallBack(IController controller);
        delegate void HighlightItemCallback(ICommProObject obj);

        /// <summary>
        /// _owner supplies the logger callback handed to each context menu.
        /// </summary>
        private MainForm _owner;
        private UIProfileManager _uiProfileManager;
        /// <summary>
        /// Null until SetWatchManager is called; passed as it is to every context menu.
        /// </summary>
        private UIWatchManager _watchManager;
        private BACnetResourcesManager _resourcesManager;
        /// <summary>
        /// The controller node; null while no profile is shown, which the public methods check
        /// before acting.
        /// </summary>
        private TreeNode _rootNode;
        /// <summary>
        /// Read by _sortNodes; any value other than eByName sorts by instance number.
        /// </summary>
        private SortingMode _sortingMode = SortingMode.eByName;

        public event EventHandler<ProfileControlEventArgs> SelectedObjectEvent;
        public event EventHandler<ProfileControlEventArgs> AddToWatchObjectEvent;

        public BACnetProfileTreeView(UIProfileManager uiProfileManager, MainForm owner, BACnetResourcesManager resourcesManager)
        {
            _uiProfileManager = uiProfileManager;
            _owner = owner;
            _resourcesManager = resourcesManager;

            Dock = DockStyle.Fill;
            ImageList = ImageListBuilder.Instance().GetTotalObjectImageList();
            // Keeps the selected node highlighted when the tree loses focus, so a node chosen by
            // HighlightObject still shows as selected.
            HideSelection = false;

            AfterSelect += new TreeViewEventHandler(_afterSelect);
            MouseUp += new MouseEventHandler(_mouseUp);
            NodeMouseDoubleClick += new TreeNodeMouseClickEventHandler(_nodeMouseDoubleClick);
        }

        public void SetWatchManager(UIWatchManager WatchManager)
        {
            _watchManager = WatchManager;
        }

        public void MakeProfileItems(IController controller)
        {
            // From a worker thread the call is re-run synchronously on the UI thread and this pass
            // returns, since tree nodes may only be touched there.
            if (InvokeRequired)
            {
                Invoke(new ControllerCallBack(MakeProfileItems), new object[] { controller });
                return;
            }

            // BeginUpdate and EndUpdate suspend repainting while every node is rebuilt.
            BeginUpdate();
            Nodes.Clear();
            _rootNode = new TreeNode(controller.Name);
            _rootNode.Tag = controller;
            // The image key is the numeric value of the Device object type, written as text.
            _rootNode.ImageKey = _rootNode.SelectedImageKey = ((int)eBACnetObjectTypes.Device).ToString();
            Nodes.Add(_rootNode);

            IObjectRepository objRepo = controller.Objects();
            for (int i = 0; i < objRepo.Count(); i++)
            {
                ICommProObject obj = objRepo.Object(i);
                string typeKey = obj.Type().ToString();
                // The collection indexer finds a node whose Name equals the key, so objects of one
                // type share a node only when that node's Name is this string; otherwise a new
                // type node is added.
                TreeNode typeNode = _rootNode.Nodes[typeKey];
                if (typeNode == null)
                {
                    typeNode = new BACnetTypeTreeNodeItem(obj.Type());
                    _rootNode.Nodes.Add(typeNode);
                }
                typeNode.Nodes.Add(new ObjectTreeNodeItem(obj));
            }
            // Sorting runs once, after all objects are added.
            _sortNodes();
            _rootNode.Expand();
            EndUpdate();
        }

        public void RemoveProfileItems()
        {
            Nodes.Clear();
            _rootNode = null;
        }

        public void EnableProfileItems(IController controller)
        {
            if (InvokeRequired)
            {
                Invoke(new ControllerCallBack(EnableProfileItems), new object[] { controller });
                return;
            }
            // Reference comparison: a status change of another controller is ignored; the tree is
            // enabled only while this controller is Online and disabled for every other status.
            if (_rootNode != null && _rootNode.Tag == controller)
                Enabled = (controller.NetworkStatus == NetworkStatus.Online);
        }

        public void UpdateControllerName(IController controller)
        {
            if (InvokeRequired)
            {
                Invoke(new ControllerCallBack(UpdateControllerName), new object[] { controller });
                return;
            }
            if (_rootNode != null && _rootNode.Tag == controller)
                _rootNode.Text = controller.Name;
        }

        public void HighlightObject(ICommProObject obj)
        {
            if (InvokeRequired)
            {
                Invoke(new HighlightItemCallback(HighlightObject), new object[] { obj });
                return;
            }
            if (_rootNode == null || obj == null)
                return;
            // Searches only the two levels the tree builds, type nodes then object nodes,
            // comparing objects by reference; the first match wins.
            foreach (TreeNode typeNode in _rootNode.Nodes)
            {
                foreach (TreeNode node in typeNode.Nodes)
                {
                    ObjectTreeNodeItem item = node as ObjectTreeNodeItem;
                    if (item != null && item.Object == obj)
                    {
                        // Setting SelectedNode raises AfterSelect and so SelectedObjectEvent; the
                        // check skips re-selecting a node that is already selected.
                        if (SelectedNode != item)
                            SelectedNode = item;
                        // Expands the parents and scrolls as needed so the node is on screen.
                        item.EnsureVisible();
                        return;
                    }
                }
            }
        }

        public void Sort(SortingMode sortingMode)
        {
            _sortingMode = sortingMode;
            // With no tree the mode is only stored, and the next MakeProfileItems uses it.
            if (_rootNode != null)
            {
                BeginUpdate();
                _sortNodes();
                EndUpdate();
            }
        }

        private void _sortNodes()
        {
            // The comparer is chosen once per pass from _sortingMode.
            IComparer<ICommProObject> comparer = (_sortingMode == SortingMode.eByName) ? (IComparer<ICommProObject>)new ByNameComparer() : new ByInstanceNumberComparer();
            foreach (TreeNode typeNode in _rootNode.Nodes)
            {
                List<ObjectTreeNodeItem> items = new List<ObjectTreeNodeItem>();
                foreach (TreeNode node in typeNode.Nodes)
                    items.Add((ObjectTreeNodeItem)node);
                // List.Sort is not stable, so objects the comparer rates equal may change places
                // between sorts.
                items.Sort(delegate(ObjectTreeNodeItem x, ObjectTreeNodeItem y) { return comparer.Compare(x.Object, y.Object); });
                // TreeNodeCollection has no in-place sort, so the group is cleared and refilled in
                // sorted order.
                typeNode.Nodes.Clear();
                typeNode.Nodes.AddRange(items.ToArray());
            }
        }

        private void _afterSelect(object sender, TreeViewEventArgs e)
        {
            ObjectTreeNodeItem item = e.Node as ObjectTreeNodeItem;
            // Type and controller nodes raise nothing.
            if (item != null && SelectedObjectEvent != null)
                SelectedObjectEvent(this, new ProfileControlEventArgs(item.Object));
        }

        private void _nodeMouseDoubleClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            ObjectTreeNodeItem item = e.Node as ObjectTreeNodeItem;
            if (item != null && AddToWatchObjectEvent != null)
                AddToWatchObjectEvent(this, new ProfileControlEventArgs(item.Object));
        }

        private void _mouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right)
                return;

            // GetNodeAt returns null over empty space, which falls to the last branch and a menu
            // with no objects.
            TreeNode node = GetNodeAt(new Point(e.X, e.Y));
            ProfileContextMenu profileMenu = null;
            if (node is ObjectTreeNodeItem)
            {
                // A right click does not select by itself, so the object node is selected first,
                // which also raises SelectedObjectEvent.
                SelectedNode = node;
                profileMenu = new ProfileContextMenu(_uiProfileManager, _watchManager, ((ObjectTreeNodeItem)node).Object, new LoggerCallback(_owner.AddMessageToLogger));
            }
            else if (node is BACnetTypeTreeNodeItem)
            {
                // A type node's menu acts on all objects listed under that type.
                List<ICommProObject> objs = new List<ICommProObject>();
                foreach (TreeNode child in node.Nodes)
                    objs.Add(((ObjectTreeNodeItem)child).Object);
                profileMenu = new ProfileContextMenu(_uiProfileManager, _watchManager, objs, new LoggerCallback(_owner.AddMessageToLogger));
            }
            else
            {
                profileMenu = new ProfileContextMenu(_uiProfileManager, _watchManager, new LoggerCallback(_owner.AddMessageToLogger));
            }
            profileMenu.Show();
        }
    }
}
