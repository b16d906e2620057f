// Stand-in for DevComponents.DotNetBar: a bar that shows its items (menu, tool bar, status bar) or hosts dock pages.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class BarClosingEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }

    public delegate void BarClosingEventHandler(object sender, BarClosingEventArgs e);

    /// <summary>
    /// A bar. Item bars show their items in a tool strip (a menu strip for menu bars). A bar whose
    /// items are dock pages shows a caption, the selected page's control and a tab per page.
    /// </summary>
    public class Bar : Control, ISupportInitialize, IItemHost
    {
        private readonly SubItemsCollection m_Items;
        internal DotNetBarManager m_Owner;
        private ToolStrip m_Strip;
        private Panel m_Content;
        private BarCaption m_Caption;
        private ToolStrip m_Tabs;
        private bool m_Visible = true;
        private bool m_Initializing;
        private bool m_Dirty;
        private bool m_MenuBar;
        private eDockSide m_DockSide = eDockSide.None;
        private eLayoutType m_LayoutType = eLayoutType.Toolbar;
        private eGrabHandleStyle m_GrabHandleStyle = eGrabHandleStyle.None;
        private int m_SelectedDockTab = -1;
        private bool m_AlwaysDisplayDockTab;
        private bool m_ShowCaption;
        private bool m_ShowTabs;
        private readonly ColorScheme m_ColorScheme = new ColorScheme();

        public Bar()
        {
            m_Items = new SubItemsCollection(this);
            SetStyle(ControlStyles.ResizeRedraw, true);
        }

        public Bar(string BarCaption) : this()
        {
            Text = BarCaption;
        }

        protected override Size DefaultSize
        {
            get { return new Size(150, 25); }
        }

        public SubItemsCollection Items
        {
            get { return m_Items; }
        }

        public bool MenuBar
        {
            get { return m_MenuBar; }
            set { m_MenuBar = value; ItemsChanged(); }
        }

        public eLayoutType LayoutType
        {
            get { return m_LayoutType; }
            set { m_LayoutType = value; ItemsChanged(); }
        }

        /// <summary>The side of the manager's dock sites the bar sits on.</summary>
        public eDockSide DockSide
        {
            get { return m_DockSide; }
            set
            {
                eDockSide old = m_DockSide;
                m_DockSide = value;
                if (m_Owner != null) m_Owner.PlaceBar(this, old);
            }
        }

        public int DockLine { get; set; }
        public int DockOffset { get; set; }

        public eGrabHandleStyle GrabHandleStyle
        {
            get { return m_GrabHandleStyle; }
            set { m_GrabHandleStyle = value; ItemsChanged(); }
        }

        /// <summary>Index in Items of the dock page shown.</summary>
        public int SelectedDockTab
        {
            get { return m_SelectedDockTab; }
            set { m_SelectedDockTab = value; ItemsChanged(); }
        }

        public bool AlwaysDisplayDockTab
        {
            get { return m_AlwaysDisplayDockTab; }
            set { m_AlwaysDisplayDockTab = value; ItemsChanged(); }
        }

        public ColorScheme ColorScheme
        {
            get { return m_ColorScheme; }
        }

        /// <summary>
        /// These settings are only stored. Bar itself reads none of them except CanHide, which the
        /// caption's close box checks. So, unlike in DotNetBar, the docking, undocking, tear-off,
        /// customizing, stretching, anti-aliasing and auto-hide flags change nothing about how this
        /// bar is laid out, painted or dragged.
        /// </summary>
        public bool TabNavigation { get; set; }
        public bool Stretch { get; set; }
        public bool AntiAlias { get; set; }
        public bool CanHide { get; set; }
        public bool CanCustomize { get; set; } = true;
        public bool CanDockTop { get; set; } = true;
        public bool CanDockBottom { get; set; } = true;
        public bool CanDockLeft { get; set; } = true;
        public bool CanDockRight { get; set; } = true;
        public bool CanDockDocument { get; set; }
        public bool CanUndock { get; set; } = true;
        public bool CanTearOffTabs { get; set; } = true;
        public bool LockDockPosition { get; set; }
        public bool ThemeAware { get; set; }
        public int AutoHideAnimationTime { get; set; }
        /// <summary>
        /// In DotNetBar these shape how the docked bar looks. Here DockedBorderStyle,
        /// BackgroundImageAlpha and Style are only stored: Bar paints no border and applies no
        /// image alpha or style.
        /// </summary>
        public eBorderType DockedBorderStyle { get; set; }
        /// <summary>
        /// OnLayout always puts the dock tabs below the page area. So, unlike DotNetBar, a value
        /// other than Bottom has no effect.
        /// </summary>
        public eTabStripAlignment DockTabAlignment { get; set; } = eTabStripAlignment.Bottom;
        public byte BackgroundImageAlpha { get; set; } = 255;
        public eDotNetBarStyle Style { get; set; }
        /// <summary>
        /// OnLayout gives the strip or the page area the whole client rectangle, so these paddings
        /// add no space, unlike the inner padding they give in DotNetBar.
        /// </summary>
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingBottom { get; set; }

        /// <summary>Whether the bar is to be shown, whatever its parent shows.</summary>
        public new bool Visible
        {
            get { return m_Visible; }
            set { base.Visible = value; }
        }

        protected override void SetVisibleCore(bool value)
        {
            m_Visible = value;
            base.SetVisibleCore(value);
            DockSite site = Parent as DockSite;
            if (site != null) site.RecalcLayout();
        }

        /// <summary>Finds an item of this name at any depth, or null.</summary>
        public BaseItem GetItem(string ItemName)
        {
            foreach (BaseItem item in m_Items)
            {
                if (item.Name == ItemName) return item;
                BaseItem found = item.FindSubItem(ItemName);
                if (found != null) return found;
            }
            return null;
        }

        /// <summary>Rebuilds what the bar shows from its items.</summary>
        public void RecalcLayout()
        {
            if (!m_Initializing) Rebuild();
            PerformLayout();
            DockSite site = Parent as DockSite;
            if (site != null) site.RecalcLayout();
        }

        void ISupportInitialize.BeginInit()
        {
            m_Initializing = true;
        }

        void ISupportInitialize.EndInit()
        {
            m_Initializing = false;
            if (m_Dirty) RecalcLayout();
        }

        #region IItemHost

        void IItemHost.ItemsChanged()
        {
            ItemsChanged();
        }

        internal void ItemsChanged()
        {
            if (m_Initializing)
            {
                m_Dirty = true;
                return;
            }
            Rebuild();
            DockSite site = Parent as DockSite;
            if (site != null) site.RecalcLayout();
        }

        void IItemHost.ItemClicking(BaseItem item)
        {
        }

        void IItemHost.ItemClicked(BaseItem item)
        {
            if (m_Owner != null) m_Owner.OnItemClick(item);
        }

        DotNetBarManager IItemHost.Manager
        {
            get { return m_Owner; }
        }

        #endregion

        #region Showing items

        internal bool IsDockContainer
        {
            get
            {
                if (m_LayoutType == eLayoutType.DockContainer) return true;
                foreach (BaseItem item in m_Items)
                    if (item is DockContainerItem) return true;
                return false;
            }
        }

        /// <summary>The size the bar asks for in a dock site.</summary>
        internal Size DockedSize
        {
            get
            {
                if (IsDockContainer)
                {
                    DockContainerItem page = SelectedPage;
                    int width = page != null && page.Width > 0 ? page.Width : Width;
                    int height = page != null && page.Height > 0 ? page.Height : Height;
                    return new Size(width, height);
                }
                int stripHeight = 25;
                if (m_Strip != null)
                {
                    foreach (ToolStripItem view in m_Strip.Items)
                        if (view.Available) stripHeight = Math.Max(stripHeight, view.GetPreferredSize(Size.Empty).Height + view.Margin.Vertical + m_Strip.Padding.Vertical);
                }
                return new Size(Width, stripHeight);
            }
        }

        private DockContainerItem SelectedPage
        {
            get
            {
                if (m_SelectedDockTab >= 0 && m_SelectedDockTab < m_Items.Count) return m_Items[m_SelectedDockTab] as DockContainerItem;
                return null;
            }
        }

        private void Rebuild()
        {
            m_Dirty = false;
            SuspendLayout();
            if (IsDockContainer)
            {
                DropStrip();
                ShowPages();
            }
            else
            {
                DropPages();
                ShowItems();
            }
            ResumeLayout(true);
            Invalidate();
        }

        private void DropStrip()
        {
            if (m_Strip == null) return;
            Controls.Remove(m_Strip);
            m_Strip.Items.Clear();
            m_Strip.Dispose();
            m_Strip = null;
        }

        private void DropPages()
        {
            if (m_Content == null) return;
            // Page controls go back to the bar, so that they are not lost with the page area.
            while (m_Content.Controls.Count > 0) Controls.Add(m_Content.Controls[0]);
            Controls.Remove(m_Content);
            Controls.Remove(m_Caption);
            Controls.Remove(m_Tabs);
            m_Content.Dispose();
            m_Caption.Dispose();
            m_Tabs.Dispose();
            m_Content = null;
            m_Caption = null;
            m_Tabs = null;
        }

        private void ShowItems()
        {
            if (m_Strip != null && (m_Strip is MenuStrip) != m_MenuBar) DropStrip();
            if (m_Strip == null)
            {
                m_Strip = m_MenuBar ? new MenuStrip() : new ToolStrip();
                m_Strip.GripStyle = ToolStripGripStyle.Hidden;
                m_Strip.Dock = DockStyle.None;
                m_Strip.AutoSize = false;
                m_Strip.CanOverflow = true;
                Controls.Add(m_Strip);
            }
            m_Strip.SuspendLayout();
            m_Strip.Items.Clear();
            foreach (BaseItem item in m_Items)
            {
                if (item is DockContainerItem) continue;
                if (item.BeginGroup && m_Strip.Items.Count > 0) m_Strip.Items.Add(new ToolStripSeparator());
                m_Strip.Items.Add(item.GetView(m_MenuBar));
            }
            m_Strip.ResumeLayout(true);
        }

        private void ShowPages()
        {
            if (m_Content == null)
            {
                m_Content = new Panel();
                m_Caption = new BarCaption(this);
                m_Tabs = new ToolStrip();
                m_Tabs.GripStyle = ToolStripGripStyle.Hidden;
                m_Tabs.Dock = DockStyle.None;
                m_Tabs.AutoSize = false;
                Controls.Add(m_Content);
                Controls.Add(m_Caption);
                Controls.Add(m_Tabs);
            }
            int visiblePages = 0;
            int firstVisible = -1;
            for (int i = 0; i < m_Items.Count; i++)
            {
                DockContainerItem page = m_Items[i] as DockContainerItem;
                if (page == null || !page.Visible) continue;
                visiblePages++;
                if (firstVisible < 0) firstVisible = i;
            }
            DockContainerItem selected = SelectedPage;
            if (selected == null || !selected.Visible) m_SelectedDockTab = firstVisible;

            // Controls of pages no longer in the bar leave it.
            for (int i = m_Content.Controls.Count - 1; i >= 0; i--)
            {
                Control control = m_Content.Controls[i];
                if (!IsPageControl(control)) m_Content.Controls.Remove(control);
            }
            m_Tabs.Items.Clear();
            for (int i = 0; i < m_Items.Count; i++)
            {
                DockContainerItem page = m_Items[i] as DockContainerItem;
                if (page == null) continue;
                bool shown = i == m_SelectedDockTab;
                if (page.Control != null)
                {
                    // Mono parks the window of a control moved into a panel that has no window yet and puts it back only
                    // if the control is shown when the panel is (a page hidden then stayed off screen): the panel's window first.
                    if (page.Control.Parent != m_Content && page.Control.IsHandleCreated) m_Content.Handle.ToString();
                    if (page.Control.Parent != m_Content) m_Content.Controls.Add(page.Control);
                    page.Control.Dock = DockStyle.Fill;
                    page.Control.Visible = shown;
                }
                if (!page.Visible) continue;
                ToolStripButton tab = new ToolStripButton(page.Text, page.Image);
                tab.Checked = shown;
                tab.Tag = i;
                tab.Click += Tab_Click;
                m_Tabs.Items.Add(tab);
            }
            m_ShowTabs = visiblePages > 1 || m_AlwaysDisplayDockTab;
            m_ShowCaption = m_GrabHandleStyle == eGrabHandleStyle.Caption;
            m_Tabs.Visible = m_ShowTabs;
            m_Caption.Visible = m_ShowCaption;
            m_Caption.Invalidate();
        }

        private bool IsPageControl(Control control)
        {
            foreach (BaseItem item in m_Items)
            {
                DockContainerItem page = item as DockContainerItem;
                if (page != null && page.Control == control) return true;
            }
            return false;
        }

        private void Tab_Click(object sender, EventArgs e)
        {
            SelectedDockTab = (int)((ToolStripItem)sender).Tag;
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (m_Caption != null) m_Caption.Invalidate();
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            // A page control added straight to the bar goes inside the page area.
            if (m_Content != null && IsPageControl(e.Control)) ItemsChanged();
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            Rectangle r = ClientRectangle;
            if (m_Strip != null) m_Strip.Bounds = r;
            if (m_Content != null)
            {
                if (m_ShowCaption)
                {
                    int height = Font.Height + 6;
                    m_Caption.Bounds = new Rectangle(r.X, r.Y, r.Width, height);
                    r.Y += height;
                    r.Height -= height;
                }
                if (m_ShowTabs)
                {
                    int height = m_Tabs.GetPreferredSize(Size.Empty).Height;
                    m_Tabs.Bounds = new Rectangle(r.X, r.Bottom - height, r.Width, height);
                    r.Height -= height;
                }
                m_Content.Bounds = new Rectangle(r.X, r.Y, r.Width, Math.Max(0, r.Height));
            }
        }

        /// <summary>The user closes the bar from its caption.</summary>
        internal void CloseByUser()
        {
            BarClosingEventArgs e = new BarClosingEventArgs();
            if (m_Owner != null) m_Owner.OnBarClosing(this, e);
            if (!e.Cancel) Visible = false;
        }

        #endregion

        /// <summary>
        /// The caption of a docking window, with a close box when the bar can be hidden.
        /// </summary>
        private class BarCaption : Control
        {
            private readonly Bar m_Bar;

            public BarCaption(Bar bar)
            {
                m_Bar = bar;
                SetStyle(ControlStyles.ResizeRedraw, true);
            }

            private Rectangle CloseBox
            {
                get { return new Rectangle(Width - Height, 0, Height, Height); }
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                using (Brush back = new SolidBrush(m_Bar.ColorScheme.BarCaptionBackground))
                    e.Graphics.FillRectangle(back, ClientRectangle);
                Rectangle text = new Rectangle(4, 0, Width - (m_Bar.CanHide ? Height : 0) - 4, Height);
                TextRenderer.DrawText(e.Graphics, m_Bar.Text, m_Bar.Font, text, m_Bar.ColorScheme.BarCaptionText,
                    TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
                if (m_Bar.CanHide)
                    TextRenderer.DrawText(e.Graphics, "x", m_Bar.Font, CloseBox, m_Bar.ColorScheme.BarCaptionText,
                        TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter);
            }

            protected override void OnMouseClick(MouseEventArgs e)
            {
                base.OnMouseClick(e);
                if (m_Bar.CanHide && e.Button == MouseButtons.Left && CloseBox.Contains(e.Location)) m_Bar.CloseByUser();
            }
        }
    }
}
