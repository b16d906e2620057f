/*
 * Shows the points of one N2 device profile in two tree views on tabs, one for N2 points and one
 * for custom points, and turns clicks, keys, drags and context-menu choices into SelectedItemEvent
 * and PerformOperationEvent notifications. LoadCommProN2Profile clears both trees, hands the
 * profile to the base class, then builds the N2 tree grouped by region or by type from the
 * device's stored setting, and the custom tree when the profile has custom points. Selecting a
 * point node stores it in the inherited _SelPoints list, which the later operation methods send
 * on. Context-menu choices come back through HandleCtxMenuSelectedOperation.
 * SetWatchTemplateManager must be called before a single point is added to a watch, because that
 * path reads _uiWatchTemplateMngr without a null check.
 */
using System;
using System.Collections.Generic;
using System.Resources;
using System.Windows.Forms;
using System.Drawing;

using JALBERIO.Common.Utilities;
using JALBERIO.CommPro.UI.Layout;

using JALBERIO.CommPro;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI.Properties;
using JALBERIO.CommPro.UI;
using JALBERIO.Common.Items;
using DevComponents.DotNetBar;

namespace JALBERIO.FXCommProN2.UI
{
    #region Profile Manager User Control class

    /// <summary>
    /// The UserControl for the Profile Mgr in the <see cref="UIManager"/>. This control displays the N2 image in a user-selectable visualization style and provides all the necessary commands 
    /// that can be performed on the profile of the currently selected device template.
    /// </summary>
    internal class UIProfileManager : ProfileManager
    {
        #region type definitions

        /// <summary>
        /// Groups for the by-type view. The values are both loop counters and child indexes under
        /// the device root node.
        /// </summary>
        private enum ePointType
        {
            Input = 0,
            Output,
            Attribute,
            /// <summary>
            /// Not a point type: its value, 3, is the number of groups built by
            /// PopulateN2PointsByType.
            /// </summary>
            _Entries
        }

        /// <summary>
        /// Used by ClearTreeView to run itself again on the control's thread through Invoke.
        /// </summary>
        private delegate void CacheClearTreeViewCallback(TreeView TV);

        /// <summary>
        /// Used by _HighlightNode to run itself again on the control's thread through Invoke.
        /// </summary>
        private delegate void CacheHighlightNodeCallback(TreeView tv, ICommProN2Point point);

        #endregion

        #region constants

        /// <summary>
        /// Used both as a TreeNode.Level value and as the index of the device root node in a tree's
        /// top-level Nodes collection.
        /// </summary>
        private const int TV_DEVICE_NAME_LEVEL = 0;
        /// <summary>
        /// Level of the group nodes, either the point types or the regions. Point nodes sit one
        /// level below them.
        /// </summary>
        private const int TV_GROUPS_LEVEL = 1;

        /// <summary>
        /// Serves as both the tab page name and its text key. TreeViewInsidePage_MouseDown compares
        /// SelectedTab.Name against these constants.
        /// </summary>
        private const string KEY_TABS_NAME_N2_POINT = "KEY_TABS_NAME_N2_POINT";
        private const string KEY_TABS_NAME_CUSTOM_POINT = "KEY_TABS_NAME_CUSTOM_POINT";

        /// <summary>
        /// Must match the length of KEY_REGIONS. Point region indexes 1 to 7 map to group nodes 0
        /// to 6.
        /// </summary>
        private const Int32 NUM_REGIONS = 7;
        #endregion

        #region private data members

        /// <summary>
        /// Text keys for the region group nodes, in group order.
        /// </summary>
        private String[] KEY_REGIONS ={ "KEY_REGION1","KEY_REGION2","KEY_REGION3","KEY_REGION4","KEY_REGION5","KEY_REGION6","KEY_REGION7"};
        /// <summary>
        /// Text keys for the by-type groups, ordered like ePointType: input, output, attribute.
        /// </summary>
        private String[] KEY_POINT_TYPE = { "KEY_POINT_TYPE_IN","KEY_POINT_TYPE_OUT","KEY_POINT_TYPE_ATTRIBUTE"};
        /// <summary>
        /// Tooltip label keys. The by-type view uses entries 0 and 1. The by-region view uses
        /// entries 1, 2 and 3.
        /// </summary>
        private String[] KEY_TOOLTIP_POINT_TYPE = { "KEY_TOOLTIP_POINT_REGION_IDX","KEY_TOOLTIP_POINT_OBJ_NUMBER","KEY_TOOLTIP_POINT_DIRECTION","KEY_TOOLTIP_POINT_PERMANENT"};

        /// <summary>
        /// Filled by CreateTabControl through a ref argument. Holds the device root, then group
        /// nodes, then N2TreeNodeItem point nodes.
        /// </summary>
        private TreeView _tvN2Points;
        private TreeView _tvCustomPoints;

        /// <summary>
        /// Static, so every instance of this control shares these two nodes. Set by mouse,
        /// selection and key handling and read by FirePollingEvent and TreeViewInsidePage_KeyUp.
        /// </summary>
        private static TreeNode _previousNode = null; 
        private static TreeNode _currentNode = null; 
        
        private ResourceManager _rsM;
        private DevComponents.DotNetBar.TabControl _TabProfileView;
        private ImageListBuilder _ilBuilder;
        private ProfileCommProContextMenu _ctxMenu;
        /// <summary>
        /// Grouping currently shown in the N2 tree. Passed to the checking menu.
        /// </summary>
        private eProfileVisualization _currentViewMode;
        /// <summary>
        /// Supplied later through SetWatchTemplateManager. Decides whether a single point may be
        /// added to the selected watch.
        /// </summary>
        private IUIWatchTemplateManager _uiWatchTemplateMngr;

        //flag used to disable (true) or enable (false) the context menu
        private bool _ctxMenuEnabled;
        /// <summary>
        /// Kept so the grouping choice can be written back to the device, and so
        /// ClearCommProN2Profile(string) can compare addresses.
        /// </summary>
        private IN2Device _currentDevice;
        /// <summary>
        /// Builds the tab pages and returns the finished tab control.
        /// </summary>
        private TabCreatorHepler _TabCreator;
        /// <summary>
        /// Image lists are built once in the constructor. The populate methods swap them onto the
        /// N2 tree to match the grouping.
        /// </summary>
        private ImageList ilGroupByType;
        private ImageList ilGroupByRegion;
        private ImageList ilCustomPoints;
        #endregion

        #region events

        //this event is fired whenever a point is selected (either by a selection in the tree view or by means of the context menu and the point has not been possible before. The event contains a list of points)
        public event SelectedItemHandler SelectedItemEvent;

        //this event is fired whenever an operation is required, like reading a point from a device, or add a point to the watch list.
        public event UIOperationHandler PerformOperationEvent;

        #endregion

        #region Constructor

        /// <summary>
        /// The constructor. Initializes the profile manager control and inherits from <see cref="UserControl"/>,
        /// </summary>
        /// <param name="actualScreenSize"></param>
        /// <param name="layMan"></param>
        /// <param name="rsm"></param>
        /// <param name="ilBuilder"></param>
        public UIProfileManager(Size actualScreenSize, LayoutManager layMan, ResourceManager rsm, ImageListBuilder ilBuilder)
        {
            // Both fields must be set before CreateTabControl, which passes _rsM to the tab
            // helper.
            _rsM = rsm;
            _ilBuilder = ilBuilder;

            // Must run before AddWindow, because _TabProfileView is only assigned at the end of
            // CreateTabControl.
            CreateTabControl();

            //add windows to the layout manager
            layMan.AddWindow(eWindowIDs.KEY_WIN_PROFILE_VIEW.ToString(), 1, _TabProfileView, 0, eWindowOrientation.Horizontal, eDimension.Percentage_25, eDimension.Percentage_75);

            //initialize the context menu class
            this._ctxMenu = new ProfileCommProContextMenu(_rsM, new CommProContextMenu.SelectedOperationCallBack(HandleCtxMenuSelectedOperation));
            
            //Create the imagelist used by the treeview
            ilGroupByType = _ilBuilder.GetTotalProfileGroupByTypeImageList();
            ilGroupByRegion = _ilBuilder.GetTotalProfileRegionByTypeImageList();
            ilCustomPoints = _ilBuilder.GetTotalProfileCustomPointsImageList();

            //set the context menu enabled flag initially
            _ctxMenuEnabled = true;
        }

        #endregion

        #region public methods

        /// <summary>
        /// This method loads and visualizes a given CommPro N2 profile.
        /// </summary>
        /// <param name="device"><see cref="IN2Device"/></param>
        public void LoadCommProN2Profile(IN2Device device)
        {
            // Set first, because the populate methods write the grouping choice back to this
            // device.
            _currentDevice = device;
            
            // Empties both trees and the base profile state before the new profile is loaded, so
            // nothing from the previous device remains.
            ClearCommProN2Profile();
            LoadProfile(device.N2Profile);
            // The custom tab is hidden by default and shown again below only when the profile has
            // custom points. A null profile therefore leaves only empty trees.
            _TabCreator.SetTabPageState(KEY_TABS_NAME_CUSTOM_POINT, false);
            
            if(device.N2Profile != null)
            {
                // Inherited fields. The name becomes the root node text and the address goes to
                // the checking menu.
                _DevName = device.Name;
                _DevAddress = device.N2Address;
                
                // Uses the grouping stored on the device. The populate methods store it back, so a
                // device keeps its grouping the next time it is loaded.
                if (device.ProfileVisualization == eProfileVisualization.ByRegion)
                    this.PopulateN2PointsByRegion();
                else
                    this.PopulateN2PointsByType();

                // IPRNCommProN2Profile profiles get no custom point tab. Any other profile is cast
                // to IFXCommProN2Profile to read its custom points.
                if (!(device.N2Profile is IPRNCommProN2Profile))
                {
                    if (((IFXCommProN2Profile)device.N2Profile).CustomPoints.Count > 0)
                    {
                        _TabCreator.SetTabPageState(KEY_TABS_NAME_CUSTOM_POINT, true);
                        PopulateCustomPoints();
                    }
                }
                
                // Always opens on the N2 points tab.
                _TabProfileView.SelectedTabIndex = 0;

               
            }
        }

        /// <summary>
        /// This method removes the currently displayed profile off the screen.
        /// </summary>
        public void ClearCommProN2Profile()
        {
            // Each tree is cleared through ClearTreeView, which moves the work onto the UI thread
            // when the caller runs on another thread.
            if (_tvN2Points != null)
                ClearTreeView(_tvN2Points);

            if (_tvCustomPoints != null)
                ClearTreeView(_tvCustomPoints);


            // Clears the profile state held by the base class after the trees are emptied.
            ClearProfile();
        }

        /// <summary>
        /// This method removes the currently displayed profile off the screen if the currently loaded profile corresponds to the passed-in address.
        /// </summary>
        /// <param name="address"></param>
        public void ClearCommProN2Profile(string address)
        {
            // Does nothing when no device is loaded or the address belongs to another device.
            // _currentDevice is kept either way.
            if (_currentDevice != null)
            {
                if (address == _currentDevice.N2Address)
                {
                    this.ClearCommProN2Profile();
                }
            }
        }

        /// <summary>
        /// This method zeroes-out the currently loaded device
        /// </summary>
        public void ResetCurrentDevice()
        {
            // Once this is null, ClearCommProN2Profile(string) ignores every address until another
            // profile is loaded.
            _currentDevice = null;
        }
        
        /// <summary>
        /// This method selects and highlights a given point in the Profile MGR
        /// </summary>
        /// <param name="point"></param>
        public void SelectPoint(ICommProN2Point point)
        {
            //Find the first node in the tree that matches the point
            if (_tvN2Points.Nodes.Count > 0)
                _HighlightNode(_tvN2Points, point);
        }


        /// <summary>
        /// This method resets all the tree nodes to white
        /// </summary>
        public void SetWhiteBkgd()
        {
                // Walks only the point nodes, two levels below the root of the N2 tree, and turns
                // any highlight set by _HighlightNode back to white.
                if (_tvN2Points != null && _tvN2Points.Nodes.Count > 0)     // profile mgr
                {
                    if (this._tvN2Points.Nodes[0] != null && this._tvN2Points.Nodes[0].Nodes.Count > 0)       // devices
                    {
                        foreach (TreeNode TNRegionPointType in this._tvN2Points.Nodes[0].Nodes)     // under device, there are three sub file: in/out/attribute
                        {
                            if (TNRegionPointType.Nodes.Count > 0)      
                            {
                                foreach (TreeNode TNRegion in TNRegionPointType.Nodes)    
                                {
                                    // Nodes whose BackColor is still Color.Empty, meaning never
                                    // colored, are left unchanged.
                                    if (TNRegion.BackColor != Color.White)
                                        if (!TNRegion.BackColor.IsEmpty)
                                            TNRegion.BackColor = Color.White;
                                }
                            }
                        }
                    }
                }
        }

        /// <summary>
        /// This property is used to access the context menu enabled/disabled flag
        /// </summary>
        public bool ContextMenuIsEnabled
        {
            // Write-only. When false, context menus, double-click, Enter and Delete watch actions
            // and dragging are all turned off.
            set
            {
                _ctxMenuEnabled = value;
            }
        }

        /// <summary>
        /// This method is used to inject a reference to the <seealso cref="IUIWatchTemplateManager"/> interface into the profile manager, so the UI can behave accordingly
        /// </summary>
        /// <param name="wtm"></param>
        public void SetWatchTemplateManager(IUIWatchTemplateManager wtm)
        {
            // This reference is used without a null check by _AddToWatchSelectedPoint and is
            // passed to the context menus, so it should be set before the user works with the
            // tree.
            _uiWatchTemplateMngr = wtm;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Callers from a worker thread are redirected through Invoke, which blocks until the UI
        /// thread has run the same method with the same arguments.
        /// </summary>
        private void _HighlightNode(TreeView tv, ICommProN2Point point)
        {
            if (tv.InvokeRequired)
            {
                CacheHighlightNodeCallback c = new CacheHighlightNodeCallback(_HighlightNode);
                tv.Invoke(c, new object[] { tv, point });
            }
            else
            {
                // Set all nodes to white 
                if (tv.Nodes[0] != null && tv.Nodes[0].Nodes.Count > 0) // device
                {
                    // Every point node is first reset to white. Every node whose point equals the
                    // given one, not just the first, is then colored LightSteelBlue.
                    foreach (TreeNode TNRegionPointType in tv.Nodes[0].Nodes)   //under device node, there are three node: in/out/attribute
                    {
                        if (TNRegionPointType.Nodes.Count > 0)
                        {
                            foreach (TreeNode TNRegion in TNRegionPointType.Nodes)
                            {
                                // The direct cast holds because the populate methods add only
                                // N2TreeNodeItem nodes at this level.
                                N2TreeNodeItem TNLocalPoint = (N2TreeNodeItem)TNRegion;
                                TNLocalPoint.BackColor = Color.White;

                                // Matching uses the point's Equals, so what counts as the same
                                // point depends on the point type.
                                if (TNLocalPoint.N2Point.Equals(point))
                                {
                                    TNLocalPoint.BackColor = Color.LightSteelBlue;
                                    // Opens the group holding the match and scrolls it into view,
                                    // so a highlighted point is never hidden inside a collapsed
                                    // group.
                                    if (!TNLocalPoint.Parent.IsExpanded) //auto expand
                                        TNLocalPoint.Parent.Expand();
                                    TNLocalPoint.EnsureVisible();
                                }
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Both trees are created through the ref arguments and get the same event wiring. Only the
        /// N2 points tab starts visible.
        /// </summary>
        private void CreateTabControl()
        {
            _TabCreator = new TabCreatorHepler(_rsM);
            
            // _TabProfileView is still null at this point. The pages are collected by _TabCreator,
            // and the tab control is taken from it afterwards.
            this.AddTabPageWithTreeView(_TabProfileView, KEY_TABS_NAME_N2_POINT, ref _tvN2Points, Resources.N2Point, true, true);
            this.AddTabPageWithTreeView(_TabProfileView, KEY_TABS_NAME_CUSTOM_POINT, ref _tvCustomPoints, Resources.Custom_Point, true, false);
            
            // Assigned only after both pages are added, so the control it returns already holds
            // them.
            _TabProfileView = _TabCreator.GetDotNetBarTabControl();
        }
        

        /// <summary>
        /// Reuses an existing tree by clearing it, or creates one with node tooltips turned on.
        /// Either way the tree fills its page.
        /// </summary>
        private void AddTabPageWithTreeView(DevComponents.DotNetBar.TabControl TabControl,string TabPageName, ref TreeView TreeViewInsidePage, Icon TabIcon, bool EnableProfileContextMenu, bool Visible)
        {
            if (TreeViewInsidePage == null)
            {
                TreeViewInsidePage = new TreeView();
                TreeViewInsidePage.ShowNodeToolTips = true;
            }
            else
                TreeViewInsidePage.Nodes.Clear();
            
            TreeViewInsidePage.Dock = DockStyle.Fill;
            TreeViewInsidePage.FullRowSelect = false;

            // Handlers are removed before they are added, so calling this again on the same tree
            // never subscribes a handler twice. Removing a handler that is not attached does
            // nothing.
            TreeViewInsidePage.VisibleChanged -= new EventHandler(TreeViewInsidePage_VisibleChanged);
            TreeViewInsidePage.MouseDown -= new MouseEventHandler(TreeViewInsidePage_MouseDown);
            TreeViewInsidePage.BeforeSelect -= new TreeViewCancelEventHandler(TreeViewInsidePage_BeforeSelect);
            TreeViewInsidePage.DoubleClick -= new EventHandler(TreeViewInsidePage_DoubleClick);
            TreeViewInsidePage.ItemDrag -= new ItemDragEventHandler(TreeViewInsidePage_ItemDrag);
            TreeViewInsidePage.KeyUp -= new KeyEventHandler(TreeViewInsidePage_KeyUp);

            // Selection, mouse, visibility and double-click handling are attached only when the
            // page should offer the profile context menu.
            if (EnableProfileContextMenu)
            {
                TreeViewInsidePage.VisibleChanged += new EventHandler(TreeViewInsidePage_VisibleChanged);
                TreeViewInsidePage.MouseDown += new MouseEventHandler(TreeViewInsidePage_MouseDown);
                TreeViewInsidePage.BeforeSelect += new TreeViewCancelEventHandler(TreeViewInsidePage_BeforeSelect);
                TreeViewInsidePage.DoubleClick += new EventHandler(TreeViewInsidePage_DoubleClick);
            }
            // Drag and the Enter and Delete keys are attached on every page.
            TreeViewInsidePage.ItemDrag += new ItemDragEventHandler(TreeViewInsidePage_ItemDrag);
            TreeViewInsidePage.KeyUp += new KeyEventHandler(TreeViewInsidePage_KeyUp);
            
            // The page name is passed twice: as the page name and as the text key.
            _TabCreator.AddTabPage(TabPageName, TabPageName, TabIcon, TreeViewInsidePage, Visible);
        }

        /// <summary>
        /// Builds the N2 tree as root node, then three fixed type groups, then the points. Empty
        /// groups are pruned afterwards.
        /// </summary>
        private void PopulateN2PointsByType()
        {
            //populate the tree view

            _currentViewMode = eProfileVisualization.ByType;
            // Stored on the device too, so reloading the same device shows the same grouping.
            _currentDevice.ProfileVisualization = eProfileVisualization.ByType;
            // Uses the image list whose group images start at index 2, matching the i + 2 indexes
            // given to the group nodes below.
            _tvN2Points.ImageList = ilGroupByType;
            
            if (_tvN2Points != null)
                _tvN2Points.Nodes.Clear();
            
            if (this._Profile.Regions.Count > 0)
            {
                // The tree stays empty when the profile has no regions, and the root node is only
                // created here.
                _tvN2Points.Nodes.Add(_DevName);

                //create N2 Input node
                for (int i = 0; i < (int)ePointType._Entries; i++)
                {
                    // Group keys are "Key0", "Key1" and "Key2". Group images use indexes 2 to 4,
                    // and points use index 1.
                    _tvN2Points.Nodes[TV_DEVICE_NAME_LEVEL].Nodes.Add("Key" + i.ToString(), Utils.GetTextFromKey(_rsM, KEY_POINT_TYPE[i]), i + 2, i + 2);
                }

                // Declared outside the loops, so a point that matches none of the three branches
                // goes into the same group as the point before it, or into Input for the first
                // point.
                int typeIndex = 0;
                int imageIndex = 1;
                int selImageIndex = 1;

                foreach (ICommProN2Region region in this._Profile.Regions)
                {
                    foreach (ICommProN2Point point in region.N2Points)
                    {
                        // Volatile permanence comes first: a volatile input or output point is
                        // listed under Attribute, not under its direction.
                        if (point.Permanence == ePermanence.Volatile)
                            typeIndex = (int)ePointType.Attribute;
                        else if (point.Direction == eDirection.Input)
                            typeIndex = (int)ePointType.Input;
                        else if (point.Direction == eDirection.Output)
                            typeIndex = (int)ePointType.Output;

                        // Each node gets _PointHasChangedValue as its callback, so value changes
                        // reported by the node are sent out as PerformOperationEvent.
                        N2TreeNodeItem tn = new N2TreeNodeItem(point, imageIndex, selImageIndex, new PointHasChangedValueCallBack(_PointHasChangedValue));

                        //set the tooltip
                        tn.ToolTipText = Utils.GetTextFromKey(_rsM, KEY_TOOLTIP_POINT_TYPE[0])
                            + point.RegionIndex + "\n"
                            + Utils.GetTextFromKey(_rsM, KEY_TOOLTIP_POINT_TYPE[1])
                            + point.ObjectNumber;

                        // typeIndex counts from the first child of the root. This works because no
                        // group has been removed yet.
                        _tvN2Points.Nodes[TV_DEVICE_NAME_LEVEL].Nodes[typeIndex].Nodes.Add(tn);
                    }
                }
                // Must run after all points are added. Removing groups earlier would shift the
                // child indexes used above.
                ClearEmptyGroupFromTreeView(ref _tvN2Points);
                _tvN2Points.Nodes[TV_DEVICE_NAME_LEVEL].Expand();
            }
        }

        /// <summary>
        /// Builds the N2 tree as root node, then seven region groups, then the points. Regions with
        /// no points are pruned afterwards.
        /// </summary>
        private void PopulateN2PointsByRegion()
        {
            //populate the tree view
            
            _currentViewMode = eProfileVisualization.ByRegion;
            // Stored on the device so the next load of this device also groups by region.
            _currentDevice.ProfileVisualization = eProfileVisualization.ByRegion;
            _tvN2Points.ImageList = ilGroupByRegion;
            
            if (_tvN2Points != null)
                _tvN2Points.Nodes.Clear();

            if (this._Profile.Regions.Count > 0)
            {
                _tvN2Points.Nodes.Add(_DevName);

                //create N2 region node
                for (int i = 0; i < NUM_REGIONS; i++)
                {
                    // Region group images use indexes 2 to 8 of the region image list.
                    _tvN2Points.Nodes[TV_DEVICE_NAME_LEVEL].Nodes.Add("Key" + i.ToString(), Utils.GetTextFromKey(_rsM, KEY_REGIONS[i]), i + 2, i + 2);
                }

                int typeIndex = 0;
                int imageIndex = 1;
                int selImageIndex = 1;

                foreach (ICommProN2Region region in this._Profile.Regions)
                {
                    foreach (ICommProN2Point point in region.N2Points)
                    {
                        // Region indexes are 1-based. For example, RegionIndex 3 gives typeIndex
                        // 2, the third region group. An index outside 1 to 7 has no group, and
                        // indexing Nodes with it throws ArgumentOutOfRangeException.
                        typeIndex = (Convert.ToInt32(point.RegionIndex) - 1); // current process point's region index

                        int N2Index = point.ObjectNumber;
                        
                        N2TreeNodeItem tn = new N2TreeNodeItem(point, imageIndex, selImageIndex, new PointHasChangedValueCallBack(_PointHasChangedValue));

                        //set the tooltip
                        tn.ToolTipText = Utils.GetTextFromKey(_rsM, KEY_TOOLTIP_POINT_TYPE[1]) + N2Index.ToString() + "\n"
                            + Utils.GetTextFromKey(_rsM, KEY_TOOLTIP_POINT_TYPE[2]) + point.Direction.ToString() + "\n"
                            + Utils.GetTextFromKey(_rsM, KEY_TOOLTIP_POINT_TYPE[3]) + point.Permanence.ToString();

                        // Points are filed under their region whatever their direction or
                        // permanence. That information goes into the tooltip instead.
                        _tvN2Points.Nodes[TV_DEVICE_NAME_LEVEL].Nodes[typeIndex].Nodes.Add(tn);
                    }
                }
                ClearEmptyGroupFromTreeView(ref _tvN2Points);
                _tvN2Points.Nodes[TV_DEVICE_NAME_LEVEL].Expand();
            }
        }

        /// <summary>
        /// Builds a flat tree: the device root with the custom points directly under it, with no
        /// group level and no pruning.
        /// </summary>
        private void PopulateCustomPoints()
        {
            //populate the tree view
            _tvCustomPoints.ImageList = ilCustomPoints;

            if (_tvCustomPoints != null)
                _tvCustomPoints.Nodes.Clear();
            
            // Assumes the loaded profile is an IFXCommProN2Profile. LoadCommProN2Profile only
            // calls this after making that cast and finding custom points.
            if (((IFXCommProN2Profile)this._Profile).CustomPoints.Count > 0)
            {
                // The root is a plain TreeNode. TreeViewInsidePage_MouseDown relies on this type
                // check to show no point menu for it.
                _tvCustomPoints.Nodes.Add(_DevName);

                int imageIndex = 1;
                int selImageIndex = 1;

                    foreach (ICommProN2Point point in ((IFXCommProN2Profile)this._Profile).CustomPoints)
                    {
                        // Custom point nodes get no tooltip, unlike the N2 point nodes.
                        N2TreeNodeItem tn = new N2TreeNodeItem(point, imageIndex, selImageIndex, new PointHasChangedValueCallBack(_PointHasChangedValue));
                        _tvCustomPoints.Nodes[TV_DEVICE_NAME_LEVEL].Nodes.Add(tn);
                    }
                _tvCustomPoints.Nodes[TV_DEVICE_NAME_LEVEL].Expand();
            }
        }

        /// <summary>
        /// Removes group nodes that have no points, so only groups holding at least one point are
        /// shown.
        /// </summary>
        private void ClearEmptyGroupFromTreeView(ref TreeView Tree)
        {
            // Empty groups are collected first and removed afterwards, because the child
            // collection must not change while the foreach is walking it.
            List<TreeNode> remNodes = new List<TreeNode>();

            foreach (TreeNode TN in Tree.Nodes[TV_DEVICE_NAME_LEVEL].Nodes)
            {
                if (TN.Nodes.Count == 0)
                    remNodes.Add(TN);
            }
            for (int i = 0; i < remNodes.Count; i++)
            {
                Tree.Nodes.Remove(remNodes[i]);
            }
        }


        /// <summary>
        /// Same thread redirection as _HighlightNode: a call from another thread is passed through
        /// Invoke and runs again on the UI thread.
        /// </summary>
        private void ClearTreeView(TreeView TV)
        {
            if (TV.InvokeRequired)
            {
                CacheClearTreeViewCallback d = new CacheClearTreeViewCallback(ClearTreeView);
                TV.Invoke(d, new object[] { TV });
            }
            else
            {
                //this takes away all of the nodes that were associated with the device.
                TV.Nodes.Clear();
            }

        }


        /// <summary>
        /// Receives choices from the shared _ctxMenu and from the per-point menus built on
        /// right-click. Operations not listed here are ignored.
        /// </summary>
        private void HandleCtxMenuSelectedOperation(eUIOperationType Operation)
        {
            switch (Operation)
            {
                case eUIOperationType.PointRead:
                    this._ReadSelectedPoint();
                    break;
                case eUIOperationType.PointWrite:
                    this._WriteSelectedPoint();
                    break;
                case eUIOperationType.PointOverride:
                    this._OverrideSelectedPoint();
                    break;
                case eUIOperationType.PointRelease:
                    this._ReleaseSelectedPoint();
                    break;
                case eUIOperationType.CustomPointEdit:
                    this._EditSelectedSelectedPoint();
                    break;
                case eUIOperationType.EveryWatchAdd:
                    this._AddToWatchEveryPoint();
                    break;
                case eUIOperationType.EveryWatchRemove:
                    this._RemoveFromWatchEveryPoint();
                    break;
                case eUIOperationType.WatchAdd:
                    this._AddToWatchSelectedPoint();
                    break;
                case eUIOperationType.WatchRemove:
                    this._RemoveFromWatchSelectedPoint();
                    break;
                case eUIOperationType.ShowDetailsView:
                    this._ShowPointDetails();
                    break;
                // Switching the grouping rebuilds the N2 tree from _Profile and stores the new
                // grouping on the current device.
                case eUIOperationType.UI_ProfileMgr_GroupByRegion:
                    this.PopulateN2PointsByRegion();
                    break;
                case eUIOperationType.UI_ProfileMgr_GroupByType:
                    this.PopulateN2PointsByType();
                    break;
            }
        }

        /// <summary>
        /// A tab switch changes which tree is visible. Clearing the selection in the other tree
        /// means at most one tree keeps a selected node, which the operation methods check.
        /// </summary>
        private void TreeViewInsidePage_VisibleChanged(object sender, EventArgs e)
        {
            if (sender as TreeView == _tvN2Points)
            {
                if (_tvCustomPoints != null && _tvCustomPoints.SelectedNode != null)
                    _tvCustomPoints.SelectedNode = null;
            }
            else
            {
                if (_tvN2Points != null && _tvN2Points.SelectedNode != null)
                    _tvN2Points.SelectedNode = null;
            }
        }
       
        /// <summary>
        /// Acts on the shared _currentNode, not on the sender's selection. _currentNode is set by
        /// mouse-down and by BeforeSelect.
        /// </summary>
        private void TreeViewInsidePage_KeyUp(object sender, KeyEventArgs e)
        {
            switch (e.KeyValue)
            {
                // Enter adds a point node to the watch when menus are enabled. On the root or a
                // group node it expands the node instead.
                case 13: //Enter key
                    if (_currentNode is N2TreeNodeItem)
                    {
                        if (_ctxMenuEnabled) this._AddToWatchSelectedPoint();
                    }
                    else if (_currentNode != null && !_currentNode.IsExpanded)
                        _currentNode.Expand();
                    break;
                // Delete removes a point node from the watch when menus are enabled. On the root
                // or a group node it collapses the node instead.
                case 46: //Delete key
                    if (_currentNode is N2TreeNodeItem)
                    {
                        if (_ctxMenuEnabled) this._RemoveFromWatchSelectedPoint();
                    }
                    else if (_currentNode != null && _currentNode.IsExpanded)
                        _currentNode.Collapse();
                    break;
            }
        }
       
        /// <summary>
        /// Any click first clears highlights from SelectPoint, then selects the node under the
        /// cursor. A click on empty space sets the selection and _currentNode to null.
        /// </summary>
        private void TreeViewInsidePage_MouseDown(object sender, MouseEventArgs e)
        {
            SetWhiteBkgd();

            TreeNode CurrentNode = ((TreeView)sender).GetNodeAt(e.X, e.Y);
            _currentNode = ((TreeView)sender).SelectedNode = CurrentNode;

            //check if the user has clicked on the left or top part of the treeview and handle this separately by showing the checking menu
            if (e.Button == MouseButtons.Right && _Profile != null && _Profile is ICommProN2Profile)
            {
                // For the N2 tree, the checking menu is shown on empty space, on the root or a
                // group node, or when the click is to the right of a node's text. For the custom
                // tree the flag stays false in every case.
                bool ShowCheckingMenu = false;
                if (CurrentNode == null)
                {
                    if ((TreeView)sender == _tvN2Points)
                        ShowCheckingMenu = true;
                }
                else
                {
                    if ((TreeView)sender == _tvN2Points)
                    {
                        if (CurrentNode.Level == TV_DEVICE_NAME_LEVEL || CurrentNode.Level == TV_GROUPS_LEVEL || e.X > CurrentNode.Bounds.Right)
                            ShowCheckingMenu = true;
                    }
                    else
                    {
                        if (CurrentNode.Level == TV_DEVICE_NAME_LEVEL || e.X > CurrentNode.Bounds.Right)
                            ShowCheckingMenu = false;
                    }
                }

                // The checking menu receives the current grouping, the watch template manager and
                // the device address, and its choices come back through
                // HandleCtxMenuSelectedOperation.
                if (ShowCheckingMenu)
                {
                    _ctxMenu.ShowCheckingItem(_currentViewMode, _uiWatchTemplateMngr, _DevAddress);
                    return;
                }


                // In the N2 tree, only point nodes reach this point, because the root and group
                // levels were handled by the checking menu above. This is why the N2TreeNodeItem
                // cast below holds.
                if (CurrentNode != null)
                {
                    // The menu type follows the selected tab name, which matches
                    // KEY_TABS_NAME_N2_POINT or KEY_TABS_NAME_CUSTOM_POINT as given to AddTabPage.
                    switch (_TabProfileView.SelectedTab.Name)
                    {
                        case KEY_TABS_NAME_N2_POINT:
                            _tvN2Points.SelectedNode = CurrentNode;
                            if (_ctxMenuEnabled)
                            {
                                // A new menu is built for every right-click, bound to the clicked
                                // point and to the watch template manager.
                                ProfileN2PointsCommProContextMenu n2ctxMenu = new ProfileN2PointsCommProContextMenu(_rsM, _uiWatchTemplateMngr, new CommProContextMenu.SelectedOperationCallBack(HandleCtxMenuSelectedOperation), ((N2TreeNodeItem)CurrentNode).N2Point);
                                n2ctxMenu.Show();
                            }

                            break;
                        case KEY_TABS_NAME_CUSTOM_POINT:
                            _tvCustomPoints.SelectedNode = CurrentNode;
                            if (_ctxMenuEnabled && CurrentNode is N2TreeNodeItem) //The root node is just a string not a TreeNodeItem
                            {
                                // BeforeSelect updates _SelPoints on the UI thread, so it already
                                // holds the clicked point before the custom point menu is built.
                                ProfileCustomPointsCommProContextMenu customCtxMenu = new ProfileCustomPointsCommProContextMenu(_rsM, new CommProContextMenu.SelectedOperationCallBack(HandleCtxMenuSelectedOperation), ((N2TreeNodeItem)CurrentNode).N2Point);
                                customCtxMenu.Show();
                            }

                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Acts on the N2 tree selection. _AddToWatchSelectedPoint checks that the selected node is
        /// a non-custom point node.
        /// </summary>
        private void TreeViewInsidePage_DoubleClick(object sender, EventArgs e)
        {
            if (_ctxMenuEnabled) this._AddToWatchSelectedPoint();
        }

        private void TreeViewInsidePage_ItemDrag(object sender, ItemDragEventArgs e)
        {
            // Only a left-button drag of a non-custom point node selected in the N2 tree starts a
            // copy drag. The dragged data is the tree node itself.
            if (e.Button == MouseButtons.Left && (_tvN2Points.SelectedNode as N2TreeNodeItem) != null)
            {
                if (_ctxMenuEnabled && !((_tvN2Points.SelectedNode as N2TreeNodeItem).N2Point is ICommProCustomPoint))
                    _tvN2Points.DoDragDrop(e.Item, DragDropEffects.Copy);
            }
        }
 
        /// <summary>
        /// Runs before every selection change, including keyboard moves.
        /// </summary>
        private void TreeViewInsidePage_BeforeSelect(object sender, TreeViewCancelEventArgs e)
        {
                _currentNode = e.Node;
                // BeforeSelect sets _currentNode first and then passes the node about to be
                // selected to FirePollingEvent on the UI thread, so it can compare the two.
                FirePollingEvent(e.Node);
        }

        /// <summary>
        /// Only point nodes update _SelPoints and raise SelectedItemEvent. Selecting the root or a
        /// group leaves the previous point in _SelPoints.
        /// </summary>
        private void FirePollingEvent(object obj)
        {
            // to prevent selection thru mouse over only
            _previousNode = (TreeNode)obj; //_previousNode is the object passed by BeforeSelect.e.Node
            // When called from BeforeSelect both references are the same node, so the check comes
            // down to whether the node is a point node.
            if (_currentNode == _previousNode && _previousNode is N2TreeNodeItem)
            {
                //save off the currently selected point that will be used by the subsequent operations
                _SelPoints.Clear();
                // _SelPoints always holds exactly one point after this, and the operation methods
                // below send it on.
                _SelPoints.Add(((N2TreeNodeItem)_previousNode).N2Point);

                //notify main coordinator that a point has been selected
                if (SelectedItemEvent != null && _previousNode is N2TreeNodeItem)
                {
                    List<ICommProN2Item> items = new List<ICommProN2Item>();
                    items.Add(((N2TreeNodeItem)_previousNode).N2Point);

                    SelectedItemEventArgs e = new SelectedItemEventArgs(items);
                    SelectedItemEvent(this, e);
                }
            }
        }

        /// <summary>
        /// Needs a selection in the N2 tree. The point sent is the one last stored by
        /// FirePollingEvent.
        /// </summary>
        private void _ReadSelectedPoint()
        {
            if (_tvN2Points.SelectedNode != null)
            {
                if (PerformOperationEvent != null)
                {
                    PerformOperationEvent(this, new UIPointOperationEventArgs(_SelPoints, eUIOperationType.PointRead));
                }
            }
        }

        private void _WriteSelectedPoint()
        {
            if (_tvN2Points.SelectedNode != null)
            {
                if (PerformOperationEvent != null)
                {
                    PerformOperationEvent(this, new UIPointOperationEventArgs(_SelPoints, eUIOperationType.PointWrite));
                }
            }

            // Write is offered for custom points too, so both trees are checked. One event is
            // raised for each tree that has a selection.
            if (_tvCustomPoints != null && _tvCustomPoints.SelectedNode != null)
            {
                if (PerformOperationEvent != null)
                {
                    PerformOperationEvent(this, new UIPointOperationEventArgs(_SelPoints, eUIOperationType.PointWrite));
                }
            }
        }

        private void _OverrideSelectedPoint()
        {
            if (_tvN2Points.SelectedNode != null)
            {
                if (PerformOperationEvent != null)
                {
                    PerformOperationEvent(this, new UIPointOperationEventArgs(_SelPoints, eUIOperationType.PointOverride));
                }
            }
        }

        private void _ReleaseSelectedPoint()
        {
            if (_tvN2Points.SelectedNode != null)
            {
                if (PerformOperationEvent != null)
                {
                    PerformOperationEvent(this, new UIPointOperationEventArgs(_SelPoints, eUIOperationType.PointRelease));
                }
            }
        }

        /// <summary>
        /// Edit applies only to the custom point tree. _SelPoints holds the custom point chosen
        /// last.
        /// </summary>
        private void _EditSelectedSelectedPoint()
        {
            if (_tvCustomPoints.SelectedNode != null)
            {
                if (PerformOperationEvent != null)
                {
                    PerformOperationEvent(this, new UIPointOperationEventArgs(_SelPoints, eUIOperationType.CustomPointEdit));
                }
            }
        }
        

        /// <summary>
        /// Requires a non-custom point node to be selected in the N2 tree.
        /// </summary>
        private void _AddToWatchSelectedPoint()
        {
            if (_tvN2Points.SelectedNode as N2TreeNodeItem != null && !(((N2TreeNodeItem)_tvN2Points.SelectedNode).N2Point is ICommProCustomPoint))
            {
                // When no watch is selected the point is always added. When a watch is selected,
                // the point's device must already be applied to that template and the template
                // must be modifiable. _SelPoints[0] supplies the device address.
                if (!_uiWatchTemplateMngr.IsSelectedWatch || (_uiWatchTemplateMngr.IsSelectedWatch
                    && _uiWatchTemplateMngr.IsDeviceAppliedOnTemplate(_SelPoints[0].DeviceAddress)
                    && _uiWatchTemplateMngr.IsTemplateModifiable))
                {
                    if (PerformOperationEvent != null)
                    {
                        PerformOperationEvent(this, new UIPointOperationEventArgs(_SelPoints, eUIOperationType.WatchAdd));
                    }
                }
            }
        }

        /// <summary>
        /// The direct cast assumes the selected N2 node is a point node. The Enter and Delete keys
        /// reach this only from a point node.
        /// </summary>
        private void _RemoveFromWatchSelectedPoint()
        {
            if (_tvN2Points.SelectedNode != null && !(((N2TreeNodeItem)_tvN2Points.SelectedNode).N2Point is ICommProCustomPoint))
            {
                if (PerformOperationEvent != null)
                {
                    PerformOperationEvent(this, new UIPointOperationEventArgs(_SelPoints, eUIOperationType.WatchRemove));
                }
            }
        }

        /// <summary>
        /// Sends every point in the N2 tree, in group order, as one EveryWatchAdd request.
        /// </summary>
        private void _AddToWatchEveryPoint()
        {
            if (PerformOperationEvent != null)
            {
                List<ICommProN2Point> points = new List<ICommProN2Point>();
                // Walks each group under the root and casts every child to N2TreeNodeItem, which
                // matches how the populate methods build the tree.
                foreach (TreeNode tn in _tvN2Points.Nodes[TV_DEVICE_NAME_LEVEL].Nodes)
                {
                    foreach (N2TreeNodeItem node in tn.Nodes)
                    {
                        points.Add(node.N2Point);
                    }
                }

                PerformOperationEvent(this, new UIPointOperationEventArgs(points, eUIOperationType.EveryWatchAdd));
            }
        }

        /// <summary>
        /// Same collection as _AddToWatchEveryPoint, sent as one EveryWatchRemove request.
        /// </summary>
        private void _RemoveFromWatchEveryPoint()
        {
            if (PerformOperationEvent != null)
            {
                List<ICommProN2Point> points = new List<ICommProN2Point>();
                foreach (TreeNode tn in _tvN2Points.Nodes[TV_DEVICE_NAME_LEVEL].Nodes)
                {
                    foreach (N2TreeNodeItem node in tn.Nodes)
                    {
                        points.Add(node.N2Point);
                    }
                }

                PerformOperationEvent(this, new UIPointOperationEventArgs(points, eUIOperationType.EveryWatchRemove));
            }
        }

        /// <summary>
        /// Sends no point list. The receiver is expected to know the point from the earlier
        /// SelectedItemEvent.
        /// </summary>
        private void _ShowPointDetails()
        {
            if (PerformOperationEvent != null)
            {
                //This doesn't require a body, because we know exactly which point to display and shouldn't be shared (and treated like a click event), which is why we use a specific operationEventArgs
                UIOperationEventArgs e = new UIOperationEventArgs(eUIOperationType.ShowDetailsView);
                PerformOperationEvent(this, e);
            }
        }

        /// <summary>
        /// Passed to every N2TreeNodeItem. The operation type comes from the node rather than being
        /// fixed here.
        /// </summary>
        private void _PointHasChangedValue(ICommProN2Point point, eUIOperationType operation)
        {
            //If the point has changed value, then we need to execute a "select" event, because we need to updated the PointDetails UI with the newest point information and update the Isolation state.
            if (PerformOperationEvent != null)
            {
                // The single changed point is wrapped in a new list, so _SelPoints is neither used
                // nor changed by value updates.
                List<ICommProN2Point> l = new List<ICommProN2Point>();
                l.Add(point);

                    UIPointOperationEventArgs e = new UIPointOperationEventArgs(l, operation);
                PerformOperationEvent(this, e);
            }
        }
        #endregion
    }

    #endregion
}
