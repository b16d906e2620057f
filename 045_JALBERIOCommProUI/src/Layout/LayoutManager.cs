using System;
using System.Collections.Generic;
using System.Text;
using DevComponents.DotNetBar;
using System.Windows;
using System.Windows.Forms;
using System.IO;
using System.Xml;
using System.Drawing;

namespace JALBERIO.CommPro.UI.Layout
{
    /// <summary>
    /// This class allow to graphical layout of the MDI Application
    /// </summary>
    public class LayoutManager
    {

        #region Struct, Class & Delegate

        /// <summary>
        /// This class array contains the details of any windows
        /// </summary>        
        public class lmWindow
        {
            /// <summary>
            /// The current window
            /// </summary>
            private int _WindowID;

            /// <summary>
            /// The current window group division
            /// </summary>
            private int _WindowGroupIdx;

            /// <summary>
            /// This variable contains teh index of the sub window
            /// of the current window
            /// </summary>
            private int _SubWindowIdx;

            /// <summary>
            /// This variable identify the dock orientation 
            /// (verical or orizzontal) of the windows
            /// </summary>
            private eWindowOrientation _DockOrientation;

            /// <summary>
            /// This variable contains the width of the window
            /// </summary>
            private int _Width;

            /// <summary>
            /// This variable contains the height of the window
            /// </summary>
            private int _Height;
            /// <summary>
            /// Called with the ribbon bar on double-click. Only ribbon-style windows use it.
            /// </summary>
            private HeaderDoubleClickCallBack _DoubleClickHandler;
            private Bar _AssociatedBar;

            public lmWindow(string WindowName, Control ControlToAdd, eWindowsStyle WindowsStyle, HeaderDoubleClickCallBack DoubleClickHandler, int WindowID)
            {
                // INVALID_INDEX marks the size, group and sub-window link as not yet set.
                // SetSizeToDocDock skips windows whose size is still unset.
                _Width = LayoutManager.INVALID_INDEX;
                _Height = LayoutManager.INVALID_INDEX;
                _SubWindowIdx = LayoutManager.INVALID_INDEX;
                _WindowGroupIdx = LayoutManager.INVALID_INDEX;
                _DockOrientation = eWindowOrientation.NotAssigned;
                _WindowID = WindowID;

                // Only these three styles create a bar. SetSize and every walk over the window
                // list read Bar.
                switch (WindowsStyle)
                {
                    case eWindowsStyle.DocumentWithTab:
                        _AssociatedBar = CreateDocumentBar(WindowName, ControlToAdd, true, false);
                        break;
                    case eWindowsStyle.PanelStyle:
                        _AssociatedBar = CreateDocumentBar(WindowName, ControlToAdd, false, false);
                        break;
                    case eWindowsStyle.RibbonStyle:
                        _AssociatedBar = CreateRibbonBar(WindowName, ControlToAdd, false);
                        break;
                }


                if (ControlToAdd != null)
                {
                    ControlToAdd.Dock = DockStyle.Fill;
                }

                _DoubleClickHandler = DoubleClickHandler;

            }



            public void SetSize(eDimension Width, eDimension Height, System.Drawing.Size DockContainerSize)
            {
                // The enum's integer value is taken as a percentage of the container, and the
                // result is truncated. For example, 33 of 1000 px gives 330.
                _Width = (int)(((float)DockContainerSize.Width * (int)Width) / 100);
                _AssociatedBar.Width = _Width;
                _Height = (int)(((float)DockContainerSize.Height * (int)Height) / 100);
                _AssociatedBar.Height = _Height;
            }


            /// <summary>
            /// Get and Set the index of the window belonging to the right group
            /// </summary>
            public int SubWindowIdx
            {
                // Index in the window list of the window most recently docked to this one, or
                // INVALID_INDEX when there is none. AddWindow follows these links as a chain.
                get
                {
                    return _SubWindowIdx;
                }
                set
                {
                    _SubWindowIdx = value;
                }
            }


            /// <summary>
            /// Get and Set the orientation belonging to the group
            /// </summary>
            public eWindowOrientation DockOrientation
            {
                get
                {
                    return _DockOrientation;
                }
                set
                {
                    _DockOrientation = value;
                }
            }

            /// <summary>
            /// Get and Set the group index
            /// </summary>
            public int WindowGroupIdx
            {
                // Index of this window's group container. It must stay below LayoutManager's group
                // counter.
                get { return _WindowGroupIdx; }
                set { _WindowGroupIdx = value; }
            }

            /// <summary>
            /// Get and Set the width
            /// </summary>
            public int Width
            {
                // Pixels, or INVALID_INDEX until SetSize runs.
                get
                {
                    return _Width;
                }
                set
                {
                    _Width = value;
                }
            }

            /// <summary>
            /// Get and Set the height
            /// </summary>
            public int Height
            {
                get
                {
                    return _Height;
                }
                set
                {
                    _Height = value;
                }
            }

            /// <summary>
            /// Get the associated bar inside the window
            /// </summary>
            public Bar Bar
            {
                get
                {
                    return _AssociatedBar;
                }
            }

            public int WindowID
            {
                get
                {
                    return _WindowID;
                }
            }


            #region Private Methods



            private Bar CreateDocumentBar(string Caption, Control ControlToAdd, bool ShowDocumentTab, bool Visible)
            {
                PanelDockContainer panelDockContainer1 = new PanelDockContainer();
                // 
                // panelDockContainer1
                // 
                panelDockContainer1.AntiAlias = true;
                panelDockContainer1.Location = new System.Drawing.Point(3, 28);
                panelDockContainer1.Name = "panelDockContainer" + Caption;
                panelDockContainer1.Size = new System.Drawing.Size(363, 375);
                panelDockContainer1.Style.Alignment = System.Drawing.StringAlignment.Center;
                panelDockContainer1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
                panelDockContainer1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
                panelDockContainer1.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
                panelDockContainer1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
                panelDockContainer1.Style.GradientAngle = 90;
                panelDockContainer1.TabIndex = 0;
                panelDockContainer1.Dock = DockStyle.Fill;
                // Add parameter Control to the Panel
                if (ControlToAdd != null)
                {
                    panelDockContainer1.Controls.Add(ControlToAdd);
                }

                // 
                // dockContainerItem1
                // 
                DockContainerItem dockContainerItem1 = new DockContainerItem();
                dockContainerItem1.Control = panelDockContainer1;
                dockContainerItem1.Height = 379;
                dockContainerItem1.Name = "dockContainer" + Caption;
                dockContainerItem1.Text = Caption;
                dockContainerItem1.Width = 367;
                dockContainerItem1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
                // 
                // dotNetBarManager.Bars
                //
                Bar BarResult = new Bar(Caption);
                ((System.ComponentModel.ISupportInitialize)BarResult).BeginInit();
                // The bar is always returned hidden, whatever Visible says. LayoutManager.Show
                // makes it visible.
                BarResult.Visible = Visible;
                BarResult.AccessibleDescription = "DotNetBar Bar " + Caption;
                BarResult.AccessibleName = "Window";
                BarResult.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
                BarResult.AlwaysDisplayDockTab = ShowDocumentTab;
                BarResult.AntiAlias = true;
                BarResult.BackgroundImageAlpha = ((byte)(255));
                // Panel style shows a caption grab handle and forbids document docking and tab
                // tear-off. Tabbed documents allow both.
                if (ShowDocumentTab == false)
                {
                    BarResult.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.Caption;
                    BarResult.CanDockDocument = false;
                    BarResult.CanTearOffTabs = false;
                }
                else
                {
                    BarResult.CanDockDocument = true;
                    BarResult.CanTearOffTabs = true;
                }
                // Every dock side, undocking and hiding are turned off, so the layout stays as
                // built. Windows are shown or hidden only through the window menu.
                BarResult.CanCustomize = false;
                BarResult.CanDockBottom = false;
                BarResult.CanDockLeft = false;
                BarResult.CanDockRight = false;
                BarResult.CanDockTop = false;
                BarResult.CanUndock = false;
                BarResult.CanHide = false;
                BarResult.DockSide = DevComponents.DotNetBar.eDockSide.Document;
                BarResult.DockTabAlignment = DevComponents.DotNetBar.eTabStripAlignment.Top;
                BarResult.LayoutType = DevComponents.DotNetBar.eLayoutType.DockContainer;
                BarResult.Location = new System.Drawing.Point(0, 0);
                // The caption becomes the bar's Name, which serves as the key for the window menu,
                // the maximize toggle and the saved layout. Captions should therefore be unique.
                BarResult.Name = Caption;
                BarResult.SelectedDockTab = 0;
                BarResult.Size = new System.Drawing.Size(369, 406);
                BarResult.Stretch = true;
                BarResult.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
                BarResult.TabIndex = 0;
                BarResult.TabStop = false;
                BarResult.Controls.Add(panelDockContainer1);
                BarResult.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {dockContainerItem1});
                BarResult.Visible = false;



                return BarResult;

            }

            private Bar CreateRibbonBar(string Caption, Control ControlToAdd, bool Visible)
            {
                //
                // ribbonPanel
                // 
                DockContainerItem dockContainerItem =  new DockContainerItem();
                RibbonBar ribbonBar = InitRibbonBar(Caption, ControlToAdd, true);
                dockContainerItem.Control = ribbonBar;
                dockContainerItem.Name = Caption;
                dockContainerItem.Text = Caption;
                dockContainerItem.ThemeAware = false;

                Bar BarResult = new Bar(Caption);
                ((System.ComponentModel.ISupportInitialize)BarResult).BeginInit();
                BarResult.Visible = Visible;
                BarResult.AccessibleDescription = "DotNetBar Bar " + Caption;
                BarResult.AccessibleName = "Window";
                BarResult.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
                BarResult.AlwaysDisplayDockTab = false;
                BarResult.AntiAlias = true;
                BarResult.BackgroundImageAlpha = ((byte)(255));
                BarResult.CanCustomize = false;
                BarResult.CanDockBottom = false;
                BarResult.CanDockDocument = false;
                BarResult.CanDockLeft = false;
                BarResult.CanDockRight = false;
                BarResult.CanDockTop = false;
                BarResult.CanUndock = false;
                BarResult.CanHide = false;
                BarResult.CanTearOffTabs = false;
                BarResult.DockSide = DevComponents.DotNetBar.eDockSide.Document;
                BarResult.DockTabAlignment = DevComponents.DotNetBar.eTabStripAlignment.Top;
                BarResult.LayoutType = DevComponents.DotNetBar.eLayoutType.DockContainer;
                BarResult.MinimumSize = new System.Drawing.Size(5, 5);
                BarResult.Name = Caption;
                BarResult.SelectedDockTab = 0;
                BarResult.Stretch = true;
                BarResult.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
                BarResult.TabIndex = 0;
                BarResult.TabStop = false;
                BarResult.Controls.Add(ribbonBar);
                BarResult.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] { dockContainerItem });
                BarResult.Visible = false;
                BarResult.ThemeAware = false;

                return BarResult;

            }


            private RibbonBar InitRibbonBar(string Caption, Control ControlToAdd, bool Visible)
            {
                RibbonBar result = new RibbonBar();

                result.AntiAlias = true;
                result.AutoOverflowEnabled = true;
                result.BackgroundStyle.BackColorGradientAngle = 90;
                result.Dock = DockStyle.Fill;
                result.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
                result.Location = new System.Drawing.Point(0, 0);
                result.MinimumSize = new System.Drawing.Size(5, 5);
                // The prefix is stripped again in ToggleManMinWindowStatus to find the outer Bar
                // of the same caption.
                result.Name = RIBBON_BAR_KEYNAME + Caption;
                result.Size = new System.Drawing.Size(292, 273);
                result.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
                result.TabIndex = 5;
                result.Text = Caption;
                result.TitleStyle.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(106)))), ((int)(((byte)(112)))), ((int)(((byte)(128)))));
                result.TitleStyle.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(168)))), ((int)(((byte)(178)))), ((int)(((byte)(204)))));
                result.TitleStyle.BackColorGradientAngle = 90;
                result.TitleStyle.PaddingBottom = 2;
                result.TitleStyle.PaddingLeft = 2;
                result.TitleStyle.PaddingRight = 2;
                result.TitleStyle.PaddingTop = 3;
                result.TitleStyle.TextColor = System.Drawing.Color.White;
                result.TitleStyle.TextShadowColor = System.Drawing.Color.Black;
                result.TitleStyle.TextShadowOffset = new System.Drawing.Point(1, 1);
                result.TitleStyleMouseOver.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(83)))), ((int)(((byte)(96)))), ((int)(((byte)(125)))));
                result.TitleStyleMouseOver.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(139)))), ((int)(((byte)(161)))), ((int)(((byte)(202)))));
                result.ThemeAware = false;
                if (ControlToAdd != null)
                {
                    result.Controls.Add(ControlToAdd);
                }


                // Only ribbon-style windows hook double-click, so only they can be maximized.
                result.DoubleClick += new EventHandler(CurrentRibbonBar_DoubleClick);

                return result;
            }

            private void CurrentRibbonBar_DoubleClick(object sender, EventArgs e)
            {
                // The handler gets the ribbon bar itself, not the outer Bar.
                if (sender is RibbonBar && _DoubleClickHandler != null)
	            {
                    _DoubleClickHandler((RibbonBar)sender);
	            }
            }

            #endregion

        }



        public delegate void ItemClickCallback(string ItemName);


        #endregion

        #region Variable and Constant


        /// <summary>
        /// This constant define the width and the height of the spliiter
        /// between the windows
        /// </summary>
        private const int SPLITTER_DIMENSION = 3;

        /// <summary>
        /// Names are built as these prefixes plus a caption or counter. Code that strips them with
        /// Substring(prefix.Length) needs the name to start with the prefix.
        /// </summary>
        private const string RIBBON_BAR_KEYNAME = "ribbonBar";
        private const string WINDOWS_MENU_KEYNAME = "_WinMnu";
        private const string MENU_BAR_KEYNAME = "_MnuBar";
        private const string TOOL_BAR_KEYNAME = "_ToolBar";
        private const string STATUS_BAR_KEYNAME = "_StatusBar";


        /// <summary>
        /// This value serves as the not-set sentinel for sizes, group and sub-window indices, and
        /// as not-found in AddWindow.
        /// </summary>
        internal const int INVALID_INDEX = -2147483648; // int.MinValue

        /// <summary>
        /// This control is used to manage the status bar,menubar and toolbars
        /// </summary>
        private DevComponents.DotNetBar.DotNetBarManager _dotNetBarCtrl;

        /// <summary>
        /// The bar document sites for all four sides and the fill dock site for the Document docking
        /// </summary>
        private DockSite _barBottomDockSite;
        private DockSite _barLeftDockSite;
        private DockSite _barRightDockSite;
        private DockSite _barTopDockSite;
        private DockSite _barFillDockSite;

        /// <summary>
        /// Container for the components of the bar manager
        /// </summary>
        private System.ComponentModel.IContainer _Components;

        /// <summary>
        /// This form is necessary to initialize the bars
        /// </summary>
        private Form _MainForm;
        /// <summary>
        /// the resource manager object is used to automatically set % label from
        /// different languages
        /// </summary>
        private System.Resources.ResourceManager _rsM;



        /// <summary>
        /// This variable store the counter for the toolbars
        /// </summary>
        private int _ToolBarsCounter;

        /// <summary>
        /// This variable store the counter for the statusbars
        /// </summary>
        private int _StatusBarsCounter;

        /// <summary>
        /// This variable store whether the menu bar is present
        /// </summary>
        private bool _IsMenuBarPresent;

        /// <summary>
        /// Define the handler subscribe by the client application
        /// </summary>
        private ItemClickCallback _ClickedItemCallBack;


        /// <summary>
        /// Graphical definition of the window
        /// </summary>
        private Color _TitleBarColor1;
        private Color _TitleBarColor2;
        private Color _MouseOverTitleBarColor1;
        private Color _MouseOverTitleBarColor2;
        private eWindowsStyle _WindowsStyle;


        /// <summary>
        /// this is the list with all ribbon bar loaded
        /// </summary>
        private List<lmWindow> _WindowsList;

        /// <summary>
        /// This is the number of groups handed out so far, and so also the next free group index.
        /// </summary>
        private int _LastWindowGroupIdx;

        private eWindowOrientation _MainGroupOrientation;


        private Color COLOR_TITLE_BAR1 = Color.FromArgb(106, 112, 128);
        private Color COLOR_TITLE_BAR2 = Color.FromArgb(168, 178, 204);
        private Color COLOR_MOUSEOVER_TITLE_BAR1 = Color.FromArgb(83, 96, 125);
        private Color COLOR_MOUSEOVER_TITLE_BAR2 = Color.FromArgb(139, 161, 202);



        ButtonItem _WindowsMenu;

        /// <summary>
        /// Orientation of the fill site's top-level container. Groups are laid out along it.
        /// </summary>
        private eOrientation _docDockingOrientation;
        /// <summary>
        /// True while one ribbon window is maximized by double-click.
        /// </summary>
        private bool _IsWindowMaximized;


        private ushort _LayoutMangerVersion = 256; 
        #endregion

        #region Constructor

        public LayoutManager(System.Windows.Forms.Form MainForm, System.Resources.ResourceManager resMgr, eWindowsStyle WindowsStyle,
            ItemClickCallback ClickedItemCallBack)
        {
            _WindowsStyle = WindowsStyle;
            _TitleBarColor1 = COLOR_TITLE_BAR1;
            _TitleBarColor2 = COLOR_TITLE_BAR2;
            _MouseOverTitleBarColor1 = COLOR_MOUSEOVER_TITLE_BAR1;
            _MouseOverTitleBarColor2 = COLOR_MOUSEOVER_TITLE_BAR2;
            _rsM = resMgr;
            _MainForm = MainForm;
            InitDotNetBar(MainForm);
            _WindowsList = new List<lmWindow>();
            _LastWindowGroupIdx = 0;
            _docDockingOrientation = eOrientation.Horizontal;
            _IsMenuBarPresent = false;
            _ToolBarsCounter = 0;
            _StatusBarsCounter = 0;
            _ClickedItemCallBack = ClickedItemCallBack;
            _IsWindowMaximized = false;
        }

        public LayoutManager(System.Windows.Forms.Form MainForm, System.Resources.ResourceManager resMgr, eWindowsStyle WindowsStyle)
        {
            _WindowsStyle = WindowsStyle;
            _TitleBarColor1 = COLOR_TITLE_BAR1;
            _TitleBarColor2 = COLOR_TITLE_BAR2;
            _MouseOverTitleBarColor1 = COLOR_MOUSEOVER_TITLE_BAR1;
            _MouseOverTitleBarColor2 = COLOR_MOUSEOVER_TITLE_BAR2;
            _rsM = resMgr;
            _MainForm = MainForm;
            InitDotNetBar(MainForm);
            _WindowsList = new List<lmWindow>();
            _LastWindowGroupIdx = 0;
            _docDockingOrientation = eOrientation.Horizontal;
            _IsMenuBarPresent = false;
            _ToolBarsCounter = 0;
            _StatusBarsCounter = 0;
            // This overload leaves the click callback unset. SetClickedItemCallBack must be called
            // before Show for item clicks to be forwarded.
            _IsWindowMaximized = false;
        }

        #endregion


        #region Bar Layout Methods

        private void _dotNetBarCtrl_ItemClick(object sender, EventArgs e)
        {
           if (_ClickedItemCallBack != null && sender is BaseItem)
           {
               BaseItem oItem = (BaseItem)sender;
               _ClickedItemCallBack(oItem.Name);
           }
           
        }


        /// <summary>
        /// This function inizializes the dotNetbar manager and the dock areas
        /// </summary>
        /// <param name="MainForm">The form that must handle the</param>
        private void InitDotNetBar(Form MainForm)
        {
            // Layout is suspended while the five dock sites are added and resumed without an
            // immediate layout pass.
            MainForm.SuspendLayout();
            // 
            // dotNetBarCtrl
            //            
            _Components = new System.ComponentModel.Container();
            _dotNetBarCtrl = new DevComponents.DotNetBar.DotNetBarManager(_Components);

            _barLeftDockSite = new DevComponents.DotNetBar.DockSite();
            _barRightDockSite = new DevComponents.DotNetBar.DockSite();
            _barTopDockSite = new DevComponents.DotNetBar.DockSite();
            _barBottomDockSite = new DevComponents.DotNetBar.DockSite();
            _barFillDockSite = new DevComponents.DotNetBar.DockSite();

            _dotNetBarCtrl.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
            _dotNetBarCtrl.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC);
            _dotNetBarCtrl.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA);
            _dotNetBarCtrl.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV);
            _dotNetBarCtrl.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX);
            _dotNetBarCtrl.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ);
            _dotNetBarCtrl.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlY);
            _dotNetBarCtrl.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Del);
            _dotNetBarCtrl.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Ins);
            _dotNetBarCtrl.BottomDockSite = _barBottomDockSite;
            _dotNetBarCtrl.DefinitionName = "Form1._dotNetBarCtrl.xml";
            _dotNetBarCtrl.FillDockSite = _barFillDockSite;
            _dotNetBarCtrl.LeftDockSite = _barLeftDockSite;
            _dotNetBarCtrl.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            _dotNetBarCtrl.ParentForm = MainForm;
            _dotNetBarCtrl.RightDockSite = _barRightDockSite;
            _dotNetBarCtrl.ShowCustomizeContextMenu = false;
            _dotNetBarCtrl.ThemeAware = false;
            _dotNetBarCtrl.TopDockSite = _barTopDockSite;
            
             switch (_WindowsStyle)
            {
                case eWindowsStyle.RibbonStyle:
                    _dotNetBarCtrl.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
                    break;
                case eWindowsStyle.DocumentWithTab:
                    _dotNetBarCtrl.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2005;
                    break;
                case eWindowsStyle.PanelStyle:
                    _dotNetBarCtrl.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
                    break;
                default:
                    _dotNetBarCtrl.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2005;
                    break;
            } 

            // barLeftDockSite
            _barLeftDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            _barLeftDockSite.BackgroundImageAlpha = ((byte)(255));
            _barLeftDockSite.Dock = System.Windows.Forms.DockStyle.Left;
            _barLeftDockSite.DocumentDockContainer = null;
            _barLeftDockSite.Location = new System.Drawing.Point(0, 0);
            _barLeftDockSite.Name = "barLeftDockSite";
            _barLeftDockSite.NeedsLayout = false;
            _barLeftDockSite.Size = new System.Drawing.Size(0, 273);
            _barLeftDockSite.TabIndex = 0;
            _barLeftDockSite.TabStop = false;
            // 
            // barRightDockSite
            // 
            _barRightDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            _barRightDockSite.BackgroundImageAlpha = ((byte)(255));
            _barRightDockSite.Dock = System.Windows.Forms.DockStyle.Right;
            _barRightDockSite.DocumentDockContainer = null;
            _barRightDockSite.Location = new System.Drawing.Point(292, 0);
            _barRightDockSite.Name = "barRightDockSite";
            _barRightDockSite.NeedsLayout = false;
            _barRightDockSite.Size = new System.Drawing.Size(0, 273);
            _barRightDockSite.TabIndex = 1;
            _barRightDockSite.TabStop = false;
            // 
            // barTopDockSite
            // 
            _barTopDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            _barTopDockSite.BackgroundImageAlpha = ((byte)(255));
            _barTopDockSite.Dock = System.Windows.Forms.DockStyle.Top;
            _barTopDockSite.DocumentDockContainer = null;
            _barTopDockSite.Location = new System.Drawing.Point(0, 0);
            _barTopDockSite.Name = "barTopDockSite";
            _barTopDockSite.NeedsLayout = false;
            _barTopDockSite.Size = new System.Drawing.Size(292, 0);
            _barTopDockSite.TabIndex = 2;
            _barTopDockSite.TabStop = false;
            // 
            // barBottomDockSite
            // 
            _barBottomDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            _barBottomDockSite.BackgroundImageAlpha = ((byte)(255));
            _barBottomDockSite.Dock = System.Windows.Forms.DockStyle.Bottom;
            _barBottomDockSite.DocumentDockContainer = null;
            _barBottomDockSite.Name = "barBottomDockSite";
            _barBottomDockSite.NeedsLayout = false;
            _barBottomDockSite.TabIndex = 3;
            _barBottomDockSite.TabStop = false;
            // 
            // barFillDockSite
            // 
            _barFillDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
            _barFillDockSite.BackgroundImageAlpha = ((byte)(255));
            _barFillDockSite.Dock = System.Windows.Forms.DockStyle.Fill;
            _barFillDockSite.DocumentDockContainer = new DevComponents.DotNetBar.DocumentDockContainer();
            _barFillDockSite.Name = "dockSite1";
            _barFillDockSite.NeedsLayout = false;
            _barFillDockSite.TabIndex = 4;
            _barFillDockSite.TabStop = false;
            // Windows Forms docks children in reverse order of the collection. Adding the fill
            // site first makes it take the space left after the four edge sites, and top and
            // bottom, added last, span the full width.
            MainForm.Controls.Add(_barFillDockSite);
            MainForm.Controls.Add(_barLeftDockSite);
            MainForm.Controls.Add(_barRightDockSite);
            MainForm.Controls.Add(_barTopDockSite);
            MainForm.Controls.Add(_barBottomDockSite);
            MainForm.ResumeLayout(false);
            

        }

        private void BuildDocumentBaseContainerCollection()
        {
            List<DevComponents.DotNetBar.DocumentDockContainer> docDockContainerList = new List<DocumentDockContainer>();
            List<int> docBarWidthList = new List<int>();

            for (int i = 0; i < _LastWindowGroupIdx; i++)
            {
                docDockContainerList.Add(new DevComponents.DotNetBar.DocumentDockContainer());
            }


            //-- Set the width in percentage of the bars
            int barWidth = 0;


            /*
            Since we want to calculate the additional width that must be added to the last 
            bar for each group we create this array wher we store the available width of the 
            DocumenttBarContainer for each group
            */
            List<int> AdditionalWidthListInPixels = new List<int>();



            //Create the list of width for the control in each Groups
            if (_docDockingOrientation == eOrientation.Horizontal)
            {
                for (int i = 0; i < _LastWindowGroupIdx; i++)
                {
                    AdditionalWidthListInPixels.Add(_barFillDockSite.Size.Width);
                }
            }

            DocumentBarContainer docBaseContainer;
            for (int i = 0; i < _WindowsList.Count; i++)
            {
                //--Add the controls to the dock bar

                _barFillDockSite.Controls.Add(_WindowsList[i].Bar);

                // Set the size for each bar item
                docBaseContainer = new DocumentBarContainer(_WindowsList[i].Bar);



                if (_docDockingOrientation == eOrientation.Horizontal)
                {
                    // Test if the bar width is grater than the overall bar
                    if (docBaseContainer.Bar.Width > AdditionalWidthListInPixels[(_WindowsList[i].WindowGroupIdx)])
                    {
                        barWidth = (int)AdditionalWidthListInPixels[(_WindowsList[i].WindowGroupIdx)];
                    }
                    else
                    {
                        barWidth = (int)docBaseContainer.Bar.Width;
                    }

                    docBaseContainer.SetWidth(barWidth);
                    // adding the remaining portion of available screen
                    AdditionalWidthListInPixels[(_WindowsList[i].WindowGroupIdx)] -= barWidth;

                }

                //We add the bar to relative doc for the current group
                docDockContainerList[(_WindowsList[i].WindowGroupIdx)].Documents.Add(docBaseContainer);
            }

            /*
            Now that we have build the DocumentBarContainer view we have to check if
            we have define an orientation for the window area. We can define
            another orientation as 2nd level for each collection, so we set this 
            Orientation Property to the object DocumentDockContainer
            */

            for (int _LastWindowGroupIdxLoop = 0; _LastWindowGroupIdxLoop < _LastWindowGroupIdx; _LastWindowGroupIdxLoop++)
            {
                // A group takes its orientation from the first window in list order that belongs
                // to it.
                for (int i = 0; i < _WindowsList.Count; i++)
                {
                    if (_WindowsList[i].WindowGroupIdx == _LastWindowGroupIdxLoop)
                    {
                        docDockContainerList[_LastWindowGroupIdxLoop].Orientation = (eOrientation)_WindowsList[i].DockOrientation;
                        break;
                    }
                }

            }


            _barFillDockSite.DocumentDockContainer.Orientation = _docDockingOrientation;
            //Initialize the height or width of the doc dock
            SetSizeToDocDock(docDockContainerList);

            foreach (DevComponents.DotNetBar.DocumentDockContainer docDock in docDockContainerList)
            {
                docDock.SplitterSize = 3;
                _barFillDockSite.DocumentDockContainer.Documents.Add(docDock);
            }

            _barFillDockSite.DocumentDockContainer.SplitterSize = 3;

            // Finally Bars Size in the docking portion will be set
            if (_docDockingOrientation == eOrientation.Horizontal)
            {
                SetDocumentBarWidth(docDockContainerList);

            }
        }



        private void SetDocumentBarWidth(List<DevComponents.DotNetBar.DocumentDockContainer> docDockContainerList)
        {
            /*
            Now that we have initialized the size of the 
            DocumentDockContainer we get the list of current size
            for each group so we can set the size of each bar relativelu
            to the size property of the bar.
            The amount of width to be also assigned to the bar to support the max percentage of size of the dock
            */
            List<int> AdditionalWidthListInPixels = new List<int>();
            List<int> AdditionalHeightListInPixels = new List<int>();

            for (int i = 0; i < _LastWindowGroupIdx; i++)
            {
                AdditionalWidthListInPixels.Add(_barFillDockSite.Size.Width);
                AdditionalHeightListInPixels.Add(_barFillDockSite.Size.Height);
            }



            DocumentBarContainer docBaseContainer;
            for (int i = 0; i < _LastWindowGroupIdx; i++)
            {
                for (int j = 0; j < docDockContainerList[i].Documents.Count; j++)
                {
                    docBaseContainer = (DocumentBarContainer)docDockContainerList[i].Documents[j];
                    if (_docDockingOrientation == eOrientation.Vertical)
                    {
                        // Test if the bar width is grater than the overall bar
                        int barWidth;
                        if (docBaseContainer.Bar.Width > AdditionalWidthListInPixels[i])
                        {
                            barWidth = AdditionalWidthListInPixels[i];
                        }
                        else
                        {
                            barWidth = (int)docBaseContainer.Bar.Width;
                        }

                        docBaseContainer.SetWidth(barWidth);
                        // adding the remaining portion of available screen
                        AdditionalWidthListInPixels[i] -= barWidth;

                    }
                    else
                    {
                        int barHeigth;
                        // Heights are capped against what is left in the group. For example, in a
                        // 500 px high site, bars of 300 and 300 get 300 and 200.
                        if (docBaseContainer.Bar.Height > AdditionalHeightListInPixels[i])
                        {
                            barHeigth = AdditionalHeightListInPixels[i];
                        }
                        else
                        {
                            barHeigth = docBaseContainer.Bar.Height;
                        }

                        docBaseContainer.SetHeight(barHeigth);

                        AdditionalHeightListInPixels[i] -= barHeigth;
                    }
                }
            }

        }


        private void SetSizeToDocDock(List<DevComponents.DotNetBar.DocumentDockContainer> docDockContainerList)
        {
            if (_docDockingOrientation == eOrientation.Vertical)
            {
                int DocDockRemainingHeight = _barFillDockSite.Size.Height;

                int DocDockHeight = 0;
                for (int i = 0; i < docDockContainerList.Count; i++)
                {
                    DocDockHeight = 0;
                    for (int j = 0; j < _WindowsList.Count; j++)
                    {
                        if (_WindowsList[j].WindowGroupIdx == i && _WindowsList[j].Height != INVALID_INDEX)
                        {
                            DocDockHeight = _WindowsList[j].Height;
                        }
                    }

                    // The last group takes whatever the earlier groups left. Each group's size
                    // comes from the last window in list order that has one set. A group with no
                    // sized window gets 0 and subtracts nothing. For example, a 600 px high site
                    // with groups of 200 and 150 leaves 250 for the third group.
                    if (i == docDockContainerList.Count - 1)
                    {
                        DocDockHeight = DocDockRemainingHeight;
                    }
                    else
                    {
                        DocDockRemainingHeight -= DocDockHeight;
                    }

                    docDockContainerList[i].SetHeight(DocDockHeight);
                }
            }
            else
            {
                int DocDockRemainingWidth = _barFillDockSite.Size.Width;

                int DocDockWidth = 0;
                for (int i = 0; i < docDockContainerList.Count; i++)
                {
                    DocDockWidth = 0;

                    for (int j = 0; j < _WindowsList.Count; j++)
                    {
                        if (_WindowsList[j].WindowGroupIdx == i && _WindowsList[j].Width != INVALID_INDEX)
                        {
                            DocDockWidth = _WindowsList[j].Width;
                        }
                    }
                    if (i == docDockContainerList.Count - 1)
                    {
                        DocDockWidth = DocDockRemainingWidth;
                    }
                    else
                    {
                        DocDockRemainingWidth -= DocDockWidth;
                    }

                    docDockContainerList[i].SetWidth(DocDockWidth);
                }
            }
        }

        private void ToggleManMinWindowStatus(RibbonBar WinToToggle)
        {

            _dotNetBarCtrl.SuspendLayout = true;

            string tmpString = "";
            // The ribbon bar's name is RIBBON_BAR_KEYNAME followed by the caption, and the outer
            // Bar is named by the caption alone. Stripping the prefix therefore gives the name of
            // the bar that stays shown.
            tmpString = WinToToggle.Name.Substring(RIBBON_BAR_KEYNAME.Length);
            foreach (lmWindow oCurWindow in _WindowsList)
            {
                if (oCurWindow.Bar.Name != tmpString)
                {

                    //__Maximize/Minimize

                    if (_IsWindowMaximized == false)
                    {
                        oCurWindow.Bar.Tag = false;
                        if (oCurWindow.Bar.Visible == true)
                        {
                            oCurWindow.Bar.Tag = true;
                            oCurWindow.Bar.Hide();
                        }
                    }
                    else
                    {
                        if (oCurWindow.Bar.Visible == false && (bool)oCurWindow.Bar.Tag == true)
                        {
                            oCurWindow.Bar.Show();
                        }
                    }
                }

            }

            if (_IsWindowMaximized == false)
            {
                _IsWindowMaximized = true;
                // The window menu is disabled while a window is maximized. SubMenu_Click also
                // refuses to act then, so no bar is shown or hidden outside the saved Tag state.
                if (_WindowsMenu != null)
                {
                    _WindowsMenu.Enabled = false;
                }
            }
            else
            {
                _IsWindowMaximized = false;
                if (_WindowsMenu != null)
                {
                    _WindowsMenu.Enabled = true;
                }

            }

            _dotNetBarCtrl.SuspendLayout = false;

        }



        private void ToggleShowHideWindowStatus(string WindowName)
        {

            string tmpString = "";
            // The window-menu prefix is stripped to get the bar name. The first bar with that name
            // is toggled.
            tmpString = WindowName.Substring(WINDOWS_MENU_KEYNAME.Length);

            _dotNetBarCtrl.SuspendLayout = true;
            foreach (lmWindow oCurWindow in _WindowsList)
            {
                if (oCurWindow.Bar.Name == tmpString)
                {
                    if (oCurWindow.Bar.Visible == true)
                    {
                        oCurWindow.Bar.Hide();

                    }
                    else
                    {
                        oCurWindow.Bar.Show();
                    }
                    break;
                }
            }

            _dotNetBarCtrl.SuspendLayout = false;

        }

        #endregion


        #region Bar Handling

        private Bar CreateMenuBar()
        {
            Bar result = new Bar(MENU_BAR_KEYNAME);
            result.AntiAlias = true;
            result.BackgroundImageAlpha = 255;
            result.DockedBorderStyle = eBorderType.DoubleLine;
            result.DockLine = 0;
            result.GrabHandleStyle = eGrabHandleStyle.None;
            result.MenuBar = true;
            result.Name = MENU_BAR_KEYNAME;
            result.Stretch = true;
            result.Style = eDotNetBarStyle.Office2003;
            result.Visible = false;

            return result;
        }


        private void CreateWindowMenuItem(string BaseName)
        {
            _WindowsMenu = new ButtonItem(WINDOWS_MENU_KEYNAME + BaseName, BaseName);
            _WindowsMenu.Name = WINDOWS_MENU_KEYNAME + BaseName;
            _WindowsMenu.Visible = true;

            ButtonItem oSubMenu;

            string SubMenuName = "";
            /*
            Create a copy of the windows array : 
             We need this to get the array in sorted order by window name
            */
            int[] arrTmp = new int[_WindowsList.Count];
            for (int i = 0; i < _WindowsList.Count; i++)
            {
                arrTmp[i] = i;
            }
            bool Swap;
            int tmpIdx;
            do
            {
                Swap = true;
                for (int i = 0; i < _WindowsList.Count - 1; i++)
                {

                    // A bubble sort over indices orders the window list by caption, using
                    // culture-sensitive comparison. It repeats until one pass makes no swap, so
                    // with zero or one window it runs a single pass.
                    if (String.Compare(_WindowsList[arrTmp[i]].Bar.Text, _WindowsList[arrTmp[i + 1]].Bar.Text) > 0)
                    {
                        tmpIdx = arrTmp[i];
                        arrTmp[i] = arrTmp[i + 1];
                        arrTmp[i + 1] = tmpIdx;
                        Swap = false;
                    }
                }

            }
            while (Swap == false);


            // Create the windows list
            lmWindow oTmpWin;
            // The list only covers windows already added. Windows added after AddMenuBar get no
            // entry, and hiding or loading a visibility for them cannot work through the menu.
            for (int i = 0; i < _WindowsList.Count; i++)
            {
                oTmpWin = _WindowsList[arrTmp[i]];
                SubMenuName = WINDOWS_MENU_KEYNAME + oTmpWin.Bar.Name;
                oSubMenu = new ButtonItem(SubMenuName, oTmpWin.Bar.Name);
                oSubMenu.Name = SubMenuName;
                // Items start checked, matching the bars that Show makes visible.
                oSubMenu.Checked = true;
                oSubMenu.Click += new EventHandler(SubMenu_Click);
                _WindowsMenu.SubItems.Add(oSubMenu);
            }
        }

        void SubMenu_Click(object sender, EventArgs e)
        {
            // Not mandatory
            if (sender is ButtonItem && _IsWindowMaximized == false)
            {
                ((ButtonItem)sender).Checked = !((ButtonItem)sender).Checked;
                ToggleShowHideWindowStatus(((BaseItem)((ButtonItem)sender)).Name);
            }
        }



        /// <summary>
        /// This function creates the toolbar you had defined
        /// </summary>
        /// <param name="Name">the toolbar designer unique name</param>
        /// <param name="DockLineIdx">
        ///     the number of doc line in which create the toolbar
        /// </param>
        private Bar CreateToolBar(string Name, int DockLineIdx)
        {
            Bar result = new Bar(Name);

            result.AntiAlias = true;
            result.DockedBorderStyle = DevComponents.DotNetBar.eBorderType.SingleLine;
            result.LockDockPosition = true;
            result.MenuBar = false;
            result.CanUndock = false;

            // if a menubar is present we start with the next line
            if (_IsMenuBarPresent == true)
            {
                DockLineIdx++;
            }
            result.DockLine = DockLineIdx;
            result.Stretch = false;
            result.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2005;
            result.Visible = false;

            result.PaddingLeft = 5;
            result.PaddingRight = 5;



            return result;
        }

        private Bar CreateStatusBar(string Name)
        {
            Bar result = new Bar();

            result.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar;
            result.AntiAlias = true;
            result.MenuBar = false;
            result.Name = Name;
            result.LockDockPosition = true;
            result.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
            result.DockLine = 0;

            return result;
        }


        /// <summary>
        /// This function get an string value from the resource window
        /// </summary>
        /// <param name="Key">the resource ID</param>
        /// <returns>The string you had defined in the resource window</returns>
        private string GetTextFromKey(string Key)
        {
            string result;
            if (_rsM != null)
            {
                try
                {
                    result = _rsM.GetString(Key);
                }
                catch
                {
                    // On a failed lookup, the key itself is used as the display text.
                    result = Key.ToString();
                }
            }
            else
                return Key;

            return result;
        }

        #endregion


        #region Loading/Saving

        private void pLoadDocumentBarContainerLayout(DocumentBaseContainer oDocumentBaseContainer, XmlNode oXmlNodeDocumentBarContainers)
        {
            int BarWidth;
            int BarHeight;
            bool lBarVisible;
            bool DestVisible;
            XmlNode xnDocBaseCont;

            if (oDocumentBaseContainer as DocumentBarContainer != null)
            {
                DocumentBarContainer oDocumentBarContainer = (DocumentBarContainer)oDocumentBaseContainer;
                // Bars are matched by Name, which is the window's caption. Two windows with the
                // same translated caption share one saved entry.
                xnDocBaseCont = oXmlNodeDocumentBarContainers.SelectSingleNode("DocumentBarContainer[@ID=\"" + oDocumentBarContainer.Bar.Name + "\"]");
                // A bar that is not in the saved layout is skipped
                if (xnDocBaseCont != null)
                {
                    // Width, Height and Visible must all be present. Visible is stored as 0 or 1.
                    // A missing or non-numeric attribute throws, and LoadLayout wraps the error in
                    // a SerializeLayoutException.
                    BarWidth = int.Parse(xnDocBaseCont.Attributes["Width"].Value);
                    BarHeight = int.Parse(xnDocBaseCont.Attributes["Height"].Value);
                    lBarVisible = Convert.ToBoolean(int.Parse(xnDocBaseCont.Attributes["Visible"].Value));

                    oDocumentBarContainer.SetWidth(BarWidth);
                    oDocumentBarContainer.SetHeight(BarHeight);
                    DestVisible = oDocumentBarContainer.Bar.Visible;
                    // The visibility change goes through the window menu item so its check mark
                    // follows the bar. This needs the window menu created by AddMenuBar with a
                    // menu name. While a window is maximized, the raised click does nothing.
                    if (DestVisible != lBarVisible)
                    {
                        _WindowsMenu.SubItems[WINDOWS_MENU_KEYNAME + oDocumentBarContainer.Bar.Name].RaiseClick();
                    }
                    _dotNetBarCtrl.FillDockSite.RecalcLayout();

                }

            }
            else
            {
                DocumentDockContainer oDocumentDockContainer = (DocumentDockContainer)oDocumentBaseContainer;
                foreach (DocumentBaseContainer oTempDocumentBaseContainer in oDocumentDockContainer.Documents)
                {
                    pLoadDocumentBarContainerLayout(oTempDocumentBaseContainer, oXmlNodeDocumentBarContainers);
                }
            }
        }

        private void pSaveDocumentBarContainerLayout(DocumentBaseContainer oDocumentBaseContainer, XmlNode oParentNode)
        {
            XmlDocHelper oXmlDocHelper = new XmlDocHelper(oParentNode.OwnerDocument);
            XmlElement xeDocumentBarContainer;


            if (oDocumentBaseContainer as DocumentBarContainer != null)
            {
                DocumentBarContainer oDocumentBarContainer = (DocumentBarContainer)oDocumentBaseContainer;
                xeDocumentBarContainer = oXmlDocHelper.AddElement(oParentNode, "DocumentBarContainer");
                oXmlDocHelper.AddAttribute(xeDocumentBarContainer, "ID", oDocumentBarContainer.Bar.Name);
                oXmlDocHelper.AddAttribute(xeDocumentBarContainer, "Width", oDocumentBarContainer.DisplayBounds.Width.ToString());
                oXmlDocHelper.AddAttribute(xeDocumentBarContainer, "Height", oDocumentBarContainer.DisplayBounds.Height.ToString());
                oXmlDocHelper.AddAttribute(xeDocumentBarContainer, "Visible", Convert.ToInt32(oDocumentBarContainer.Visible).ToString());
            }
            else // TypeDB = DocumentDockContainer
            {
                DocumentDockContainer oDocumentDockContainer = (DocumentDockContainer)oDocumentBaseContainer;
                foreach (DocumentBaseContainer oTempDocumentBaseContainer in oDocumentDockContainer.Documents)
                {
                    // Nested containers are flattened: every bar is written as a sibling under the
                    // same parent node. The loader finds bars by ID, so their order in the file
                    // does not matter.
                    pSaveDocumentBarContainerLayout(oTempDocumentBaseContainer, oParentNode);
                }
            }

            
        }

        #endregion


        #region Public Methotds


        public void SetClickedItemCallBack(ItemClickCallback ClickedItemCallBack)
        {
            _ClickedItemCallBack = ClickedItemCallBack;
        }


        /// <summary>
        /// This method load the layout
        /// </summary>
        public void Show()
        {
            // The dock containers are built from the windows added so far, so every AddWindow call
            // must come before Show. LoadLayout needs the containers built here.
            BuildDocumentBaseContainerCollection();

            // Finalize 
            _dotNetBarCtrl.SuspendLayout = true;

            foreach (Bar oBar in _dotNetBarCtrl.Bars)
            {
                ((System.ComponentModel.ISupportInitialize)oBar).EndInit();
                oBar.Visible = true;
            }

            _dotNetBarCtrl.SuspendLayout = false;


            // This is to handle Bar Menues
            // If no menu is defined then the Item Click event is not defined so the
            // callback is not needed
            if (_IsMenuBarPresent || _ToolBarsCounter != 0)
            {
                if (_ClickedItemCallBack != null)
                {
                    _dotNetBarCtrl.ItemClick += new EventHandler(_dotNetBarCtrl_ItemClick);
                }
            }
        }



        /// <summary>
        /// This metod add the base window from where the windows docking start
        /// </summary>
        /// <param name="WindowName">
        ///     the windows name
        /// </param>        
        /// <param name="WindowID">
        ///     the unique identifier for the window. This ID is used in
        ///     the AddWindow method for identify the window on which 
        ///     dock the new window
        /// </param>
        /// <param name="ContolToAdd">
        ///     the window graphic
        /// </param>        
        /// <param name="Width">
        ///     window width in percetage of the 
        ///     base window where you had defined the layout
        /// </param>        
        /// <param name="Height">
        ///     window height in percetage of the 
        ///     base window where you had defined the layout
        /// </param>
        public void AddWindowBase(string WindowName, int WindowID, System.Windows.Forms.Control ControlToAdd,
            eDimension Width, eDimension Height)
        {
            // The base window must be the first window and takes group 0. Any later call throws.
            if (_WindowsList.Count == 0)
            {
                // A missing resource key comes back from GetString as null rather than throwing.
                // The key itself is used only when there is no resource manager or the lookup
                // throws.
                WindowName = this.GetTextFromKey(WindowName);
                lmWindow oWinTemp = new lmWindow(WindowName, ControlToAdd, _WindowsStyle,
                    new HeaderDoubleClickCallBack(ToggleManMinWindowStatus), WindowID);
                oWinTemp.SetSize(Width, Height, _barFillDockSite.Size);
                oWinTemp.WindowGroupIdx = _LastWindowGroupIdx;
                _LastWindowGroupIdx++;
                _WindowsList.Add(oWinTemp);



            }
            else
            {
                throw new Exception("LAYOUT MANAGER : The base window is still created. Now you have to call the 'AddWindow' method");
            }
        }


        /// <summary>
        /// This metod add other windows
        /// </summary>
        /// <param name="WindowName">
        ///     the windows name
        /// </param>        
        /// <param name="WindowID">
        ///     the unique identifier for the window. 
        /// </param>
        /// <param name="ContolToAdd">
        ///     the window graphic
        /// </param>
        /// <param name="DockToWindowID">
        ///     the Windows ID of the previously inserted window starting from the base dock window
        /// </param>
        /// <param name="Orientation">
        ///     the orientation to respect when the windows dock.
        /// </param>
        /// <param name="Width">
        ///     window width in percetage of the 
        ///     based window where you had defined the layout
        /// </param>
        /// <param name="Height">
        ///     window height in percetage of the 
        ///     based window where you had defined the layout
        /// </param>
        public void AddWindow(string WindowName, int WindowID, System.Windows.Forms.Control ControlToAdd,
            int DockToWindowID, eWindowOrientation Orientation, eDimension Width, eDimension Height)
        {
            int DockWindowsIdx = INVALID_INDEX;

            // Find the index of the windows which you want to dock
            for (int CurWindowIdx = 0; CurWindowIdx < _WindowsList.Count; CurWindowIdx++)
            {
                if (_WindowsList[CurWindowIdx].WindowID == DockToWindowID)
                {
                    DockWindowsIdx = CurWindowIdx;
                    break;
                }
            }
            // If index is not minIndex the windows could be dock
            if (DockWindowsIdx != INVALID_INDEX)
            {
                WindowName = this.GetTextFromKey(WindowName);

                lmWindow CurWindow = new lmWindow(WindowName, ControlToAdd, _WindowsStyle,
                    new HeaderDoubleClickCallBack(ToggleManMinWindowStatus), WindowID);
                lmWindow SubjectWindow = _WindowsList[DockWindowsIdx];
                int NewDockWindowIdx = _WindowsList.Count;
                /*
                 Modifiers and new windows
                 We have the following rules about how adding and defining
                 the layout design for the method
                 1) If the Subject window is the first one before the current creation
                    and the window group Idx is unknown then we are defining the centrall window for
                    the layer so the main layer
                 2) If the Subject window is defined in a window index we are already using
                    then we will create a vertical or an horizontal group and now we will
                    insert the new created windows in this new group
                 3) If the SubjectWindow index is yet defined then we will check if the orientation
                    of the SubjectWindow in the current group is the one you needs for the New Window Orientation
                    If it is not the same you will create a new window
                 4) Finally if you will ask the same orientation of the subject windows then the only case we dont create
                    a new group is the main one without no more windows defined. If we are talking
                    about a modifier as already said we add a new window group
                */
                if (DockWindowsIdx == 0 && SubjectWindow.DockOrientation == eWindowOrientation.NotAssigned)
                {
                    /*
                     We have to define the main windows organization for the current layer
                     so we need to know if the direct windows would be dock vertical or horizontal
                     tile
                    */
                    _docDockingOrientation = (eOrientation)Orientation;

                }
                else if (SubjectWindow.SubWindowIdx != INVALID_INDEX) //Rule 1
                {
                    /*
                     This subject windows is the angle window of a new layer
                     with different orientation so we have to save it's old flag
                     then define the new one
                    */
                    int tmpIdx = SubjectWindow.SubWindowIdx;
                    SubjectWindow.SubWindowIdx = NewDockWindowIdx;
                    SubjectWindow.DockOrientation = Orientation;

                    // The base window stays in group 0. Any other subject first moves to a fresh
                    // group, and its old chain takes the next one. For example, with
                    // _LastWindowGroupIdx at 2, the subject gets group 2, the chain gets group 3,
                    // and the counter ends at 4.
                    if (DockWindowsIdx != 0)
                    {
                        SubjectWindow.WindowGroupIdx = _LastWindowGroupIdx;
                        _LastWindowGroupIdx++;
                    }

                    /*
                    now the subwindowidx contains the main layer orientation
                    so we have to set the new orientation to all window in the new layer
                    */
                    lmWindow CurrentWindow;

                    // Every SubWindowIdx link points to a later index in the list, because it is
                    // always set to the index the new window is about to get, so this walk always
                    // reaches INVALID_INDEX and ends. Each window on the chain moves into the
                    // group numbered by the current _LastWindowGroupIdx.
                    do
                    {
                        CurrentWindow = _WindowsList[tmpIdx];

                        CurrentWindow.WindowGroupIdx = _LastWindowGroupIdx;

                        tmpIdx = CurrentWindow.SubWindowIdx;
                    }
                    while (tmpIdx != INVALID_INDEX);

                    _LastWindowGroupIdx++;

                }
                else if (SubjectWindow.DockOrientation != Orientation) //Rule 2
                {
                    /*
                     this is a problematic windows group. If the orientation already
                     set is diverse from the one we needs we have to create a new
                     child group and define a new 
                    */
                    if (_WindowsList.Count == 1)
                    {
                        _MainGroupOrientation = Orientation;
                    }


                    SubjectWindow.SubWindowIdx = NewDockWindowIdx;
                    SubjectWindow.DockOrientation = Orientation;
                  

                    /*
                     Let'sCreate a new Group
                    */
                    bool CreateCollection = false;
                    if (_MainGroupOrientation == eWindowOrientation.Vertical)
                    {
                        if (DockWindowsIdx != 0 && SubjectWindow.SubWindowIdx == INVALID_INDEX) //Rule 3
                        {
                            CreateCollection = true;
                        }
                    }
                    else
                    {
                        if (DockWindowsIdx != 0 || SubjectWindow.SubWindowIdx == INVALID_INDEX) //Rule 4
                        {
                            CreateCollection = true;
                        }

                    }

                    if (CreateCollection)
                    {
                        SubjectWindow.WindowGroupIdx = _LastWindowGroupIdx;
                        _LastWindowGroupIdx++;
                    }


                }
                else
                {
                    /*
                     This window could be dock to the windows already docked in the 
                     group.
                     We have to update the flags in the windows dock to and add it 
                     in the windows list for incremental dock
                    */
                    SubjectWindow.SubWindowIdx = NewDockWindowIdx;
                    SubjectWindow.DockOrientation = Orientation;
                }
                // Set the sam group and orientation for the current dock window
                CurWindow.WindowGroupIdx = SubjectWindow.WindowGroupIdx;
                CurWindow.DockOrientation = Orientation;
                // Percentages become pixels here, from the fill dock site's size at the moment of
                // the call. Resizing the form later does not rescale them.
                CurWindow.SetSize(Width, Height, _barFillDockSite.Size);
                _WindowsList.Add(CurWindow);
            }
            else
            {
                throw new Exception("LAYOUT MANAGER : The base window is not present. Call first the 'AddWindowBase'");
            }
        }



        /// <summary>
        /// This method add the menu bar in the top of the interface
        /// </summary>
        /// <param name="ItemsList"></param>
        public void AddMenuBar(List<ButtonItem> ButtonItemList )
        {
            // With an empty menu name, no window menu is created and _WindowsMenu stays null.
            AddMenuBar(ButtonItemList, "", 0);
        }


        //================================================================================
        /// <summary>
        /// This method add the menu bar in the top of the interface
        /// </summary>
        public void AddMenuBar(List<ButtonItem> ButtonItemList, string WindowsMenuName, int WindowsMenuPosition)
        {
            if (!_IsMenuBarPresent)
            {
                bool IsWindowsMenuLast = false;
                _dotNetBarCtrl.SuspendLayout = true;
                Bar oMenuBar = this.CreateMenuBar();
                _dotNetBarCtrl.Bars.Add(oMenuBar);
                oMenuBar.DockSide = eDockSide.Top;
                oMenuBar.Visible = false;

                int WindowPos = -1;

                if (WindowsMenuName != "")
                {
                    this.CreateWindowMenuItem(WindowsMenuName);

                    // A position outside the list puts the window menu as its own top-level entry
                    // after the last item. A valid position puts it inside that item's drop-down.
                    // For example, with 3 items, position 1 nests it under the second item, while
                    // -1 or 5 appends it after the third. With an empty list, the loop never runs
                    // and the window menu is never placed.
                    if (WindowsMenuPosition < 0 || WindowsMenuPosition >= ButtonItemList.Count)
                    {
                        WindowPos = ButtonItemList.Count - 1;
                        IsWindowsMenuLast = true;
                    }
                    else
                    {
                        WindowPos = WindowsMenuPosition;
                    }

                }

                //add bar items
                for (int i = 0; i < ButtonItemList.Count; i++)
                {

                    oMenuBar.Items.Add(ButtonItemList[i]);

                    if (i == WindowPos)
                    {
                        if (!IsWindowsMenuLast)
                        {
                            ButtonItemList[i].SubItems.Add(this._WindowsMenu);
                        }
                        else
                        {
                            oMenuBar.Items.Add(this._WindowsMenu);
                        }
                    }


                }

                oMenuBar.RecalcLayout();
                _barTopDockSite.RecalcLayout();

                _IsMenuBarPresent = true;
                _dotNetBarCtrl.SuspendLayout = false;
            }
            else
            {
                throw new Exception("LAYOUT MANAGER : This manager handle only one menu bar. Call the 'AddMenuBar' once");
            }
        }


        /// <summary>
        /// Add a new toolbar in the layout
        /// </summary>
        /// <param name="ItemList">The list of the toolbar buttons</param>
        /// <param name="DockLineIdx">
        ///     The zero based index for identyfing the dock line.
        ///     This value will be increment by the function, if the 
        ///     menu bar is present
        /// </param>
        /// <returns></returns>
        public void AddToolBar(int DockLineIdx, List<ButtonItem> ButtonItemList)
        {

            _dotNetBarCtrl.SuspendLayout = true;
            // Names run _ToolBar0, _ToolBar1, and so on, following the order of the calls.
            Bar oToolBar = this.CreateToolBar(TOOL_BAR_KEYNAME + _ToolBarsCounter.ToString(), DockLineIdx);
            _dotNetBarCtrl.Bars.Add(oToolBar);
            oToolBar.DockSide = DevComponents.DotNetBar.eDockSide.Top;
            oToolBar.Visible = false;

            foreach (ButtonItem Item in ButtonItemList)
            {
                oToolBar.Items.Add(Item);
            }
            
            oToolBar.RecalcLayout();
            _barTopDockSite.RecalcLayout();

            _ToolBarsCounter += 1;
            _dotNetBarCtrl.SuspendLayout = false;


        }





        /// <summary>
        /// This function creates the Status Bar
        /// </summary>
        /// <param name="ItemsList">the list of item of the status bar</param>
        /// <param name="ItemSizeList">the size of each item</param>
        /// <param name="StatusBarWidth">
        ///     the width of the status bar related to the height of the
        ///     bottom dock container
        /// </param>
        public void AddStatusBar(List<KeyValuePair<BaseItem, eDimension>> ItemsList, eDimension StatusBarWidth)
        {
            _dotNetBarCtrl.SuspendLayout = true;

            Bar oStatusBar = this.CreateStatusBar(STATUS_BAR_KEYNAME + _StatusBarsCounter.ToString());
            _dotNetBarCtrl.Bars.Add(oStatusBar);
            oStatusBar.DockSide = eDockSide.Bottom;
            oStatusBar.Visible = false;

            // 
            // Set widht for each item in the status bar
            //
            float StatusBarWidthInPixel =
                (float)_barBottomDockSite.Size.Width * (int)StatusBarWidth / 100;

            foreach (KeyValuePair<BaseItem, eDimension> Item in ItemsList)
            {
                if (Item.Key != null)
                {
                    Item.Key.Stretch = true;
                    Item.Key.Style = eDotNetBarStyle.Office2003;
                    SetItemWidth(Item.Key, Item.Value, StatusBarWidthInPixel);

                    oStatusBar.Items.Add(Item.Key);
                }
            }
            oStatusBar.RecalcLayout();
            _barBottomDockSite.RecalcLayout();

            _dotNetBarCtrl.SuspendLayout = false;
        }

        #region Private Methods

        private void SetItemWidth(BaseItem Item, eDimension ControlWidth, float StatusBarWidthInPixel)
        {
            // Only the four item types below are resized. Any other type keeps its own width. Null
            // items are skipped before this point.
            int ActualControlWidth = (int)(StatusBarWidthInPixel * (int)ControlWidth / 100);

            if (Item is LabelItem)
            {
                ((LabelItem)Item).Width = ActualControlWidth;
                ((LabelItem)Item).Height = 22;
            }
            else if (Item is TextBoxItem)
            {
                ((TextBoxItem)Item).TextBoxWidth = ActualControlWidth;
            }
            else if (Item is ComboBoxItem)
            {
                ((ComboBoxItem)Item).ComboWidth = ActualControlWidth;
            }
            else if (Item is ProgressBarItem)
            {
                ((ProgressBarItem)Item).Width = ActualControlWidth;
                ((ProgressBarItem)Item).Height = 22;
            }
        }

        #endregion


        #region Layout Save-Load

        /// <summary>
        /// 	This method open a LoadFileDialog dialogue for selects a 
        ///     file and load the layout defined in it
        /// </summary>
        public void LoadLayoutDialog()
        {
            OpenFileDialog fileDialog = new OpenFileDialog();
            fileDialog.Filter = "Layout (*.lay)|*.lay";
            if (fileDialog.ShowDialog() == DialogResult.OK)
            {
                string fileName = fileDialog.FileName;
                // A missing file returns quietly without changing the layout.
                if (File.Exists(fileName) == false)
                {
                    return;
                }
                // The reader is used only for its underlying stream. Disposing it closes the file
                // after loading.
                using (StreamReader reader = new StreamReader(fileName))
                {
                    LoadLayout(reader.BaseStream);
                }
            }
        }


        /// <summary>
        /// 	This method open a SaveFileDialog dialogue for selects a 
        ///     file and save the layout defined in it
        /// </summary>
        public void SaveLayoutDialog()
        {
            SaveFileDialog fileDialog = new SaveFileDialog();
            fileDialog.Filter = "Layout (*.lay)|*.lay";
            if (fileDialog.ShowDialog() == DialogResult.OK)
            {
                string fileName = fileDialog.FileName;
                XmlDocument oXmlDocument = new XmlDocument();
                // The stream from SaveLayout is parsed again so that XmlDocument writes the file.
                oXmlDocument.Load(SaveLayout());
                oXmlDocument.Save(fileName);
                
            }
        }


        /// <summary>
        /// 	This method collect all datas necessaries to save
        ///     the layout in an output stream. 
        /// </summary>
        /// <returns>the stream with all graphic position in the layout</returns>
        public System.IO.Stream SaveLayout()
        {
            try
            {
                XmlElement xeLayout;
                XmlDocument xdLayout = new XmlDocument();
                XmlDocHelper oXDHLayout = new XmlDocHelper(xdLayout);

                xeLayout = oXDHLayout.AddElement(xdLayout, "Layout");

                XmlElement xeDocumentDockContainers;

                XmlElement xeDocumentBarContainers;


                xeDocumentDockContainers = oXDHLayout.AddElement(xeLayout, "DocumentDockContainers");

                xeDocumentBarContainers = oXDHLayout.AddElement(xeLayout, "DocumentBarContainers");


                // Every top-level document in the fill site is cast to DocumentDockContainer,
                // which matches how BuildDocumentBaseContainerCollection fills it: one container
                // per group.
                foreach (DocumentDockContainer lCurCont in _dotNetBarCtrl.FillDockSite.DocumentDockContainer.Documents)
                {
                    
                    XmlElement xeDocumentDockContainer = oXDHLayout.AddElement(xeDocumentDockContainers, "DocumentDockContainer");
                    oXDHLayout.AddAttribute(xeDocumentDockContainer, "Width", lCurCont.DisplayBounds.Width.ToString());
                    oXDHLayout.AddAttribute(xeDocumentDockContainer, "Height", lCurCont.DisplayBounds.Height.ToString());
                    
                }

                foreach (DocumentDockContainer lCurCont in _dotNetBarCtrl.FillDockSite.DocumentDockContainer.Documents)
                {
                    pSaveDocumentBarContainerLayout(lCurCont, xeDocumentBarContainers);
                }

                // The XML is written without a declaration and encoded with the system default
                // code page. The returned stream is positioned at 0.
                System.IO.Stream outputStream = new System.IO.MemoryStream(
                    System.Text.Encoding.Default.GetBytes(xdLayout.OuterXml));
                return outputStream;
            }
            catch (Exception exc)
            {
                throw new SerializeLayoutException("Error during SaveLayout", exc);
            }
        }


        /// <summary>
        /// 	This method try to read the logical structure 
        ///     of the graphic layout going to recreate it
        /// </summary>
        /// <param name="stream">the input stream of the layout</param>
        public void LoadLayout(System.IO.Stream stream)
        {
            int lWidth, lHeight;

            XmlDocument oXmlDocument = new XmlDocument();
            oXmlDocument.XmlResolver = null;
            // Loading happens outside the try block, so malformed XML surfaces as the XML parser's
            // own exception rather than as a SerializeLayoutException. Setting XmlResolver to null
            // stops external resources named in the file from being fetched. The stream carries no
            // declaration and is read with the system default code page, as SaveLayout writes it.
            oXmlDocument.Load(new System.IO.StreamReader(stream, System.Text.Encoding.Default));
            // The path starts with //, so a Layout element is found anywhere in the document, not
            // only at the root.
            XmlNode oXmlNodeLayout = oXmlDocument.FirstChild.SelectSingleNode("//Layout");
            if (oXmlNodeLayout == null)
            {
                throw new SerializeLayoutException("Invalid Data format");
            }
            
            try
            {
                
                
                XmlNodeList oXnlList = oXmlNodeLayout.SelectNodes("DocumentDockContainers/DocumentDockContainer");
                XmlNode oXmlNode;
                DocumentDockContainer oDocumentDockContainer;
                for (int i = 0; i < oXnlList.Count; i++)
                {
                        oXmlNode = oXnlList[i];
                        lWidth = int.Parse(oXmlNode.Attributes["Width"].Value);
                        lHeight = int.Parse(oXmlNode.Attributes["Height"].Value);
                        // Saved container sizes are applied by position. The file must list them
                        // in the same order Show built them, and an extra entry throws an index
                        // error. Containers with no entry keep their current size.
                        oDocumentDockContainer = (DocumentDockContainer)_dotNetBarCtrl.FillDockSite.DocumentDockContainer.Documents[i];
                        oDocumentDockContainer.SetWidth(lWidth);
                        oDocumentDockContainer.SetHeight(lHeight);

                }

                // Container sizes are laid out before the bars are restored, so each bar is sized
                // inside a container that already has its loaded size.
                _dotNetBarCtrl.FillDockSite.RecalcLayout();

            
                XmlNode oXmlNodeDocumentBarContainers = oXmlNodeLayout.SelectSingleNode("DocumentBarContainers");
                foreach (DocumentDockContainer oCurDocumentDockContainer in _dotNetBarCtrl.FillDockSite.DocumentDockContainer.Documents)
                {
                    foreach (DocumentBaseContainer oDocumentBaseContainer in oCurDocumentDockContainer.Documents)
                    {
                        pLoadDocumentBarContainerLayout(oDocumentBaseContainer, oXmlNodeDocumentBarContainers);
                    }
                }
            }
            catch (Exception exc)
            {
                throw new SerializeLayoutException("Error during LoadLayout", exc);
            }
           

        }

        public int Version
        {
            get
            {
                return this._LayoutMangerVersion;
            }
        }

        #endregion
        #endregion


    }
}
