/*
 * A user control with a header list on the left and a panel on the right. AddTab wraps each
 * TabStandard in a SkinTabItem group and routes its clicks to the TemplateAppEngine that the
 * constructor creates. SelectTab places the chosen tab control in TabHost and marks the matching
 * header as selected. SetTabConsistence marks each header consistent or not by changing its image.
 * GetResult and CheckConsistence forward to the engine, and Start hands the engine the set of tabs
 * to work with.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls {

    internal class TemplateAppUIManager : UserControl {

        /// <summary>
        /// These values are indexes into ilMain, set as ImageIndex on header groups; None (-1)
        /// means the header shows no image.
        /// </summary>
        private enum Icon {
            None = -1,
            Fail = 0,
            SchedulerTab = 1,
            SummaryTab = 2
        }

        private BorderStyle mBorderStyle = BorderStyle.Fixed3D;
        private Color mTextColor = Color.Red;
        private Color mAmbientColor = Color.SkyBlue;
        private TemplateAppEngine mEngine;
        /// <summary>
        /// When this stays null, headers mark an inconsistent tab with ilMain image Fail instead of
        /// a custom bitmap.
        /// </summary>
        private System.Drawing.Icon mInconsistentIcon = null;
        private Font mTabHeaderFont;
        private System.Windows.Forms.Panel TabHost;
        private System.Windows.Forms.ImageList ilMain;
        private System.ComponentModel.IContainer components;

        internal TemplateAppUIManager() {
            // UserPaint with double buffering lets OnPaint draw its own borders without flicker,
            // and ResizeRedraw repaints the whole control on resize so the border follows the new
            // size.
            SetStyle(ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
            InitializeComponent();
            // The engine is created after InitializeComponent, so TabList and TabHost already
            // exist when the engine is given this control.
            mEngine = new TemplateAppEngine(this);
        }

        protected override void Dispose(bool disposing) {
            if (disposing) {
                if (components != null) {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        protected override void OnPaint(PaintEventArgs e) {
            base.OnPaint(e);

            // The border rectangle is one pixel smaller than the control because a frame drawn at
            // Width or Height would fall outside it; for the 786x384 design size it spans 0,0 to
            // 785,383. BorderStyle.None draws no outer border.
            switch (mBorderStyle) {
                case BorderStyle.FixedSingle:
                    Rectangle simpleRect = new Rectangle(0, 0, this.Width - 1, this.Height - 1);
                    ControlPaint.DrawBorder(e.Graphics, simpleRect, ForeColor, ButtonBorderStyle.Solid);
                    break;
                case BorderStyle.Fixed3D:
                    Rectangle rectToInflate = new Rectangle(0, 0, this.Width - 1, this.Height - 1);
                    ControlPaint.DrawBorder3D(e.Graphics, rectToInflate);
                    break;
            }
            // This extra 3D frame surrounds the header list, grown by 2 pixels on each side:
            // bounds 0,0,204,384 become -2,-2,208,388, so its left and top edges lie outside the
            // control.
            Rectangle rect = Rectangle.Inflate(TabList.Bounds, 2, 2);
            ControlPaint.DrawBorder3D(e.Graphics, rect);
        }

        private ExplorerBar TabList;

        /// <summary>
        /// In the designer layout the list takes x 0 to 204 and the host panel starts at x 205. The
        /// host is anchored on all four sides, so it takes up horizontal growth, while the list
        /// stretches only vertically. Group images and item images share ilMain.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TemplateAppUIManager));
            this.ilMain = new System.Windows.Forms.ImageList(this.components);
            this.TabHost = new System.Windows.Forms.Panel();
            this.TabList = new DevComponents.DotNetBar.ExplorerBar();
            ((System.ComponentModel.ISupportInitialize)(this.TabList)).BeginInit();
            this.SuspendLayout();
            // 
            // ilMain
            // 
            this.ilMain.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilMain.ImageStream")));
            this.ilMain.TransparentColor = System.Drawing.Color.Transparent;
            this.ilMain.Images.SetKeyName(0, "");
            this.ilMain.Images.SetKeyName(1, "");
            this.ilMain.Images.SetKeyName(2, "");
            // 
            // TabHost
            // 
            this.TabHost.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TabHost.Location = new System.Drawing.Point(205, 0);
            this.TabHost.Name = "SkinHost";
            this.TabHost.Size = new System.Drawing.Size(580, 384);
            this.TabHost.TabIndex = 1;
            // 
            // TabList
            // 
            this.TabList.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.TabList.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.TabList.BackColor = System.Drawing.SystemColors.Control;
                this.TabList.BackStyle.BackColor2 = System.Drawing.Color.Gainsboro;
                this.TabList.BackStyle.BackColorGradientAngle = 90;
                this.TabList.BackStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemBackground;
            this.TabList.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
            this.TabList.GroupImages = this.ilMain;
            this.TabList.GroupSpacing = 3;
            this.TabList.Images = this.ilMain;
            this.TabList.Location = new System.Drawing.Point(0, 0);
            this.TabList.Name = "TabList";
            this.TabList.Size = new System.Drawing.Size(204, 384);
            this.TabList.TabIndex = 2;
            this.TabList.Text = "explorerBar1";
            // 
            // TemplateAppUIManager
            // 
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.TabList);
            this.Controls.Add(this.TabHost);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "TemplateAppUIManager";
            this.Size = new System.Drawing.Size(786, 384);
            ((System.ComponentModel.ISupportInitialize)(this.TabList)).EndInit();
            this.ResumeLayout(false);
        }

        [Description("Control what type of borderstyle control should have")]
        [DefaultValue(typeof(BorderStyle), "BorderStyle.Fixe3D")]
        public BorderStyle BorderStyle {
            get {
                return mBorderStyle;
            }
            // Invalidate forces OnPaint to run again, so the new border style appears at once.
            set {
                mBorderStyle = value;
                Invalidate();
            }
        }

        [Description("Tabs text forecolor and tab header forecolor")]
        [Category("Appearance")]
        public Color TextColor {
            get {
                return mTextColor;
            }
            set {
                mTextColor = value;
                UpdateTextColor();
            }
        }

        [Description("Ambient color")]
        [Category("Appearance")]
        public Color AmbientColor {
            get {
                return mAmbientColor;
            }
            // The list background takes this color, and RecalcLayout makes the list redraw with
            // it.
            set {
                mAmbientColor = value;
                TabList.BackStyle.BackColor = value;
                TabList.RecalcLayout();
                UpdateAmbientColor();
            }
        }

        [Category("Appearance")]
        [Description("Header font")]
        public Font TabHeaderFont {
            get {
                return mTabHeaderFont;
            }
            set {
                mTabHeaderFont = value;
                UpdateTabtHeaderFont();
            }
        }
        
        /// <summary>
        /// The icon is read only when AddTab builds a header, so changing it later does not affect
        /// headers that already exist.
        /// </summary>
        [Description("Icon displayed when tab is not consistent")]
        [Category("Appearance")]
        public System.Drawing.Icon NotConsistentIcon {
            get {
                return mInconsistentIcon;
            }
            set {
                mInconsistentIcon = value;
            }
        }

        #region Internal functions

        /// <summary>
        /// Collect data from active tab
        /// </summary>
        internal IApplicationSelectorResult GetResult() {
            // The result comes from whichever tab the engine currently holds as active.
            return mEngine.ActiveTab.GetResult();
        }

        /// <summary>
        /// Starts skin manager engine
        /// </summary>
        /// <param name="b">Set of tabs</param>
        internal void Start(TabContainerBase b) {
            mEngine.InitEngine(b);
        }

        /// <summary>
        /// Checks consistence on all active and visible tabs
        /// </summary>
        /// <returns>
        /// True	All active and visible tabs are consistent
        /// False   At least one tab is not consistent
        /// </returns>
        internal bool CheckConsistence() {
            return mEngine.CheckConsistence();
        }

        internal TabContainerBase TabContainer { get { return mEngine.TabContainer; } }

        internal void AddTab(object tab) {
            // Only TabStandard objects get a header. Any other object, including null, leaves
            // skTab null and throws ApplicationException. Each header's Click is routed through
            // TabClicked to the engine.
            SkinTabItem skTab = null;

            if (tab is TabStandard) skTab = new SkinTabItem(tab as TabStandard, NotConsistentIcon);
            if (skTab != null) {
                skTab.Click += new EventHandler(TabClicked);
                TabList.Groups.Add(skTab);
            } else throw new ApplicationException("SkinManager.AddTab has received an unknow tab type.");
        }

        /// <summary>
        /// Clears content
        /// </summary>
        internal void Clear() {
            // Both the headers and the hosted tab control are removed, inside one suspended
            // layout, so the control lays out once at the end.
            SuspendLayout();
            TabList.Groups.Clear();
            TabList.RecalcLayout();
            TabHost.Controls.Clear();
            ResumeLayout();
        }

        /// <summary>
        /// Activates tab and show it in Tab Host zone
        /// </summary>
        internal void SelectTab(UserControl tab) {
            // A null tab selects the first header when there is one; with no headers the call does
            // nothing.
            if (tab == null) {
                if (TabList.Groups.Count > 0) {
                    SetActiveTab(null);
                }
            } else {
                SuspendLayout();
                // The panel shows one tab at a time, so the previous one is removed first. The
                // next line reaches RefreshData through an as-cast, so a non-null tab must be a
                // TabStandard.
                TabHost.Controls.Clear();
                (tab as TabStandard).RefreshData();
                tab.Location = new Point(0, 0);
                tab.Size = TabHost.Size;
                tab.Dock = DockStyle.Fill;
                tab.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
                TabHost.Controls.Add((Control)tab);
                // The header whose Tab is this control is highlighted and expanded, and all other
                // headers are collapsed.
                SetActiveTab(tab);
                ResumeLayout();
            }
        }

        /// <summary>
        /// Select tab if tab name is valid
        /// </summary>
        /// <param name="tab"></param>
        internal void TrySelectTab(UserControl tab) {
            // Controls that are not TabStandard are ignored. A TabStandard with no matching header
            // falls back to SelectTab(null), which picks the first header.
            if (tab is TabStandard) {
                foreach (SkinTabItem skTab in TabList.Groups) {
                    if (tab == skTab.Tab) {
                        SelectTab(skTab.Tab);
                        System.Console.WriteLine(skTab.Tab.Name);
                        return;
                    }
                }                
                SelectTab(null);
            }
        }

        /// <summary>
        /// Removes all elements from tab list
        /// </summary>
        internal void ClearTabList() {
            // Unlike Clear, this leaves the hosted tab in TabHost and does not recalculate the
            // list layout.
            TabList.Groups.Clear();
        }

        /// <summary>
        /// Control layout in Tab List
        /// </summary>
        internal bool FreezeTabList {
            // The property is write-only. True suspends list layout; false resumes it, reapplies
            // the appearance hooks and recalculates. Callers should pair each true with a later
            // false.
            set {
                if (value) {
                    TabList.SuspendLayout();
                } else {
                    TabList.ResumeLayout();
                    UpdateAmbientColor();
                    UpdateTextColor();
                    UpdateTabtHeaderFont();
                    TabList.RecalcLayout();
                }
            }
        }

        /// <summary>
        /// Sets tab consistence status
        /// </summary>
        /// <param name="tab">Tab to set property</param>
        /// <param name="status">Status of consistence</param>
        internal void SetTabConsistence(UserControl tab, bool status) {
            SkinTabItem skTab;

            // Every header whose Tab is the given control is updated. An unknown tab changes
            // nothing, but the layout is still recalculated.
            foreach (ExplorerBarGroupItem item in TabList.Groups) {
                if (tab is TabStandard && item is SkinTabItem) {
                    skTab = (SkinTabItem)item;
                    if (skTab.Tab == tab) skTab.IsConsistent = status;
                }
            }
            TabList.RecalcLayout();
        }

        #endregion

        /// <summary>
        /// Code to manage when an exception is shown during checking conditions
        /// </summary>
        /// <param name="sender">Object that launched the exception</param>
        /// <param name="e">Information from exception</param>
        internal virtual void OnConditionsError(object sender, Exception e) { }

        /// <summary>
        /// Code to manage when an exception is shown during writing to Ambient.Property file
        /// </summary>
        /// <param name="sender">Object that launched the exception</param>
        /// <param name="e">Information from exception</param>
        internal virtual void OnWriteFailed(object sender, Exception e) { }

        /// <summary>
        /// Code to manage when an exception is shown during reading Ambient.Property file
        /// </summary>
        /// <param name="sender">Object that launched the exception</param>
        /// <param name="e">Information from exception</param>
        internal virtual void OnReadFailed(object sender, Exception e) { }

        #region SKTabItem

        /// <summary>
        /// Item to show in Tab list panel
        /// </summary>
        internal class SkinTabItem : ExplorerBarGroupItem {

            private UserControl mTab;
            private bool mSelected;
            private Image mInconsistentIcon = null;

            internal SkinTabItem(TabStandard skTab, System.Drawing.Icon inconsistentIcon) {
                mTab = skTab;
                // The icon is converted to a bitmap once, from its handle, and reused each time
                // the header is marked inconsistent.
                if (inconsistentIcon != null) mInconsistentIcon = System.Drawing.Bitmap.FromHicon(inconsistentIcon.Handle);
                // The header text is the tab's Name. When Details is not null it is added as a
                // sub-item, which shows only while the group is expanded.
                Text = skTab.Tab.Name;
                // Expansion is controlled only by Selected, never by user clicks on the header.
                ExpandButtonVisible = false;
                AutoExpand = false;
                HeaderExpands = false;
                // New headers start as consistent, with no image.
                IsConsistent = true;
                if (skTab.Tab.Details != null) {
                    ButtonItem details = BuildTabContents(skTab.Tab.Details);
                    SubItems.Add(details);
                }
            }

            private ButtonItem BuildTabContents(string text) {
                // The button is disabled and has no hot tracking or hand cursor, so it behaves as
                // a read-only line of text.
                return new ButtonItem("content", text) {
                                                           ButtonStyle   = eButtonStyle.ImageAndText,
                                                           Cursor        = Cursors.Default,
                                                           Enabled       = false,
                                                           ForeColor     = Color.FromArgb(33, 93, 198),
                                                           HotFontUnderline = false,
                                                           HotTrackingStyle = DevComponents.DotNetBar.eHotTrackingStyle.None,
                                                           AutoExpand = false
                                                       };
            }

            internal UserControl Tab {
                get {
                    return mTab;
                }
            }

            internal bool Selected {
                get {
                    return mSelected;
                }
                set {
                    // Any exception from changing the style or expansion is swallowed, and
                    // mSelected is stored either way.
                    try {
                        if (value) {
                            StockStyle = eExplorerBarStockStyle.BlueSpecial;
                            Expanded = true;
                        } else {
                            StockStyle = eExplorerBarStockStyle.Blue;
                            Expanded = false;
                        }
                    } catch { }
                    mSelected = value;
                }
            }

            /// <summary>
            /// There are two modes. With a custom icon, consistent means Image is null. Without
            /// one, ImageIndex is -1 (None) or 0 (Fail). For example, setting false with no icon
            /// sets ImageIndex to 0, and the getter then returns false because 0 is not -1.
            /// </summary>
            internal bool IsConsistent {
                set {
                    if (mInconsistentIcon != null) {
                        if (value) Image = null; else Image = mInconsistentIcon;
                    } else {
                        // mTab is always assigned from a TabStandard in the constructor, so this
                        // check holds for every header.
                        if (Tab is TabStandard) ImageIndex = value ? -1 : (int)Icon.Fail;
                    }
                }
                get {
                    if (mInconsistentIcon != null) {
                        return Image == null;
                    } else return ImageIndex == (int)Icon.None;
                }
            }
        }

        #endregion

        private void TabClicked(object sender, EventArgs e) {
            // Senders other than a SkinTabItem are ignored. Selection goes through the engine
            // rather than calling SelectTab directly.
            SkinTabItem tab = sender as SkinTabItem;
            if (tab != null) {
                mEngine.SelectTab(tab.Tab);
            }
        }

        /// <summary>
        /// Set item as active to be shown
        /// </summary>
        private void SetActiveTab(UserControl tab) {
            // For null, the first header is marked selected and the engine is asked to select its
            // tab. This path returns early without clearing Selected on the other headers.
            if (tab == null) {
                if (TabList.Groups.Count == 0) return;
                SkinTabItem skTab = TabList.Groups[0] as SkinTabItem;
                if (skTab != null) {
                    skTab.Selected = true;
                    mEngine.SelectTab(skTab.Tab);
                    return;
                }
            }
            // Each header is selected only when its Tab is the given control, so all non-matching
            // headers become collapsed with the Blue style.
            foreach (SkinTabItem skTab in TabList.Groups) {
                skTab.Selected = skTab.Tab == tab;
            }
        }

        /// <summary>
        /// Called from the TextColor setter and when FreezeTabList is set to false.
        /// </summary>
        private void UpdateTextColor() {

        }

        /// <summary>
        /// Called from the AmbientColor setter after the list background changes, and when
        /// FreezeTabList is set to false.
        /// </summary>
        private void UpdateAmbientColor() {

        }

        /// <summary>
        /// Called from the TabHeaderFont setter and when FreezeTabList is set to false.
        /// </summary>
        private void UpdateTabtHeaderFont() {
        }

    }
}
