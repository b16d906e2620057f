/*
 * Shows a controller's calendar and schedule objects as a tree grouped by the reference key of
 * their custom items. MakeProfileItems rebuilds everything: a root node named after the
 * controller, then one group node per distinct key found in the calendars, then in the schedules.
 * Each group holds the objects that carry that key at the same item position. MakeProfileItems
 * re-runs itself on the UI thread through Invoke when called from another thread. Right-clicking a
 * group node opens an FxCustomProfileContextMenu for the group's custom item.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Graphics;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
    public class FxCustomProfileTreeView : TreeView
    {
        /// <summary>
        /// Delegate types matching the public methods, used to re-enter them through Control.Invoke
        /// when they are called off the UI thread.
        /// </summary>
        delegate void HighlightItemCallback(ICommProObject obj);
        delegate void _enableListViewCallBack(IController controller);
        delegate void _makeProfileItemsCallBack(IController controller);

        private MainForm _owner;
        private UIProfileManager _uiProfileManager;
        private UIWatchManager _watchManager;

        /// <summary>
        /// Root of the current tree, null after RemoveProfileItems. _findCustomItemTreeNode scans
        /// its children, so it must be set before any group is built.
        /// </summary>
        private TreeNode _rootNode;

        public FxCustomProfileTreeView(UIProfileManager uiProfileManager, MainForm owner)
        {
            _uiProfileManager = uiProfileManager;
            _owner = owner;
            _initUI();
        }

        public void MakeProfileItems(IController controller)
        {
            // From a worker thread the call is re-issued synchronously on the UI thread with the
            // same controller and returns after the rebuild.
            if (InvokeRequired)
            {
                _makeProfileItemsCallBack c = new _makeProfileItemsCallBack(MakeProfileItems);
                Invoke(c, new object[] { controller });
            }
            else
            {
                // The old tree is discarded first, so each call rebuilds from scratch rather than
                // merging.
                Nodes.Clear();
                _rootNode = null;

                // ROOT NODE
                _rootNode = new TreeNode();
                String strName = controller.Name;
                _rootNode.Text = strName;
                _rootNode.ImageKey = "Root";
                _rootNode.SelectedImageKey = "Root";
                Nodes.Add(_rootNode);

                // Calendar
                IObjectRepository objRepo = controller.Objects();
                List<ICommProObject> objs = objRepo.GetObjectsByType(eBACnetObjectTypes.Calendar);
                _makeCustomPoints(_rootNode, objs);

                // Shedule
                objs = objRepo.GetObjectsByType(eBACnetObjectTypes.Schedule);
                _makeCustomPoints(_rootNode, objs);

                _rootNode.Expand();
            }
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
                _enableListViewCallBack c = new _enableListViewCallBack(EnableProfileItems);
                Invoke(c, new object[] { controller });
            }
        }

        public void HighlightObject(ICommProObject obj)
        {
            // Requires a non-null object through the design-by-contract check before delegating.
            Check.Ensure(obj != null);
            _highlightItem(obj);
        }

        public void SetWatchManager(UIWatchManager WatchManager)
        {
            _watchManager = WatchManager;
        }

        // UI ---------------------------------------------------------------
        protected void _initUI()
        {
            Dock = DockStyle.Fill;
            // Node images come from the shared object image list; the root node uses its "Root"
            // key.
            ImageList = ImageListBuilder.Instance().GetTotalObjectImageList();
            // Keeps the selected node highlighted when the tree loses focus.
            HideSelection = false;

            MouseUp += new MouseEventHandler(_profileListView_MouseUp);
            KeyUp += new KeyEventHandler(_profileListView_KeyUp);
            DoubleClick += new EventHandler(_profileListView_DoubleClick);
            LostFocus += new EventHandler(_lostFocus);
        }

        /// <summary>
        /// Calendars and schedules are matched by position: item j of one object is grouped with
        /// the objects whose item j has the same key. Every object is cast to IFxCustomPoint
        /// without a null check.
        /// </summary>
        private void _makeCustomPoints(TreeNode parent, List<ICommProObject> listobjs)
        {
            // Example: calendar A has items with keys k1 and k2, and calendar B has k1. For A at
            // j=0, k1 has no group, and both A and B hold k1 at position 0, so group k1 gets A and
            // B. At j=1 only A has a second item, so group k2 gets A. For B at j=0, k1 is found
            // and skipped.
            foreach (ICommProObject obj in listobjs)
            {
                IFxCustomPoint point = obj as IFxCustomPoint;

                for (int j = 0; j < point.FxCustomItems().Count; j++)
                {
                    IFxCustomItem i = point.FxCustomItems()[j];

                    bool bfind = _findCustomItemTreeNode(i.ReferenceKey);

                    if (!bfind)
                    {
                        // Objects with fewer than j+1 items never match, and an object that holds
                        // the key at a different position is not added to this group.
                        List<IFxCustomPoint> listpoints = _findCustomPointByRefKey(listobjs, i.ReferenceKey, j);

                        if (listpoints.Count > 0)
                        {
                            // The group node wraps the item of the first object met with this key;
                            // only that item reaches the Edit menu.
                            FxCustomPointTreeNodeItem itemcustom = new FxCustomPointTreeNodeItem(i);
                            parent.Nodes.Add(itemcustom);

                            foreach (IFxCustomPoint p in listpoints)
                            {
                                TreeNode item = new ObjectTreeNodeItem(p);
                                itemcustom.Nodes.Add(item);
                            }
                        }
                    }
                }
            }
        }

        private List<ICommProObject> _getChildObjects(BACnetTypeTreeNodeItem node)
        {
            List<ICommProObject> myList = new List<ICommProObject>();

            return myList;
        }

        /// <summary>
        /// Linear scan of the root's direct children that stops at the first group whose item has
        /// the key; keys are compared by string equality.
        /// </summary>
        private bool _findCustomItemTreeNode(String key)
        {
            bool bfind = false;

            foreach (TreeNode node in _rootNode.Nodes)
            {
                FxCustomPointTreeNodeItem treenode = node as FxCustomPointTreeNodeItem;

                if (treenode.Object.ReferenceKey == key)
                {
                    bfind = true;
                    break;
                }
            }

            return bfind;
        }

        private List<IFxCustomPoint> _findCustomPointByRefKey(List<ICommProObject> listobjs, String key, int pos)
        {
            List<IFxCustomPoint> listpoints = new List<IFxCustomPoint>();

            foreach (ICommProObject item in listobjs)
            {
                IFxCustomPoint point = item as IFxCustomPoint;
                // The bound check keeps the index lookup inside objects that have fewer items.
                if (pos < point.FxCustomItems().Count)
                {
                    if (point.FxCustomItems()[pos].ReferenceKey == key)
                    {
                        listpoints.Add(point);
                    }
                }
            }

            return listpoints;
        }

        private void _profileListView_KeyUp(object sender, KeyEventArgs e)
        {
            LogTracer.WriteMessage("TO DO >> _profileListView_KeyUp");
        }

        private void _profileListView_MouseUp(object sender, MouseEventArgs e)
        {
            // Finds the node under the pointer; a click on empty space yields null and does
            // nothing.
            TreeNode item = GetNodeAt(new Point(e.X, e.Y));

            if (item != null)
            {
                if (e.Button == MouseButtons.Right)
                {
                    FxCustomProfileContextMenu profileMenu = null;

                    // Only group nodes, the root's direct children, get a menu; the root itself
                    // and the object nodes under groups show none.
                    if(item.Parent == _rootNode)
                    {
                        FxCustomPointTreeNodeItem ite = item as FxCustomPointTreeNodeItem;
                        // The menu's logger callback writes into the owner form's message log.
                        profileMenu = new FxCustomProfileContextMenu(_uiProfileManager, ite.Object, new LoggerCallback(_owner.AddMessageToLogger));
                        profileMenu.Show();
                    }
                }
            }
        }

        private void _profileListView_DoubleClick(object sender, EventArgs e)
        {
        }

        private void _highlightItem(ICommProObject obj)
        {
        }

        private void _lostFocus(object sender, EventArgs e)
        {
        }
    }
}
