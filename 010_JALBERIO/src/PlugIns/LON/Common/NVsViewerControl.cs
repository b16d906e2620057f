/*
 * Shows the network variables and configuration properties of a LON profile in four panels (NVI,
 * NVO, NCI, CP), each pairing a tree of items with a two-column list of details for the selected
 * node, and lets the user edit writable values. Setting netProfile, a Show* flag or
 * ConsiderNCiAsCP rebuilds every tree through _networkProfileChanged, which routes each NV by
 * direction and configuration flag, nests fields and associated CPs under it, then lists the
 * profile's CPs with the NVs they affect. Selecting a node reads its value either directly or,
 * when an asynchronous provider is set, through a request whose ID is kept in
 * _pendingAsynchRequestID so that only the latest reply fills the list. Edit menus read the
 * current value, open a dialog chosen by type, write the result back and redisplay it, reporting
 * failures through the ErrorProvider event. Rebuilds and UI property setters assert they run on
 * the UI thread, while list updates may arrive from other threads and are marshalled to it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.FX.Profiles;
using JALBERIO.Network;
using JALBERIO.Network.LON;
using System.Diagnostics;
using JALBERIO.Common;

namespace JALBERIO.PlugIns.LON.Common
{


    /// <summary>
    /// Hosts the four category panels inside dock containers and keeps the per-panel trees and
    /// lists in step with the assigned profile and the current selection.
    /// </summary>
    public class NVsViewerControl : UserControl
    {
        /// <summary>
        /// Texts shown as tree placeholder nodes and as rows in the detail lists, where each row is
        /// a pair of Info and Value strings.
        /// </summary>
        const String STR_PROFILE_RESCAN_INPROGRESS = "Analyzing profile....";
        const String STR_NO_NVI_AVAILABLE = "No NVIs availables";
        const String STR_NO_NVO_AVAILABLE = "No NVOs availables";
        const String STR_NO_NCI_AVAILABLE = "No NCIs availables";
        const String STR_NO_CP_AVAILABLE = "No CP availables";
        const String STR_VALUE = "Value";
        const String STR_NO_VALUE_AVAILABLE = "No value available";
        const String STR_EDIT = "Edit...";
        const String STR_EDIT_NVI_VALUE = "Edit...";
        const String STR_EDIT_NCI_VALUE = "Edit...";
        const String STR_EDIT_CP_VALUE = "Edit...";
        const String STR_EDIT_CP_OF_NVO_VALUE = "Edit...";
        const String STR_ACQUIRING = "Acquiring";
        const String STR_ACQUIRING_DETAILS = "Waiting for reply...";

        /// <summary>
        /// Labels for the SelfDoc row that makeDetailsListViewContent appends to the details of an
        /// NV; the "Not available" text replaces a null or empty SelfDoc.
        /// </summary>
        const String STR_SELF_DOC = "SelfDoc";
        const String STR_ASSOCIATED_NV_LON_INDEX = "Associated nv index";
        const String STR_SELF_DOC_NOT_AVAILABLE = "Not available";

        /// <summary>
        /// Messages for error notifications and for the warnings _editValue shows when asked to
        /// edit structured or unknown types.
        /// </summary>
        const String STR_FAILED_TO_READ_VALUE = "Failed to read value";
        const String STR_FAILED_TO_WRITE_VALUE = "Failed to write value";
        const String STR_EDIT_STRUCT_ITEM = "To edit a structured item, edit the single fields";
        const String STR_EDIT_STRUCT_NOT_SUPPORTED = "Edit struct not supported";
        const String STR_EDIT_UNKNOWN_ITEM = "Cannot edit an item without catalog info";
        const String STR_EDIT_UNKNOWN_ITEM_NOT_SUPPORTED = "Can't edit an unknown type";


        /// <summary>
        /// Multicast delegate behind the ErrorProvider event; notifyError invokes it only when at
        /// least one handler is attached.
        /// </summary>
        private ErrorProvider _errorHandlers;
        public event ErrorProvider ErrorProvider
        {
            // Synchronized on an instance accessor locks on this, the same monitor taken by the
            // lock(this) blocks around the asynchronous request state, so subscribing waits while
            // a request is being submitted or checked.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                _errorHandlers += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                _errorHandlers -= value;
            }
        }



        /// <summary>
        /// When null, values are read synchronously on the UI thread at selection time; when set,
        /// reads go through asynchGetBaseItemValue with a completion callback. Only a setter
        /// exists, so the provider can be replaced but not read back.
        /// </summary>
        JALBERIO.Network.IAsynchValueProvider _asynchValueProvider = null;
        public JALBERIO.Network.IAsynchValueProvider asynchValueProvider
        {
            set
            {
                _asynchValueProvider = value;
            }
        }

        /// <summary>
        /// Designer-created controls: one panel per category holding a TreeView and a details
        /// ListView, plus the dock manager and its four dock sites.
        /// </summary>
        private DevComponents.DotNetBar.PanelEx nvoPanel;
        private DevComponents.DotNetBar.PanelEx nviPanel;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private TreeView nviTreeView;
        private ColumnHeader columnHeader3;
        private ColumnHeader columnHeader4;
        private ListView nviListView;
        private ColumnHeader columnHeader5;
        private ColumnHeader columnHeader6;
        private TreeView nvoTreeView;
        private ListView nvoListView;
        private ColumnHeader columnHeader7;
        private ColumnHeader columnHeader8;
        private DevComponents.DotNetBar.DotNetBarManager dotNetBarManager;
        private DevComponents.DotNetBar.DockSite barLeftDockSite;
        private DevComponents.DotNetBar.DockSite barRightDockSite;
        private DevComponents.DotNetBar.DockSite barTopDockSite;
        private DevComponents.DotNetBar.DockSite barBottomDockSite;
        private ListView nciListView;
        private ColumnHeader columnHeader9;
        private ColumnHeader columnHeader10;
        private ListView cpListView;
        private ColumnHeader columnHeader11;
        private ColumnHeader columnHeader12;
        private TreeView nciTreeView;
        private TreeView cpTreeView;
        private DevComponents.DotNetBar.PanelEx nciPanel;
        private DevComponents.DotNetBar.PanelEx cpPanel;
        /// <summary>
        /// Built-in icon strip loaded from the resources; the trees use it whenever no user image
        /// list is set.
        /// </summary>
        private ImageList _imageList;
        private System.ComponentModel.IContainer components = null;


        /// <summary>
        /// Which categories are built and shown; all start visible, with NCIs in their own panel
        /// rather than the CP panel.
        /// </summary>
        bool _bShowCPs = true;
        bool _bShowNVI = true;
        bool _bShowNVO = true;
        bool _bShowNCI = true;
        bool _bConsiderNCIAsCP = false;
        /// <summary>
        /// Control nesting in the trees: CPs listed under each NV, and NVs listed under each CP of
        /// the profile's CP list.
        /// </summary>
        bool bShowAssociatedCPs = true;
        bool bShowAffectedNVs = true;

        /// <summary>
        /// Layout inputs for rearrange: a gap in pixels and the percentage of the inner width given
        /// to the tree.
        /// </summary>
        int _margin = 5;
        int _TreePerc = 30;

        /// <summary>
        /// ID of the outstanding asynchronous read, or -1 when none is pending; it is read and
        /// written inside lock(this).
        /// </summary>
        long _pendingAsynchRequestID = -1;

        public NVsViewerControl()
        {
            // InitializeComponent must run first because every handler attached below refers to
            // controls it creates.
            InitializeComponent();


            // Panels are hooked into the dock containers as those are loaded, and each panel
            // re-lays out its tree and list whenever the panel itself is laid out.
            dotNetBarManager.ContainerLoadControl += new EventHandler(dotNetBarManager_ContainerLoadControl);
            nvoPanel.Layout += new LayoutEventHandler(nvoPanel_Layout);
            nviPanel.Layout += new LayoutEventHandler(nviPanel_Layout);
            nciPanel.Layout += new LayoutEventHandler(nciPanel_Layout);
            cpPanel.Layout += new LayoutEventHandler(cpPanel_Layout);

            nvoTreeView.AfterSelect += new TreeViewEventHandler(nvoTreeView_AfterSelect);
            nviTreeView.AfterSelect += new TreeViewEventHandler(nviTreeView_AfterSelect);
            nciTreeView.AfterSelect += new TreeViewEventHandler(nciTreeView_AfterSelect);
            cpTreeView.AfterSelect += new TreeViewEventHandler(cpTreeView_AfterSelect);
            // Every tree shares one expand and collapse handler, which suspends drawing around the
            // toggle.
            foreach (TreeView tree in new TreeView[] { nvoTreeView, nviTreeView, nciTreeView, cpTreeView })
            {
                tree.BeforeExpand += new TreeViewCancelEventHandler(treeView_BeforeToggle);
                tree.BeforeCollapse += new TreeViewCancelEventHandler(treeView_BeforeToggle);
            }

            // Context menus come last because they also hook MouseDown on the trees created above.
            _createContextMenus();



        }

        /// <summary>
        /// Designer code: creates the controls, gives each panel a tree and a list with Info and
        /// Value columns, and ties the dock manager to a layout definition and to the image list.
        /// Positions and sizes set here are replaced by rearrange on every panel layout.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(NVsViewerControl));
            this.nvoPanel = new DevComponents.DotNetBar.PanelEx();
            this.nvoTreeView = new TreeView();
            this._imageList = new ImageList(this.components);
            this.nvoListView = new ListView();
            this.columnHeader7 = new ColumnHeader();
            this.columnHeader8 = new ColumnHeader();
            this.nviPanel = new DevComponents.DotNetBar.PanelEx();
            this.nviTreeView = new TreeView();
            this.nviListView = new ListView();
            this.columnHeader5 = new ColumnHeader();
            this.columnHeader6 = new ColumnHeader();
            this.columnHeader1 = new ColumnHeader();
            this.columnHeader2 = new ColumnHeader();
            this.columnHeader3 = new ColumnHeader();
            this.columnHeader4 = new ColumnHeader();
            this.dotNetBarManager = new DevComponents.DotNetBar.DotNetBarManager(this.components);
            this.barBottomDockSite = new DevComponents.DotNetBar.DockSite();
            this.barLeftDockSite = new DevComponents.DotNetBar.DockSite();
            this.barRightDockSite = new DevComponents.DotNetBar.DockSite();
            this.barTopDockSite = new DevComponents.DotNetBar.DockSite();
            this.nciPanel = new DevComponents.DotNetBar.PanelEx();
            this.nciListView = new ListView();
            this.columnHeader9 = new ColumnHeader();
            this.columnHeader10 = new ColumnHeader();
            this.nciTreeView = new TreeView();
            this.cpPanel = new DevComponents.DotNetBar.PanelEx();
            this.cpListView = new ListView();
            this.columnHeader11 = new ColumnHeader();
            this.columnHeader12 = new ColumnHeader();
            this.cpTreeView = new TreeView();
            this.nvoPanel.SuspendLayout();
            this.nviPanel.SuspendLayout();
            this.nciPanel.SuspendLayout();
            this.cpPanel.SuspendLayout();
            this.SuspendLayout();
            //
            // nvoPanel
            //
            this.nvoPanel.Controls.Add(this.nvoTreeView);
            this.nvoPanel.Controls.Add(this.nvoListView);
            this.nvoPanel.DockPadding.All = 10;
            this.nvoPanel.Location = new System.Drawing.Point(224, 16);
            this.nvoPanel.Name = "nvoPanel";
            this.nvoPanel.Size = new System.Drawing.Size(184, 232);
            this.nvoPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.nvoPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.nvoPanel.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.nvoPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.nvoPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.nvoPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.nvoPanel.Style.GradientAngle = 90;
            this.nvoPanel.TabIndex = 6;
            this.nvoPanel.Text = "nvoPanel";
            //
            // nvoTreeView
            //
            this.nvoTreeView.ImageList = this._imageList;
            this.nvoTreeView.Location = new System.Drawing.Point(8, 8);
            this.nvoTreeView.Name = "nvoTreeView";
            this.nvoTreeView.Size = new System.Drawing.Size(152, 88);
            this.nvoTreeView.TabIndex = 8;
            //
            // _imageList
            //
            this._imageList.ImageSize = new System.Drawing.Size(16, 16);
            this._imageList.ImageStream = ((ImageListStreamer)(resources.GetObject("_imageList.ImageStream")));
            this._imageList.TransparentColor = System.Drawing.Color.Transparent;
            //
            // nvoListView
            //
            this.nvoListView.Columns.AddRange(new ColumnHeader[] {
            this.columnHeader7,
            this.columnHeader8});
            this.nvoListView.Location = new System.Drawing.Point(16, 136);
            this.nvoListView.Name = "nvoListView";
            this.nvoListView.Size = new System.Drawing.Size(144, 88);
            this.nvoListView.TabIndex = 8;
            this.nvoListView.View = View.Details;
            //
            // columnHeader7
            //
            this.columnHeader7.Text = "Info";
            this.columnHeader7.Width = 200;
            //
            // columnHeader8
            //
            this.columnHeader8.Text = "Value";
            this.columnHeader8.Width = 200;
            //
            // nviPanel
            //
            this.nviPanel.Controls.Add(this.nviTreeView);
            this.nviPanel.Controls.Add(this.nviListView);
            this.nviPanel.Location = new System.Drawing.Point(56, 8);
            this.nviPanel.Name = "nviPanel";
            this.nviPanel.Size = new System.Drawing.Size(144, 248);
            this.nviPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.nviPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.nviPanel.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.nviPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.nviPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.nviPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.nviPanel.Style.GradientAngle = 90;
            this.nviPanel.TabIndex = 7;
            this.nviPanel.Text = "nviPanel";
            //
            // nviTreeView
            //
            this.nviTreeView.ImageList = this._imageList;
            this.nviTreeView.Location = new System.Drawing.Point(8, 8);
            this.nviTreeView.Name = "nviTreeView";
            this.nviTreeView.Size = new System.Drawing.Size(120, 104);
            this.nviTreeView.TabIndex = 1;
            //
            // nviListView
            //
            this.nviListView.Columns.AddRange(new ColumnHeader[] {
            this.columnHeader5,
            this.columnHeader6});
            this.nviListView.Location = new System.Drawing.Point(8, 136);
            this.nviListView.Name = "nviListView";
            this.nviListView.Size = new System.Drawing.Size(128, 96);
            this.nviListView.TabIndex = 0;
            this.nviListView.View = View.Details;
            //
            // columnHeader5
            //
            this.columnHeader5.Text = "Info";
            this.columnHeader5.Width = 200;
            //
            // columnHeader6
            //
            this.columnHeader6.Text = "Value";
            this.columnHeader6.Width = 200;
            //
            // dotNetBarManager
            //
            this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
            this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC);
            this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA);
            this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV);
            this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX);
            this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ);
            this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Del);
            this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Ins);
            this.dotNetBarManager.BottomDockSite = this.barBottomDockSite;
            this.dotNetBarManager.DefinitionName = "NVsViewerControl.dotNetBarManager.xml";
            this.dotNetBarManager.Images = this._imageList;
            this.dotNetBarManager.LeftDockSite = this.barLeftDockSite;
            this.dotNetBarManager.ParentForm = null;
            this.dotNetBarManager.RightDockSite = this.barRightDockSite;
            this.dotNetBarManager.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
            this.dotNetBarManager.TopDockSite = this.barTopDockSite;
            //
            // barBottomDockSite
            //
            this.barBottomDockSite.AccessibleRole = AccessibleRole.Window;
            this.barBottomDockSite.BackgroundImageAlpha = ((byte)(255));
            this.barBottomDockSite.Dock = DockStyle.Bottom;
            this.barBottomDockSite.Location = new System.Drawing.Point(0, 512);
            this.barBottomDockSite.Name = "barBottomDockSite";
            this.barBottomDockSite.Size = new System.Drawing.Size(872, 0);
            this.barBottomDockSite.TabIndex = 11;
            this.barBottomDockSite.TabStop = false;
            //
            // barLeftDockSite
            //
            this.barLeftDockSite.AccessibleRole = AccessibleRole.Window;
            this.barLeftDockSite.BackgroundImageAlpha = ((byte)(255));
            this.barLeftDockSite.Dock = DockStyle.Left;
            this.barLeftDockSite.Location = new System.Drawing.Point(0, 302);
            this.barLeftDockSite.Name = "barLeftDockSite";
            this.barLeftDockSite.Size = new System.Drawing.Size(0, 210);
            this.barLeftDockSite.TabIndex = 8;
            this.barLeftDockSite.TabStop = false;
            //
            // barRightDockSite
            //
            this.barRightDockSite.AccessibleRole = AccessibleRole.Window;
            this.barRightDockSite.BackgroundImageAlpha = ((byte)(255));
            this.barRightDockSite.Dock = DockStyle.Right;
            this.barRightDockSite.Location = new System.Drawing.Point(872, 302);
            this.barRightDockSite.Name = "barRightDockSite";
            this.barRightDockSite.Size = new System.Drawing.Size(0, 210);
            this.barRightDockSite.TabIndex = 9;
            this.barRightDockSite.TabStop = false;
            //
            // barTopDockSite
            //
            this.barTopDockSite.AccessibleRole = AccessibleRole.Window;
            this.barTopDockSite.BackgroundImageAlpha = ((byte)(255));
            this.barTopDockSite.Dock = DockStyle.Top;
            this.barTopDockSite.Location = new System.Drawing.Point(0, 0);
            this.barTopDockSite.Name = "barTopDockSite";
            this.barTopDockSite.Size = new System.Drawing.Size(872, 302);
            this.barTopDockSite.TabIndex = 10;
            this.barTopDockSite.TabStop = false;
            //
            // nciPanel
            //
            this.nciPanel.Controls.Add(this.nciListView);
            this.nciPanel.Controls.Add(this.nciTreeView);
            this.nciPanel.Location = new System.Drawing.Point(424, 16);
            this.nciPanel.Name = "nciPanel";
            this.nciPanel.Size = new System.Drawing.Size(200, 224);
            this.nciPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.nciPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.nciPanel.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.nciPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.nciPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.nciPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.nciPanel.Style.GradientAngle = 90;
            this.nciPanel.TabIndex = 12;
            this.nciPanel.Text = "panelEx1";
            //
            // nciListView
            //
            this.nciListView.Columns.AddRange(new ColumnHeader[] {
            this.columnHeader9,
            this.columnHeader10});
            this.nciListView.Location = new System.Drawing.Point(40, 128);
            this.nciListView.Name = "nciListView";
            this.nciListView.Size = new System.Drawing.Size(144, 88);
            this.nciListView.TabIndex = 8;
            this.nciListView.View = View.Details;
            //
            // columnHeader9
            //
            this.columnHeader9.Text = "Info";
            this.columnHeader9.Width = 200;
            //
            // columnHeader10
            //
            this.columnHeader10.Text = "Value";
            this.columnHeader10.Width = 200;
            //
            // nciTreeView
            //
            this.nciTreeView.ImageList = this._imageList;
            this.nciTreeView.Location = new System.Drawing.Point(24, 8);
            this.nciTreeView.Name = "nciTreeView";
            this.nciTreeView.Size = new System.Drawing.Size(152, 88);
            this.nciTreeView.TabIndex = 8;
            //
            // cpPanel
            //
            this.cpPanel.Controls.Add(this.cpListView);
            this.cpPanel.Controls.Add(this.cpTreeView);
            this.cpPanel.Location = new System.Drawing.Point(648, 16);
            this.cpPanel.Name = "cpPanel";
            this.cpPanel.Size = new System.Drawing.Size(200, 224);
            this.cpPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.cpPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.cpPanel.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.cpPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.cpPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.cpPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.cpPanel.Style.GradientAngle = 90;
            this.cpPanel.TabIndex = 13;
            this.cpPanel.Text = "panelEx2";
            //
            // cpListView
            //
            this.cpListView.Columns.AddRange(new ColumnHeader[] {
            this.columnHeader11,
            this.columnHeader12});
            this.cpListView.Location = new System.Drawing.Point(40, 128);
            this.cpListView.Name = "cpListView";
            this.cpListView.Size = new System.Drawing.Size(144, 88);
            this.cpListView.TabIndex = 8;
            this.cpListView.View = View.Details;
            //
            // columnHeader11
            //
            this.columnHeader11.Text = "Info";
            this.columnHeader11.Width = 200;
            //
            // columnHeader12
            //
            this.columnHeader12.Text = "Value";
            this.columnHeader12.Width = 200;
            //
            // cpTreeView
            //
            this.cpTreeView.ImageList = this._imageList;
            this.cpTreeView.Location = new System.Drawing.Point(24, 8);
            this.cpTreeView.Name = "cpTreeView";
            this.cpTreeView.Size = new System.Drawing.Size(152, 88);
            this.cpTreeView.TabIndex = 8;
            //
            // NVsViewerControl
            //
            this.Controls.Add(this.cpPanel);
            this.Controls.Add(this.nciPanel);
            this.Controls.Add(this.nviPanel);
            this.Controls.Add(this.nvoPanel);
            this.Controls.Add(this.barLeftDockSite);
            this.Controls.Add(this.barRightDockSite);
            this.Controls.Add(this.barTopDockSite);
            this.Controls.Add(this.barBottomDockSite);
            this.Name = "NVsViewerControl";
            this.Size = new System.Drawing.Size(872, 512);
            this.nvoPanel.ResumeLayout(false);
            this.nviPanel.ResumeLayout(false);
            this.nciPanel.ResumeLayout(false);
            this.cpPanel.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Builds one Edit menu per tree; the NVI, NCI and CP menus are shared by their tree and
        /// list, while the NVO menu is attached to the tree only. Each tree also selects the node
        /// under a right click, so the menu acts on the clicked node.
        /// </summary>
        void _createContextMenus()
        {


            ContextMenu contextMenu;
            MenuItem mItem;

            contextMenu = new ContextMenu();
            // The NVI and NCI menus have no Popup handler, so their Edit entry stays enabled and
            // the edit handlers decide what happens.
            mItem = new MenuItem(STR_EDIT, new EventHandler(_onEditValueNVI));
            contextMenu.MenuItems.Add(mItem);
            nviTreeView.MouseDown += new MouseEventHandler(treeView_MouseDown);
            nviTreeView.ContextMenu = contextMenu;
            nviListView.ContextMenu = contextMenu;

            contextMenu = new ContextMenu();
            mItem = new MenuItem(STR_EDIT, new EventHandler(_onEditValueNCI));
            contextMenu.MenuItems.Add(mItem);
            nciTreeView.MouseDown += new MouseEventHandler(treeView_MouseDown);
            nciTreeView.ContextMenu = contextMenu;
            nciListView.ContextMenu = contextMenu;


            //
            // Per le CP, bisogna rallentare un po' il refresh: nel context menu, ad ogni apertura del menu contestuale
            // valuta se l'elemento selezionato è una CP
            contextMenu = new ContextMenu();
            // The Popup handler enables the entry only when isEditableNode accepts the selected
            // node, checked each time the menu opens.
            mItem = new MenuItem(STR_EDIT, new EventHandler(_onEditValueCP));
            contextMenu.MenuItems.Add(mItem);
            contextMenu.Popup += new EventHandler(menu_editValueCPTab);
            cpTreeView.MouseDown += new MouseEventHandler(treeView_MouseDown);
            cpTreeView.ContextMenu = contextMenu;
            cpListView.ContextMenu = contextMenu;

            
            // In the NVO tree only CPs attached to an NVO and their fields pass isEditableNode,
            // because NVO nodes themselves are neither ILonCP nor ILonNVI; the Popup handler
            // disables Edit for everything else.
            contextMenu = new ContextMenu();
            mItem = new MenuItem(STR_EDIT, new EventHandler(_onEditValueCPofNVo));
            contextMenu.MenuItems.Add(mItem);
            contextMenu.Popup += new EventHandler(menu_editValueNVOTab);
            nvoTreeView.MouseDown += new MouseEventHandler(treeView_MouseDown);
            nvoTreeView.ContextMenu = contextMenu;
        }

        /// <summary>
        /// components owns the image list and the dock manager, both created with it as their
        /// container, so disposing it releases them.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Attaches each category panel to the dock container whose name matches and applies the
        /// current Show flag; the Show* setters look up the same names dcNVI, dcNVO, dcNCI and
        /// dcCP. Containers with other names are left untouched.
        /// </summary>
        private void dotNetBarManager_ContainerLoadControl(object sender, EventArgs e)
        {
            if (sender is DevComponents.DotNetBar.DockContainerItem)
            {
                DevComponents.DotNetBar.DockContainerItem dItem = (DevComponents.DotNetBar.DockContainerItem)sender;
                switch (dItem.Name)
                {
                    case "dcNVI":
                        dItem.Control = nviPanel;
                        dItem.Visible = _bShowNVI;
                        break;
                    case "dcNVO":
                        dItem.Control = nvoPanel;
                        dItem.Visible = _bShowNVO;
                        break;
                    case "dcNCI":
                        dItem.Control = nciPanel;
                        dItem.Visible = _bShowNCI;
                        break;
                    case "dcCP":
                        dItem.Control = cpPanel;
                        dItem.Visible = _bShowCPs;
                        break;
                }
            }
        }

        /// <summary>
        /// Direction true sends the NV to an input-side tree: configuration NVs to the CP tree when
        /// ConsiderNCiAsCP is on, otherwise to the NCI tree, and the rest to the NVI tree.
        /// Direction false goes to the NVO tree. Null means the target panel is hidden and the NV
        /// is skipped.
        /// </summary>
        private TreeView _selectTreeViewForNV(ILonNV nv)
        {
            TreeView selectedTreeView = null;
            if (nv.Direction)
            {
                if (nv.IsConfiguration)
                {
                    if (_bConsiderNCIAsCP)
                    {
                        if (_bShowCPs) selectedTreeView = cpTreeView;
                    }
                    else
                    {
                        if (_bShowNCI) selectedTreeView = nciTreeView;
                    }
                }
                else
                {
                    if (_bShowNVI) selectedTreeView = nviTreeView;
                }
            }
            else
            {
                if (_bShowNVO) { selectedTreeView = nvoTreeView; }
            }
            return selectedTreeView;
        }
        
        /// <summary>
        /// Assigning a different instance (compared by reference) rebuilds all trees, while
        /// assigning the same one does nothing, so RefreshNetProfile is needed after the profile's
        /// contents change. Null clears the trees and leaves only the "No ... available" nodes.
        /// </summary>
        private ILonProfile _netProfile = null;
        public ILonProfile netProfile
        {
            get
            {
                return _netProfile;
            }
            set
            {
                if (_netProfile != value)
                {
                    _netProfile = value;
                    _networkProfileChanged();
                }
            }
        }

        /// <summary>
        /// Rebuilds unconditionally, for a profile whose contents changed in place.
        /// </summary>
        public void RefreshNetProfile()
        {
            _networkProfileChanged();
        }

        /// <summary>
        /// Null restores the built-in list and drops the icon map set through SetIconIndex, so
        /// icons fall back to the enum values; a non-null list replaces the tree images but keeps
        /// any existing map. Setting it does not rebuild the trees, so existing nodes keep their
        /// numeric indexes until the next rebuild.
        /// </summary>
        public ImageList imageList
        {
            get
            {
                return _userImageList;
            }
            set
            {
                Debug.Assert(this.InvokeRequired == false, "NVsViewerControl.imageList set called from wrong thread");
                if (value == null)
                {
                    nviTreeView.ImageList = _imageList;
                    nvoTreeView.ImageList = _imageList;
                    nciTreeView.ImageList = _imageList;
                    cpTreeView.ImageList = _imageList;
                    _iconsIndex = null;
                    _userImageList = null;
                }
                else
                {
                    _userImageList = value;
                    nviTreeView.ImageList = _userImageList;
                    nvoTreeView.ImageList = _userImageList;
                    nciTreeView.ImageList = _userImageList;
                    cpTreeView.ImageList = _userImageList;
                }
            }
        }


        /// <summary>
        /// Read by rearrange on the next panel layout; changing it does not trigger a layout by
        /// itself.
        /// </summary>
        public int Margin
        {
            get
            {
                return _margin;
            }
            set
            {
                _margin = value;
            }
        }

        /// <summary>
        /// Percentage of the inner panel width given to the tree; the list gets the remaining 100 −
        /// TreePerc percent. Like Margin it applies only on the next layout.
        /// </summary>
        public int TreePerc
        {
            get
            {
                return _TreePerc;
            }
            set
            {
                _TreePerc = value;
            }
        }

                /// <summary>
        /// If 'bConsiderAsCP' is true than NCi will be displayed in the CP panel, otherwise in the NCI Panel.
        /// </summary>
        public bool ConsiderNCiAsCP
        {
            get
            {
                return _bConsiderNCIAsCP;
            }
            // A change rebuilds the trees because NCIs move between the NCI and CP trees; the
            // visibility of the dock containers is left as it is.
            set
            {
                if (_bConsiderNCIAsCP != value)
                {
                    _bConsiderNCIAsCP = value;
                    _networkProfileChanged();
                }
            }
        }

        /// <summary>
        /// Each Show* setter, on a real change, toggles the matching dock container if the loaded
        /// layout has it and rebuilds, so nodes of hidden categories are no longer built. Hiding
        /// CPs also drops NCIs routed to the CP tree and the profile's CP list.
        /// </summary>
        public bool ShowCPs
        {
            get
            {
                return _bShowCPs;
            }
            set
            {
                if (_bShowCPs != value)
                {
                    Debug.Assert(this.InvokeRequired == false, "NVsViewerControl.ShowCPs set called from wrong thread");
                    _bShowCPs = value;
                    DevComponents.DotNetBar.DockContainerItem cItem = dotNetBarManager.GetItem("dcCP", true) as DevComponents.DotNetBar.DockContainerItem;
                    if (cItem != null) cItem.Visible = _bShowCPs;
                    _networkProfileChanged();
                }
            }
        }

        public bool ShowNVI
        {
            get
            {
                return _bShowNVI;
            }
            set
            {
                    if (_bShowNVI != value)
                {
                    Debug.Assert(this.InvokeRequired == false, "NVsViewerControl.ShowNVI set called from wrong thread");
                    _bShowNVI = value;
                     DevComponents.DotNetBar.DockContainerItem cItem = dotNetBarManager.GetItem("dcNVI", true) as DevComponents.DotNetBar.DockContainerItem;
                     if(cItem!=null) cItem.Visible = _bShowNVI;
                     _networkProfileChanged();
               }
            }
        }

        public bool ShowNVO
        {
            get
            {
                return _bShowNVO;
            }
            set
            {
                if (_bShowNVO != value)
                {
                    _bShowNVO = value;
                    Debug.Assert(this.InvokeRequired == false, "NVsViewerControl.ShowNVO set called from wrong thread");
                    DevComponents.DotNetBar.DockContainerItem cItem = dotNetBarManager.GetItem("dcNVO", true) as DevComponents.DotNetBar.DockContainerItem;
                    if (cItem != null) cItem.Visible = _bShowNVO;
                    _networkProfileChanged();
                }
            }
        }

        /// <summary>
        /// While ConsiderNCiAsCP is on, NCIs are routed by ShowCPs, so this flag then only affects
        /// the NCI panel's container and its empty message.
        /// </summary>
        public bool ShowNCI
        {
            get
            {
                return _bShowNCI;
            }
            set
            {
                if (_bShowNCI != value)
                {
                    _bShowNCI = value;
                    Debug.Assert(this.InvokeRequired == false, "NVsViewerControl.ShowNCI set called from wrong thread");
                    DevComponents.DotNetBar.DockContainerItem cItem = dotNetBarManager.GetItem("dcNCI", true) as DevComponents.DotNetBar.DockContainerItem;
                    if (cItem != null) cItem.Visible = _bShowNCI;
                    _networkProfileChanged();
                }
            }
        }

        /// <summary>
        /// Logical icon slots; each value is also its default index into the image list, and
        /// CONTROL_ICONS_COUNT (22) sizes the remapping table.
        /// </summary>
        public enum IconName : int
        {
      
            NVI_ICON=0,
            NVO_ICON,
            NCI_ICON,
            CP_ICON,
            NVI_STRUCT_ICON,
            NVO_STRUCT_ICON,
            NCI_STRUCT_ICON,
            CP_STRUCT_ICON,
            NVI_STRUCT_FIELD_ICON,
            NVO_STRUCT_FIELD_ICON,
            NCI_STRUCT_FIELD_ICON,
            CP_STRUCT_FIELD_ICON,
            NVI_ERROR_ICON,
            NVO_ERROR_ICON,
            NCI_ERROR_ICON,
            CP_ERROR_ICON,
            SCAN_IN_PROGRESS,
            GENERIC_ERROR,
            NVI_FOLDER,
            NVO_FOLDER,
            NCI_FOLDER,
            CP_FOLDER,
            
            CONTROL_ICONS_COUNT
        };

        private ImageList _userImageList = null;
        /// <summary>
        /// Null means the identity mapping; once SetIconIndex has been called it holds one
        /// image-list index per IconName.
        /// </summary>
        private int[] _iconsIndex = null;
        /// <summary>
        /// On the first call the table is filled with identity values so unmapped icons keep their
        /// defaults, then one slot is overridden. Example: SetIconIndex(CP_ICON, 7) on a fresh
        /// control makes slot 3 return 7 while slot 0 still returns 0. Nodes pick up the change on
        /// the next rebuild.
        /// </summary>
        public void SetIconIndex(IconName iconName,int imageListIndex)
        {
            if (_iconsIndex == null)
            {
                _iconsIndex = new int[(int)IconName.CONTROL_ICONS_COUNT];
                for (int i = 0; i < _iconsIndex.Length; i++) _iconsIndex[i] = i;
            }
            _iconsIndex[(int)iconName] = imageListIndex;
        }
       /// <summary>
       /// Runs synchronously on the UI thread: clears every tree and list, shows the rescan
       /// placeholder in each tree, builds nodes from the profile, removes the placeholders and
       /// then adds a "No ... available" node to any tree left empty.
       /// </summary>
       private void _networkProfileChanged()
        {
           Debug.Assert(this.InvokeRequired == false,"NVsViewerControl._networkProfileChanged called from wrong thread");
           this.Cursor = Cursors.WaitCursor;

            // clear all treeView
            nvoTreeView.Nodes.Clear();
            nviTreeView.Nodes.Clear();
            nciTreeView.Nodes.Clear();
            cpTreeView.Nodes.Clear();

            // clear all listView
            nvoListView.Items.Clear();
            nviListView.Items.Clear();
            nciListView.Items.Clear();
            cpListView.Items.Clear();

            // add a node in notification to say profile rescan in progress
                TreeNode n1 = new TreeNode(STR_PROFILE_RESCAN_INPROGRESS);
                n1.ImageIndex = _getIconIndex(IconName.SCAN_IN_PROGRESS);
                // Clones are needed because a TreeNode can belong to only one tree at a time; all
                // four are kept so they can be removed by reference after the build.
                TreeNode n1_1 = (TreeNode)n1.Clone();
                TreeNode n1_2 = (TreeNode)n1.Clone();
                TreeNode n1_3 = (TreeNode)n1.Clone();

                nviTreeView.Nodes.Add(n1);
                nvoTreeView.Nodes.Add(n1_1);
                nciTreeView.Nodes.Add(n1_2);
                cpTreeView.Nodes.Add(n1_3);
                // Refresh repaints now so the placeholder is visible during the build, which
                // blocks the message loop until it finishes.
                nviTreeView.Refresh();
                nvoTreeView.Refresh();
                nciTreeView.Refresh();
                cpTreeView.Refresh();

            if (_netProfile != null)
            {
                // Skips the NV scan when no panel that can receive NVs is shown; the CP panel
                // needs it only when NCIs are routed there.
                if (_bShowNCI || _bShowNVI || _bShowNVO || (_bShowCPs && _bConsiderNCIAsCP)) // there is the need to analyze NVs?
                {
                    foreach (ILonNV nv in _netProfile.NVs)
                    {
                        TreeView tv = _selectTreeViewForNV(nv);
                        if (tv!=null) // None has selected this nv for beeing displayed (excluded)
                        {
                        TreeNode nvRoot = new TreeNode();
                        try
                        {
                            nvRoot.Tag = nv;
                            nvRoot.Text = nv.Name;
                            // The error icon is set first so an NV whose type lookup throws keeps
                            // it; the assignments below replace it once the type resolves.
                            nvRoot.ImageIndex = _getIconIndexForNV(nv, NVCategory.NV_ERROR);
                            // Only NVs with a positive TypeIndex get a type icon, fields and
                            // associated CPs; the rest keep the error icon and no children, though
                            // their Tag is still set.
                            if (nv.TypeIndex > 0)
                            {
                                switch (nv.VarType.category)
                                {
                                    case TypeCategory.STRUCT:
                                        nvRoot.ImageIndex = _getIconIndexForNV(nv, NVCategory.NV_STRUCT);
                                        // NV struct fields are listed one level deep here, unlike
                                        // CP fields, which _addFieldsRecursive expands to any
                                        // depth; a failing field stays in the tree with a "Field
                                        // KO" prefix and the field error icon.
                                        IFieldItems fields = nv.Fields;
                                        for (int k = 0; k < fields.Count; k++)
                                        {
                                            TreeNode nvField = new TreeNode();
                                            nvField.ImageIndex = 1;
                                            nvField.ImageIndex = _getIconIndexForNV(nv, NVCategory.NV_STRUCT_FIELD);
                                            try
                                            {
                                                IFieldItem field = fields[k];
                                                nvField.Text = field.Name;
                                                nvField.Tag = field;
                                            }
                                            catch (Exception)
                                            {
                                                nvField.Text = "Field KO " + nvField.Text;
                                                nvField.ImageIndex = _getIconIndexForNV(nv,NVCategory.NV_STRUCT_FIELD_ERROR);
                                            }
                                            finally
                                            {
                                                nvField.SelectedImageIndex = nvField.ImageIndex;
                                                nvRoot.Nodes.Add(nvField);
                                            }
                                        }
                                        break;
                                    default:
                                        nvRoot.ImageIndex = _getIconIndexForNV(nv, NVCategory.NV_SIMPLE);
                                        break;
                                }
                                // lastLevel true stops these CPs from listing their own NVs, so an
                                // NV → CP → NV chain is never built.
                                if(bShowAssociatedCPs) addCPsCollection(null, nvRoot, nv.CPs, true);
                            }
                        }
                        catch (Exception)
                        {
                            // Any failure while building this NV prefixes its text with "Error ",
                            // keeps whatever children were added so far, and the finally block
                            // still adds the node to its tree.
                            nvRoot.Text = "Error " + nvRoot.Text;
                        }
                        finally
                        {
                            nvRoot.SelectedImageIndex = nvRoot.ImageIndex;
                            tv.Nodes.Add(nvRoot);
                        }
                    }
                    }
                }
                // Profile CPs go to the CP tree as top-level nodes with lastLevel false, so each
                // one lists the NVs it affects.
                if (_bShowCPs)
                {
                    addCPsCollection(cpTreeView, null, _netProfile.CPs, false);
                }


            }
    

            // remove the "Profile rescan in progress notification nodes"
            nviTreeView.Nodes.Remove(n1);
            // Placeholders are removed by reference, so the nodes built above stay in place.
            nvoTreeView.Nodes.Remove(n1_1);
            nciTreeView.Nodes.Remove(n1_2);
            cpTreeView.Nodes.Remove(n1_3);

            // Runs after the placeholders are gone, so a tree with no real nodes shows the empty
            // message.
            _addNoEntryMessage();
            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Adds one node per CP under rootNode, or to targetTreeView when rootNode is null. Tag
        /// stays null unless the type block completes, so selecting an unresolved CP clears the
        /// list; lastLevel true suppresses the NV children.
        /// </summary>
        private void addCPsCollection(TreeView targetTreeView, TreeNode rootNode, ILonCPs cps, bool lastLevel)
        {
            foreach (ILonCP cp in cps)
            {
                TreeNode cpRoot = new TreeNode("noname");
                cpRoot.ImageIndex = _getIconIndex(IconName.CP_ERROR_ICON);
                try
                {
                    cpRoot.Tag = null;
                    cpRoot.Text = cp.Name;
                    // Type-dependent parts, including the Tag, are filled only for a non-negative
                    // TypeIndex; otherwise the node keeps the CP error icon.
                    if (cp.TypeIndex >= 0)
                    {
                        switch (cp.VarType.category)
                        {
                            case TypeCategory.STRUCT:
                                IFieldItems fields = cp.Fields;
                                cpRoot.ImageIndex = _getIconIndex(IconName.CP_STRUCT_ICON);
                                _addFieldsRecursive(cpRoot, fields, IconName.CP_STRUCT_FIELD_ICON);
                                cpRoot.Tag = cp;
                                break;
                            default:
                                cpRoot.ImageIndex = _getIconIndex(IconName.CP_ICON);
                                cpRoot.Tag = cp;
                                break;
                        }
                    }

                    // Affected NVs are added after the type block, so they appear even for CPs
                    // without a resolved type, but not when VarType or Fields threw before this
                    // point.
                    if(bShowAffectedNVs && !lastLevel) addNVsCollection(null, cpRoot, cp.NVs);
                }
                catch (Exception)
                {
                    cpRoot.Text = "Error" + cpRoot.Text;
                }
                finally
                {
                    cpRoot.SelectedImageIndex = cpRoot.ImageIndex;
                    if(rootNode==null) targetTreeView.Nodes.Add(cpRoot); else rootNode.Nodes.Add(cpRoot);
                }
            }
        }
        /// <summary>
        /// Builds one node per NV under rootNode, or in targetTreeView when rootNode is null,
        /// choosing NVI or NVO icons from Direction only, so configuration NVs get NVI icons here.
        /// These nodes get no CP children, which ends the nesting.
        /// </summary>
        private void addNVsCollection(TreeView targetTreeView, TreeNode rootNode, ILonNVs nvs)
        {
            foreach (ILonNV nv in nvs)
            {
                TreeNode nvRoot = new TreeNode("noname");
                nvRoot.ImageIndex = _getIconIndex(IconName.NVI_ERROR_ICON);
                try
                {
                    nvRoot.Tag = null;
                    nvRoot.Text = nv.Name;
                    if (nv.TypeIndex >= 0)
                    {
                        switch (nv.VarType.category)
                        {
                            case TypeCategory.STRUCT:
                                IFieldItems fields = nv.Fields;
                                nvRoot.ImageIndex = _getIconIndex(nv.Direction ? IconName.NVI_STRUCT_ICON : IconName.NVO_STRUCT_ICON);
                                _addFieldsRecursive(nvRoot, fields, nv.Direction ? IconName.NVI_STRUCT_FIELD_ICON : IconName.NVO_STRUCT_FIELD_ICON);
                                nvRoot.Tag = nv;
                                break;
                            default:
                                nvRoot.ImageIndex = _getIconIndex(nv.Direction ? IconName.NVI_ICON : IconName.NVO_ICON);
                                nvRoot.Tag = nv;
                                break;
                        }
                    }
                }
                catch (Exception)
                {
                    nvRoot.Text = "Error" + nvRoot.Text;
                }
                finally
                {
                    nvRoot.SelectedImageIndex = nvRoot.ImageIndex;
                    if (rootNode == null) targetTreeView.Nodes.Add(nvRoot); else rootNode.Nodes.Add(nvRoot);
                }
            }
        }

        /// <summary>
        /// Adds a node per field and recurses while a field reports non-null sub-fields, so nesting
        /// depth follows the type. Every field uses the same iconName; a field that throws gets the
        /// CP error icon and a "Field KO " prefix on whatever text it had, and is still added.
        /// </summary>
        private void _addFieldsRecursive(TreeNode parent, IFieldItems fields,IconName iconName)
        {
            for (int l = 0; l < fields.Count; l++)
            {
                TreeNode field = new TreeNode();
                try
                {
                    IFieldItem cpField = fields[l];
                    field.Text = cpField.Name;
                    field.Tag = cpField;
                    field.ImageIndex = _getIconIndex(iconName);
                    IFieldItems subFields = cpField.Fields;
                    if (subFields != null)
                        _addFieldsRecursive(field, subFields,iconName);
                }
                catch (Exception)
                {
                    field.ImageIndex = _getIconIndex(IconName.CP_ERROR_ICON);
                    field.Text = "Field KO " + field.Text;
                }
                finally
                {
                    field.SelectedImageIndex = field.ImageIndex;
                    parent.Nodes.Add(field);
                }
            }
        }
        /// <summary>
        /// Message nodes carry no Tag, so selecting one clears the list.
        /// </summary>
        private void _addNoEntryMessage()
        {
            TreeNode tNode;
            if(nviTreeView.Nodes.Count==0)
            {
                tNode = new TreeNode(STR_NO_NVI_AVAILABLE);
                nviTreeView.Nodes.Add(tNode);
            }
            if(nvoTreeView.Nodes.Count==0)
            {
                tNode = new TreeNode(STR_NO_NVO_AVAILABLE);
                nvoTreeView.Nodes.Add(tNode);

            }
            if(nciTreeView.Nodes.Count==0)
            {
                tNode = new TreeNode(STR_NO_NCI_AVAILABLE);
                nciTreeView.Nodes.Add(tNode);

            }
            if (cpTreeView.Nodes.Count == 0)
            {
                tNode = new TreeNode(STR_NO_CP_AVAILABLE);
                cpTreeView.Nodes.Add(tNode);

            }

        }

        #region contol layout update

        /// <summary>
        /// Splits the panel's inner area: the tree on the left takes TreePerc percent of the width
        /// plus one margin, the list the rest. Example with a 200×224 panel, margin 5 and TreePerc
        /// 30: height 214, width 180, tree at (5,5) sized 59×214, list at (69,5) sized 126×214,
        /// leaving 5 pixels between them and at the right edge.
        /// </summary>
        private void rearrange(DevComponents.DotNetBar.PanelEx panel, TreeView tree,ListView list)
        {

            int height = panel.Size.Height - 2 * _margin;
            int width  = panel.Size.Width - 4 *_margin;
            tree.Location = new System.Drawing.Point(_margin,_margin);
            tree.Size = new  System.Drawing.Size(_margin + (width * _TreePerc / 100), height);
            list.Location = new System.Drawing.Point((3 * _margin) + ((width * _TreePerc / 100)), _margin);
            list.Size = new System.Drawing.Size(width*(100-_TreePerc)/100, height);
        }
        private void nviPanel_Layout(object sender, LayoutEventArgs e)
        {
            // The NVI panel is rearranged even while hidden; the other three only when visible.
            rearrange(nviPanel, nviTreeView, nviListView);
        }
        private void nvoPanel_Layout(object sender, LayoutEventArgs e)
        {
            if(nvoPanel.Visible) rearrange(nvoPanel, nvoTreeView, nvoListView);
        }
        private void nciPanel_Layout(object sender, LayoutEventArgs e)
        {
            if(nciPanel.Visible) rearrange(nciPanel, nciTreeView, nciListView);
        }
        private void cpPanel_Layout(object sender, LayoutEventArgs e)
        {
            if(cpPanel.Visible) rearrange(cpPanel, cpTreeView, cpListView);
        }


        #endregion
        #region tree view update
        /// <summary>
        /// Placeholder, message and unresolved nodes have no Tag and just clear the list. A
        /// top-level node is expected to be an NVO and is read only with a positive TypeIndex;
        /// child nodes such as fields and associated CPs are always read.
        /// </summary>
        private void nvoTreeView_AfterSelect(object sender, TreeViewEventArgs e)
        {
            TreeView tv = sender as TreeView;
            TreeNode tNode = tv.SelectedNode;

            // Check null reference (causes a crush of the app)
            if (tNode.Tag == null)
            {
                nvoListView.Items.Clear();
                return;
            }



            if (tNode.Parent == null)
            {
                ILonNVO nvo = tNode.Tag as ILonNVO;
                Debug.Assert(nvo != null, "Programmatic error I was expecting a ILonNVO");
                // A root whose TypeIndex is 0 or less has no resolved type, so instead of being
                // read the list shows a single "No value available" row.
                if (nvo != null && nvo.TypeIndex> 0)
                    _onRetrievingItemValue(nvoListView,tNode);
                else
                    _safeUpdateListView(nvoListView, new String[1,2]{{STR_VALUE,STR_NO_VALUE_AVAILABLE}});
            }
            else
            {
                _onRetrievingItemValue(nvoListView,tNode);
            }

        }

        /// <summary>
        /// Handler for treeView's mouse down. The method select the tree node that is changed by right clicking on it.
        /// See http://support.microsoft.com/default.aspx?scid=kb;en-us;311787 for further details
        /// </summary>
        private void treeView_MouseDown(object sender, MouseEventArgs e)
        {
            // A right click does not change the TreeView selection by itself, so without this the
            // menu would act on the previously selected node.
            if (e.Button == MouseButtons.Right)
            {
                TreeView tree = sender as TreeView;
                TreeNode node = tree.GetNodeAt(e.X, e.Y);
                if (node != null) tree.SelectedNode = node;
            }
        }
        /// <summary>
        /// A node about to open or close: Mono scrolls the rows below it and waits for the X server's answer on the connection
        /// that the loader's window thread reads too, which took it now and then (both windows hung). The tree's drawing is
        /// held until the click or key that opens or closes the node is handled (Mono scrolls after AfterExpand and
        /// AfterCollapse), then the tree is laid out and drawn again in place.
        /// </summary>
        private void treeView_BeforeToggle(object sender, TreeViewCancelEventArgs e)
        {
            TreeView tree = (TreeView)sender;
            tree.BeginUpdate();
            // BeginInvoke queues EndUpdate behind the current message, so each BeginUpdate here is
            // paired with exactly one EndUpdate once the toggle has been processed.
            tree.BeginInvoke(new MethodInvoker(tree.EndUpdate));
        }
        /// <summary>
        /// Same flow as the NVO handler, for input NVs and their children.
        /// </summary>
        private void nviTreeView_AfterSelect(object sender, TreeViewEventArgs e)
        {
            TreeView tv = sender as TreeView;
            TreeNode tNode = tv.SelectedNode;
            // Check null reference (causes a crush of the app)
            if (tNode.Tag == null)
            {
                nviListView.Items.Clear();
                return;
            }

            if (tNode.Parent == null)
            {
                ILonNVI nvi = tNode.Tag as ILonNVI;
                Debug.Assert(nvi != null,"Programmatic error I was expecting a ILonNVI");
                if (nvi != null && nvi.TypeIndex > 0)
                    _onRetrievingItemValue(nviListView, tNode);
                else
                    _safeUpdateListView(nviListView, new String[1, 2] { { STR_VALUE, STR_NO_VALUE_AVAILABLE } });
            }
            else
            {
                _onRetrievingItemValue(nviListView,tNode);
            }

        }

        /// <summary>
        /// Top-level NCIs are checked as ILonNV, not a narrower interface; child nodes are read
        /// like top-level ones after the assertion.
        /// </summary>
        private void nciTreeView_AfterSelect(object sender, TreeViewEventArgs e)
        {

            TreeView tv = sender as TreeView;
            TreeNode tNode = tv.SelectedNode;

            // Check null reference (causes a crush of the app)
            if (tNode.Tag == null)
            {
                nciListView.Items.Clear();
                return;
            }

            if (tNode.Parent == null)
            {
                ILonNV nci = tNode.Tag as ILonNV;
                Debug.Assert(nci != null,"Programmatic error I was expecting a ILonNV");
                if (nci != null && nci.TypeIndex > 0)
                    _onRetrievingItemValue(nciListView, tNode);                    
                else
                    _safeUpdateListView(nciListView, 
                        new String[1, 2] { { STR_VALUE, STR_NO_VALUE_AVAILABLE } });
            }
            else
            {
                Debug.Assert(tNode.Tag as IFieldItem != null, "Programmatic error we expect an IFieldItem");
                _onRetrievingItemValue(nciListView, tNode);
            }
        }
        /// <summary>
        /// The CP tree holds ILonCP roots and, when ConsiderNCiAsCP is on, NCI roots too. A root
        /// that is not a CP with positive TypeIndex is read only when it is an input NV under that
        /// setting; with the setting off, that branch leaves the list's previous content.
        /// </summary>
        private void cpTreeView_AfterSelect(object sender, TreeViewEventArgs e)
        {
            TreeView tv = sender as TreeView;
            TreeNode tNode = tv.SelectedNode;

            // Check null reference (causes a crush of the app)
            if (tNode.Tag == null)
            {
                cpListView.Items.Clear();
                return;
            }

            if (tNode.Parent == null)
            {
                ILonCP cp = tNode.Tag as ILonCP;
                if (cp != null && cp.TypeIndex > 0)
                {
                    _onRetrievingItemValue(cpListView, tNode);
                }
                else
                {
                    if (ConsiderNCiAsCP)
                    {
                        ILonNV nci = tNode.Tag as ILonNV;
                        Debug.Assert(nci != null, "Programmatic error I was expecting a ILonNV");
                        if (nci != null && nci.Direction)
                            _onRetrievingItemValue(cpListView, tNode);
                        else
                            _safeUpdateListView(cpListView,
                                new String[1, 2] { { STR_VALUE, STR_NO_VALUE_AVAILABLE } });
                    }
                }
            }
            else
            {

                _onRetrievingItemValue(cpListView,tNode);
            }
        }

        /// <summary>
        /// Shows the details of an item and its value.
        /// </summary>
        /// <param name="listView">
        /// The listView associated with the TreeView
        /// </param>
        /// <param name="item" >
        /// The item selected by the user in the tree view
        /// </param>

        private void _onTreeItemSelected(ListView listView, IBaseItem item, IJCIValue netValue)
        {
            // Update Additional info
            String[,] dtls;
            // Network items get their value's details plus a SelfDoc row, other items the value's
            // own details; any failure becomes a single Error row and an error notification.
            try
            {
                if (item is INetworkItem)
                    dtls = makeDetailsListViewContent((INetworkItem)item, netValue);
                else dtls = netValue.Details;
            }
            catch(Exception ex)
            {
                dtls = new string[1, 2];
                dtls[0, 0] = "Error";
                dtls[0, 1] = ex.Message;
                notifyError(String.Format(STR_FAILED_TO_READ_VALUE), ex);
            }
            _safeUpdateListView(listView, dtls);
        
        }
        /// <summary>
        /// Targets of the latest asynchronous request, written together with its ID under
        /// lock(this) and read by _asynchGetRequestCompleted to place the reply.
        /// </summary>
        private ListView _asynchGetRequestTargetListView;
        IBaseItem _asynchGetRequestTargetItem = null;

        /// <summary>
        /// Reads a selected node's value: with no provider it reads now and shows the details,
        /// otherwise it replaces any pending request with a new one and shows an Acquiring row
        /// until the reply arrives.
        /// </summary>
        private void _onRetrievingItemValue(ListView listView, TreeNode treeNode)
        {
            IBaseItem ibitem = treeNode.Tag as IBaseItem;
            // Callers pass only nodes with a non-null Tag, so a Tag that is not an IBaseItem is
            // treated as a programming error.
            if (ibitem == null) throw new Exception("Programmatic error");
            if (_asynchValueProvider == null)
            {
                // Get item value now
                IJCIValue val;
                try
                {
                    // A failed read shows a single Error row with the exception message and raises
                    // the error event.
                    val = ibitem.Value;
                }
                catch (Exception ex)
                {
                    notifyError(STR_FAILED_TO_READ_VALUE, ex);
                    _safeUpdateListView(listView, new String[1, 2] { { "Error", ex.Message } });
                    return;
                }
                _onTreeItemSelected(listView, ibitem,val);
            }
            else
            {
                // cancel the previews request
                lock(this)
                {
                    // Cancelling before submitting keeps at most one request tracked; if the
                    // cancelled one still completes, its ID no longer matches and the reply is
                    // dropped.
                    long pendingAsynchRequestID = _pendingAsynchRequestID;
                    if (pendingAsynchRequestID != -1)
                    {
                        _asynchValueProvider.cancelRequest(pendingAsynchRequestID);
                    }
                    _pendingAsynchRequestID = -1;
                }

                // clears the listview content and shows 'Aquiring'
                listView.Items.Clear();
                listView.Items.Add(new ListViewItem(new String[2] { STR_ACQUIRING, STR_ACQUIRING_DETAILS }));

                // Submit request to catch item's value
                lock(this)
                {
                    _asynchGetRequestTargetListView = listView;
                    _asynchGetRequestTargetItem = ibitem;
                    // The ID and targets are written under one lock, which the completion handler
                    // also takes to compare IDs.
                    _pendingAsynchRequestID = this._asynchValueProvider.asynchGetBaseItemValue(ibitem,this._asynchGetRequestCompleted);
                }
            }
        }

        /// <summary>
        /// May run on a provider thread. The result is used only when requestID equals the pending
        /// ID, which is then reset to -1 so a repeated delivery for the same ID is ignored. On
        /// SUCCESS eventParameters is the value, otherwise the exception; both paths end in
        /// _safeUpdateListView, which marshals to the UI thread.
        /// </summary>
        private void _asynchGetRequestCompleted(object sender, long requestID, LongOperationResult opStatus, object eventParameters)
        {
            ListView listView=this._asynchGetRequestTargetListView;
            Boolean bProcessResult = false;
            String[,] dtls;

            // verify if the event is the result of last user selection
            lock (this)
            {
                // A requestID of -1 is rejected outright, since -1 marks that no request is
                // pending.
                if (requestID != -1 && requestID == _pendingAsynchRequestID)
                {
                    bProcessResult = true;
                    _pendingAsynchRequestID = -1;
                }
            }

            if (bProcessResult)
            {
                if (opStatus == LongOperationResult.SUCCESS)
                {
                    IJCIValue netValue = (IJCIValue)eventParameters;

                    // populate listview with iformation retrieved
                    try
                    {
                        dtls =makeDetailsListViewContent(_asynchGetRequestTargetItem,netValue);
                    }
                    catch (Exception ex)
                    {
                        notifyError(String.Format(STR_FAILED_TO_READ_VALUE), ex);
                        dtls = new string[1, 2];
                        dtls[0, 0] = "Failed";
                        dtls[0, 1] = STR_FAILED_TO_READ_VALUE;
                    }
                }
                else
                {
                    // if no value has been retrieved this would be the exception
                    Exception ex = (Exception)eventParameters;
                    notifyError(String.Format(STR_FAILED_TO_READ_VALUE), ex);

                    dtls = new string[1, 2];
                    dtls[0, 0] = "Failed";
                    dtls[0, 1] = STR_FAILED_TO_READ_VALUE;
                }

                _safeUpdateListView(listView, dtls);
            }
        }


        private delegate void UpdateListViewDelegate(ListView listView, String[,] dtls);
        /// <summary>
        /// Rebuilds a list from an N×2 array of Info and Value pairs, skipping rows whose value is
        /// null. Calls from other threads are re-entered on the list's UI thread through Invoke,
        /// which blocks the caller until the update is done.
        /// </summary>
        private void _safeUpdateListView(ListView listView, String[,] dtls)
        {
            if (listView.InvokeRequired)
            {
                listView.Invoke(new UpdateListViewDelegate(this._safeUpdateListView), new object[] { listView, dtls });
            }
            else
            {
                Debug.Assert(listView.InvokeRequired == false, "Updating listView from wrong thread");    

                listView.Items.Clear();
                for (int i = 0; i < dtls.GetLength(0); i++)
                {
                    if (dtls[i, 1] != null)
                    {
                        ListViewItem listItem = new ListViewItem(new String[2] { dtls[i, 0], dtls[i, 1] });
                        listView.Items.Add(listItem);
                    }
                }
            }
        }

        /// <summary>
        /// Appends one SelfDoc row to the value's Details for NVs, using "Not available" for a null
        /// or empty SelfDoc; other items get Details unchanged. Example: a 3×2 Details array for an
        /// NV becomes 4×2 with the SelfDoc row last.
        /// </summary>
        private String[,] makeDetailsListViewContent(IBaseItem item, IJCIValue val)
        {
            String[,] retVal = val.Details;
            String[,] newVal;
            String[,] additionalInfo=null;

            if (item is  ILonNV)
            {
                ILonNV targetNV = (ILonNV)item;
                additionalInfo = new String[1, 2];
 
                String key = targetNV.SelfDoc;
                if (key == null || key == "") key = STR_SELF_DOC_NOT_AVAILABLE;

                additionalInfo[0, 0] = STR_SELF_DOC;
                additionalInfo[0, 1] = key;

            }
            else if (item is  ILonCP)
            {
                ILonCP targetCP = (ILonCP)item;
            }
            else
            {
                newVal = retVal;
            }

            if (additionalInfo == null)
                newVal = retVal;
            else
            {
                // The merged array keeps Details' column count; Details rows are copied first and
                // the extra rows placed beneath them.
                newVal = new String[retVal.GetLength(0) + additionalInfo.GetLength(0), retVal.GetLength(1)];

                int row = 0, col;
                for (row = 0; row < retVal.GetLength(0); row++)
                    for (col = 0; col < retVal.GetLength(1); col++) newVal[row, col] = retVal[row, col];

                int oldRow=retVal.GetLength(0);

                for (row = 0; row < additionalInfo.GetLength(0); row++)
                    for (col = 0; col < retVal.GetLength(1); col++) newVal[oldRow+row, col] = additionalInfo[row,col];
            }


            return newVal;
        }



        #endregion
        #region editing

        /// <summary>
        /// Reads the current value, opens the editor for the item's type, writes the result back
        /// and refreshes the list that shows NCIs: the CP list when ConsiderNCiAsCP is on, else the
        /// NCI list. Unlike the other edit handlers it does not consult isEditableNode. A null from
        /// the read or the editor ends the operation without writing.
        /// </summary>
        private void _onEditValueNCI(object sender, EventArgs args)
        {
            TreeNode tNode = nciTreeView.SelectedNode;
            if (tNode != null)
            {
                IBaseItem item = tNode.Tag as IBaseItem;
                if (item != null)
                {
                    IJCIValue curValue = retrieveItemValue(item);
                    if (curValue == null) return;

                    IJCIValue newValue = _editValue(item.VarType, curValue);

                    if (newValue != null)
                    {
                        try
                        {
                            // The list is refreshed from newValue as entered, not re-read from the
                            // item after the write.
                            item.Value = newValue;
                            if(ConsiderNCiAsCP)
                                _onTreeItemSelected(cpListView, item, newValue);
                            else
                                _onTreeItemSelected(nciListView, item, newValue);
                        }
                        catch (Exception ex)
                        {
                            // Write failures are shown to the user and raised as an error event,
                            // and the list keeps its previous content.
                            MessageBox.Show("Failed to apply new value e=" + ex.Message);
                            notifyError(STR_FAILED_TO_WRITE_VALUE, ex);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Edits only nodes accepted by isEditableNode, then shows the written value in the CP
        /// list.
        /// </summary>
        private void _onEditValueCP(object sender, EventArgs args)
        {
            TreeNode tNode = cpTreeView.SelectedNode;
            if (tNode != null)
            {
                if (isEditableNode(tNode))
                {
                
                    IBaseItem item = tNode.Tag as IBaseItem;
                    if (item != null)
                    {
                        IJCIValue curValue = retrieveItemValue(item);
                        if (curValue == null) return;

                        IJCIValue newValue = _editValue(item.VarType, curValue);
                        if (newValue != null)
                        {
                            try
                            {
                                item.Value = newValue;
                                _onTreeItemSelected(cpListView, item,newValue);
                            }
                            catch (Exception ex)
                            {
                                MessageBox.Show("Failed to apply new value e=" + ex.Message);
                                notifyError(STR_FAILED_TO_WRITE_VALUE, ex);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same read, edit and write flow for input NVs and their fields, refreshing the NVI list.
        /// </summary>
        private void _onEditValueNVI(object sender, EventArgs args)
        {
            TreeNode tNode = nviTreeView.SelectedNode;
            if (tNode != null)
            {
                if (isEditableNode(tNode))
                {
                    IBaseItem item = tNode.Tag as IBaseItem;
                    if (item != null)
                    {
                        IJCIValue curValue = retrieveItemValue(item);
                        if (curValue == null) return;

                        IJCIValue newValue = _editValue(item.VarType, curValue);

                        if (newValue != null)
                        {
                            try
                            {
                                item.Value = newValue;
                                _onTreeItemSelected(nviListView, item,newValue);
                            }
                            catch (Exception ex)
                            {
                                MessageBox.Show("Failed to apply new value e=" + ex.Message);
                                notifyError(STR_FAILED_TO_WRITE_VALUE, ex);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Edits CPs shown under NVOs and their fields; isEditableNode rejects the NVO nodes
        /// themselves.
        /// </summary>
        private void _onEditValueCPofNVo(object sender, EventArgs args)
        {
            TreeNode tNode = nvoTreeView.SelectedNode;
            if (tNode != null)
            {
                if (isEditableNode(tNode))
                {
                    IBaseItem item = tNode.Tag as IBaseItem;
                    if (item != null)
                    {
                        IJCIValue curValue = retrieveItemValue(item);
                        if (curValue == null) return;

                        IJCIValue newValue = _editValue(item.VarType, curValue);

                        if (newValue != null)
                        {
                            try
                            {
                                item.Value = newValue;
                                _onTreeItemSelected(nvoListView, item, newValue);
                            }
                            catch (Exception ex)
                            {
                                MessageBox.Show("Failed to apply new value e=" + ex.Message);
                                notifyError(STR_FAILED_TO_WRITE_VALUE, ex);
                            }
                        }
                    }
                }
            }
        }

        

        private void menu_editValueCPTab(object sender, EventArgs e)
        {
            customizeEditMenu(cpTreeView.SelectedNode, sender);
        }

        private void menu_editValueNVOTab(object sender,EventArgs e)
        {
            customizeEditMenu(nvoTreeView.SelectedNode, sender);
        }

        /// <summary>
        /// Enables or disables every entry of the opening menu together; a menu opened with no
        /// selected node leaves them disabled.
        /// </summary>
        void customizeEditMenu(TreeNode node, object sender)
        {
            
            bool bEnabled = false;
            if (node != null)
            {
                bEnabled = isEditableNode(node);
            }

            ContextMenu cMenu = sender as ContextMenu;
            if (cMenu != null)
            {
                foreach( MenuItem mItem in cMenu.MenuItems )
                {
                    mItem.Enabled = bEnabled;
                }
            }

        }
        /// <summary>
        /// Shows a message box and raises the error event on failure, returning null so callers
        /// stop before opening an editor.
        /// </summary>
        private IJCIValue retrieveItemValue(IBaseItem item)
        {
            try
            {
                return item.Value;
            }
            catch (Exception e)
            {
                MessageBox.Show("Failed to read current value");
                notifyError(STR_FAILED_TO_READ_VALUE, e);
                return null;
            }
        }
        /// <summary>
        /// Dispatches on the type category; structures and unknown types only show a warning, and
        /// every path that edits nothing returns null, which callers treat as "do not write".
        /// </summary>
        private IJCIValue _editValue(IJCIType type, IJCIValue currentValue)
        {
            IJCIValue newValue = null;
            switch (type.category)
            {
            case TypeCategory.NUMERIC:
                newValue= _editNumericItem(type,currentValue);
                break;
            case TypeCategory.ENUM:
                newValue= _editEnumItem(type, currentValue);
                break;
            case TypeCategory.TEXTUAL:
                newValue = _editTextualItem(type, currentValue);
                break;
            case TypeCategory.STRUCT:
                MessageBox.Show(STR_EDIT_STRUCT_ITEM, STR_EDIT_STRUCT_NOT_SUPPORTED,MessageBoxButtons.OK,MessageBoxIcon.Warning);
                break;
            case TypeCategory.UNKNOWN:
                MessageBox.Show(STR_EDIT_UNKNOWN_ITEM,STR_EDIT_UNKNOWN_ITEM_NOT_SUPPORTED,
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                break;
            default:
                MessageBox.Show("Edit non IMPLEMENTED type" + type.category.ToString());
                break;
            }

            return newValue;
        }


        /// <summary>
        /// The numeric form also receives the type, while the enum and text forms get only the
        /// original value. Each returns NewValue on OK and null on any other dialog result.
        /// </summary>
        private IJCIValue _editNumericItem(IJCIType type, IJCIValue curValue)
        {
            EditNumericItemForm editForm = new EditNumericItemForm();

            editForm.VarType = type;
            editForm.OriginalValue = curValue;

            // ShowDialog blocks until the form closes, so the edit runs to completion inside the
            // menu click.
            DialogResult editResult = editForm.ShowDialog();
            if (editResult == DialogResult.OK) return editForm.NewValue;
            return null;
        }
        private IJCIValue _editEnumItem(IJCIType type, IJCIValue curValue)
        {
            EditEnumItemForm editForm = new EditEnumItemForm();
            editForm.OriginalValue = curValue;

            DialogResult editResult = editForm.ShowDialog();
            if (editResult == DialogResult.OK) return editForm.NewValue;
            return null;
        }
        private IJCIValue _editTextualItem(IJCIType type, IJCIValue curValue)
        {
            EditTextualItemForm editForm = new EditTextualItemForm();
            editForm.OriginalValue = curValue;

            DialogResult editResult = editForm.ShowDialog();
            if (editResult == DialogResult.OK) return editForm.NewValue;
            return null;
        }
        /// <summary>
        /// Wraps the message and the original exception, as inner exception, in an
        /// ApplicationException and raises the event with this control as sender.
        /// </summary>
        private void notifyError(String usrMessage, Exception ex)
        {
            if (this._errorHandlers != null)
            {
                this._errorHandlers(this, new System.ApplicationException(usrMessage, ex));
            }
        }
        /// <summary>
        /// CPs and input NVs are editable; a field is editable when its parent node is, checked up
        /// the chain, so a field nested in a CP struct qualifies while a field of an NVO does not.
        /// Nodes without an IBaseItem tag are not editable.
        /// </summary>
        private Boolean isEditableNode(TreeNode node)
        {
            if(node.Tag != null) {
                IBaseItem tagItem = node.Tag as IBaseItem;
                if(tagItem is ILonCP || tagItem is ILonNVI) return true;
                if(tagItem is IFieldItem) return isEditableNode(node.Parent);
            }
            return false;
        }
        #endregion


        /// <summary>
        /// Kinds of NV node used by _getIconIndexForNV; together with Direction and IsConfiguration
        /// they pick an IconName.
        /// </summary>
        enum NVCategory : int
        {
           NV_ERROR=0,
           NV_STRUCT,
           NV_STRUCT_FIELD,
           NV_STRUCT_FIELD_ERROR,
           NV_SIMPLE
        }
        /// <summary>
        /// Example: an NV with Direction true and IsConfiguration true in category NV_STRUCT maps
        /// to NCI_STRUCT_ICON, index 6 when no remapping is set. Both error categories share one
        /// mapping, and any other category falls back to GENERIC_ERROR.
        /// </summary>
        private int _getIconIndexForNV(ILonNV nv, NVCategory category)
        {
            IconName iconName = IconName.GENERIC_ERROR;


            switch (category)
            {
                case NVCategory.NV_ERROR:
                case NVCategory.NV_STRUCT_FIELD_ERROR:
                    if (nv.Direction)
                    {
                        if (nv.IsConfiguration) iconName = IconName.NCI_ERROR_ICON;
                        else iconName = IconName.NVI_ERROR_ICON;
                    }
                    else
                        iconName = IconName.NVO_ERROR_ICON;
                    break;
                case NVCategory.NV_SIMPLE:
                    if (nv.Direction)
                    {
                        if (nv.IsConfiguration) iconName = IconName.NCI_ICON;
                        else iconName = IconName.NVI_ICON;
                    }
                    else
                        iconName = IconName.NVO_ICON;
                    break;
                case NVCategory.NV_STRUCT:
                    if (nv.Direction)
                    {
                        if (nv.IsConfiguration) iconName = IconName.NCI_STRUCT_ICON;
                        else iconName = IconName.NVI_STRUCT_ICON;
                    }
                    else
                        iconName = IconName.NVO_STRUCT_ICON;
                    break;
                case NVCategory.NV_STRUCT_FIELD:
                    if (nv.Direction)
                    {
                        if (nv.IsConfiguration) iconName = IconName.NCI_STRUCT_FIELD_ICON;
                        else iconName = IconName.NVI_STRUCT_FIELD_ICON;
                    }
                    else
                        iconName = IconName.NVO_STRUCT_FIELD_ICON;
                    break;
            }
            return _getIconIndex(iconName);
        }
        /// <summary>
        /// Without a map the enum value is the image index; with one, the slot set by SetIconIndex
        /// or its identity default.
        /// </summary>
        private int _getIconIndex(IconName iconName)
        {
            if (_iconsIndex == null)
                return (int)iconName;
            else
                return _iconsIndex[(int)iconName];
        }
    }
}
