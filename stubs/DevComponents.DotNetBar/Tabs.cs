// Stand-in for DevComponents.DotNetBar: tab strip, tab items, tab control and its panels.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class TabStripTabChangedEventArgs : EventArgs
    {
        public TabStripTabChangedEventArgs(TabItem newTab)
        {
            NewTab = newTab;
        }

        public TabItem NewTab { get; private set; }
    }

    public class TabStripTabMovedEventArgs : EventArgs
    {
        public TabStripTabMovedEventArgs(TabItem tab, int oldIndex, int newIndex)
        {
            Tab = tab;
            OldIndex = oldIndex;
            NewIndex = newIndex;
        }

        public TabItem Tab { get; private set; }
        public int OldIndex { get; private set; }
        public int NewIndex { get; private set; }
        public bool Cancel { get; set; }
    }

    /// <summary>
    /// A tab of a tab strip. Selecting it shows its attached control and hides the others'.
    /// </summary>
    [ToolboxItem(false), DesignTimeVisible(false)]
    public class TabItem : Component
    {
        private string m_Text = "";
        private bool m_Visible = true;
        private Control m_AttachedControl;
        private Icon m_Icon;
        private Image m_IconImage;
        private Image m_Image;
        internal TabStrip m_Parent;

        public TabItem() { }

        public TabItem(IContainer container) : this()
        {
            if (container != null) container.Add(this);
        }

        public string Name { get; set; } = "";
        public object Tag { get; set; }
        /// <summary>Any value the program keeps with the tab.</summary>
        public object ItemData { get; set; }
        public eTabItemColor PredefinedColor { get; set; }
        public Rectangle CloseButtonBounds { get; set; }

        public string Text
        {
            get { return m_Text; }
            set { m_Text = value ?? ""; Refresh(); }
        }

        public bool Visible
        {
            get { return m_Visible; }
            set
            {
                m_Visible = value;
                if (m_Parent != null) m_Parent.TabVisibilityChanged(this);
            }
        }

        public Control AttachedControl
        {
            get { return m_AttachedControl; }
            set
            {
                m_AttachedControl = value;
                TabControlPanel panel = value as TabControlPanel;
                if (panel != null && panel.TabItem != this) panel.TabItem = this;
                if (m_Parent != null) m_Parent.ShowSelected();
            }
        }

        public Icon Icon
        {
            get { return m_Icon; }
            set { m_Icon = value; m_IconImage = value != null ? value.ToBitmap() : null; Refresh(); }
        }

        public Image Image
        {
            get { return m_Image; }
            set { m_Image = value; Refresh(); }
        }

        internal Image DisplayImage
        {
            get { return m_Image ?? m_IconImage; }
        }

        public TabStrip Parent
        {
            get { return m_Parent; }
        }

        public override string ToString()
        {
            return m_Text;
        }

        private void Refresh()
        {
            if (m_Parent != null) m_Parent.Refresh();
        }
    }

    public class TabsCollection : IEnumerable<TabItem>
    {
        private readonly List<TabItem> m_List = new List<TabItem>();
        private readonly TabStrip m_Owner;

        internal TabsCollection(TabStrip owner)
        {
            m_Owner = owner;
        }

        public int Count
        {
            get { return m_List.Count; }
        }

        public TabItem this[int index]
        {
            get { return m_List[index]; }
        }

        /// <summary>The tab of this name, or null.</summary>
        public TabItem this[string name]
        {
            get
            {
                foreach (TabItem tab in m_List)
                    if (tab.Name == name) return tab;
                return null;
            }
        }

        public int Add(TabItem tab)
        {
            m_List.Add(tab);
            tab.m_Parent = m_Owner;
            m_Owner.TabsChanged();
            return m_List.Count - 1;
        }

        public void Insert(int index, TabItem tab)
        {
            m_List.Insert(index, tab);
            tab.m_Parent = m_Owner;
            m_Owner.TabsChanged();
        }

        public void Remove(TabItem tab)
        {
            if (tab == null || !m_List.Remove(tab)) return;
            tab.m_Parent = null;
            if (tab.AttachedControl != null) tab.AttachedControl.Visible = false;
            m_Owner.TabsChanged();
        }

        public void RemoveAt(int index)
        {
            Remove(m_List[index]);
        }

        public void Clear()
        {
            foreach (TabItem tab in m_List) tab.m_Parent = null;
            m_List.Clear();
            m_Owner.TabsChanged();
        }

        public bool Contains(TabItem tab)
        {
            return m_List.Contains(tab);
        }

        public int IndexOf(TabItem tab)
        {
            return m_List.IndexOf(tab);
        }

        internal void Move(int oldIndex, int newIndex)
        {
            TabItem tab = m_List[oldIndex];
            m_List.RemoveAt(oldIndex);
            m_List.Insert(newIndex, tab);
        }

        public IEnumerator<TabItem> GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_List.GetEnumerator();
        }
    }

    /// <summary>
    /// A row of tabs. A click selects a tab; with CanReorderTabs a tab can be dragged to another place.
    /// </summary>
    public class TabStrip : Control, ISupportInitialize
    {
        public delegate void SelectedTabChangedEventHandler(object sender, TabStripTabChangedEventArgs e);
        public delegate void TabMovedEventHandler(object sender, TabStripTabMovedEventArgs e);

        private readonly TabsCollection m_Tabs;
        private TabItem m_SelectedTab;
        private Font m_SelectedTabFont;
        private readonly TabColorScheme m_ColorScheme = new TabColorScheme();
        private readonly List<KeyValuePair<TabItem, Rectangle>> m_TabBounds = new List<KeyValuePair<TabItem, Rectangle>>();
        private TabItem m_DragTab;

        public event SelectedTabChangedEventHandler SelectedTabChanged;
        public event TabMovedEventHandler TabMoved;
        /// <summary>Raised before the attached control of the newly selected tab is shown.</summary>
        public event EventHandler BeforeTabDisplay;

        public TabStrip()
        {
            m_Tabs = new TabsCollection(this);
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
        }

        protected override Size DefaultSize
        {
            get { return new Size(200, 25); }
        }

        public TabsCollection Tabs
        {
            get { return m_Tabs; }
        }

        public TabColorScheme ColorScheme
        {
            get { return m_ColorScheme; }
        }

        public Font SelectedTabFont
        {
            get { return m_SelectedTabFont ?? Font; }
            set { m_SelectedTabFont = value; Invalidate(); }
        }

        /// <summary>
        /// Style, TabAlignment and TabLayoutType are only stored in this stub: its painting and
        /// hit-testing always put the visible tabs in one left-to-right row with a single look,
        /// whatever these hold, unlike DotNetBar, which changes the tabs' appearance, edge and
        /// layout by them.
        /// </summary>
        public eTabStripStyle Style { get; set; }
        public eTabStripAlignment TabAlignment { get; set; } = eTabStripAlignment.Top;
        public eTabLayoutType TabLayoutType { get; set; }
        public bool CanReorderTabs { get; set; } = true;
        /// <summary>
        /// This stub only stores the flag: it never draws a close button and never sets a tab's
        /// CloseButtonBounds, unlike DotNetBar, which shows a close button on the tabs when this is
        /// true.
        /// </summary>
        public bool CloseButtonVisible { get; set; }
        public bool ShowFocusRectangle { get; set; }
        public bool ShowMdiChildIcon { get; set; }
        public bool AutoHideSystemBox { get; set; } = true;

        public TabItem SelectedTab
        {
            get { return m_SelectedTab; }
            set { Select(value); }
        }

        public int SelectedTabIndex
        {
            get { return m_SelectedTab == null ? -1 : m_Tabs.IndexOf(m_SelectedTab); }
            set { Select(value >= 0 && value < m_Tabs.Count ? m_Tabs[value] : null); }
        }

        void ISupportInitialize.BeginInit() { }

        void ISupportInitialize.EndInit()
        {
            ShowSelected();
        }

        private void Select(TabItem tab)
        {
            if (tab == m_SelectedTab) return;
            m_SelectedTab = tab;
            if (tab != null && BeforeTabDisplay != null) BeforeTabDisplay(this, EventArgs.Empty);
            ShowSelected();
            Invalidate();
            if (SelectedTabChanged != null) SelectedTabChanged(this, new TabStripTabChangedEventArgs(tab));
        }

        /// <summary>Shows the selected tab's attached control and hides the others'.</summary>
        internal void ShowSelected()
        {
            foreach (TabItem tab in m_Tabs)
            {
                if (tab.AttachedControl == null) continue;
                tab.AttachedControl.Visible = tab == m_SelectedTab;
            }
        }

        internal void TabsChanged()
        {
            if (m_SelectedTab != null && !m_Tabs.Contains(m_SelectedTab)) m_SelectedTab = null;
            if (m_SelectedTab == null) Select(FirstVisible());
            else ShowSelected();
            Invalidate();
        }

        internal void TabVisibilityChanged(TabItem tab)
        {
            if (tab == m_SelectedTab && !tab.Visible) Select(FirstVisible());
            else if (m_SelectedTab == null && tab.Visible) Select(tab);
            Invalidate();
        }

        private TabItem FirstVisible()
        {
            foreach (TabItem tab in m_Tabs)
                if (tab.Visible) return tab;
            return null;
        }

        private void MeasureTabs(Graphics g)
        {
            m_TabBounds.Clear();
            int x = 2;
            foreach (TabItem tab in m_Tabs)
            {
                if (!tab.Visible) continue;
                Font font = tab == m_SelectedTab ? SelectedTabFont : Font;
                int width = TextRenderer.MeasureText(g, tab.Text, font).Width + 12;
                if (tab.DisplayImage != null) width += 20;
                m_TabBounds.Add(new KeyValuePair<TabItem, Rectangle>(tab, new Rectangle(x, 1, width, Height - 2)));
                x += width + 1;
            }
        }

        private TabItem TabAt(Point p)
        {
            foreach (KeyValuePair<TabItem, Rectangle> pair in m_TabBounds)
                if (pair.Value.Contains(p)) return pair.Key;
            return null;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (Brush back = new SolidBrush(m_ColorScheme.TabBackground)) e.Graphics.FillRectangle(back, ClientRectangle);
            MeasureTabs(e.Graphics);
            foreach (KeyValuePair<TabItem, Rectangle> pair in m_TabBounds)
            {
                TabItem tab = pair.Key;
                Rectangle r = pair.Value;
                bool selected = tab == m_SelectedTab;
                using (Brush brush = new SolidBrush(selected ? m_ColorScheme.TabItemSelectedBackground : m_ColorScheme.TabItemBackground))
                    e.Graphics.FillRectangle(brush, r);
                e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                Rectangle text = r;
                Image image = tab.DisplayImage;
                if (image != null)
                {
                    e.Graphics.DrawImage(image, new Rectangle(r.X + 4, r.Y + (r.Height - 16) / 2, 16, 16));
                    text = new Rectangle(r.X + 20, r.Y, r.Width - 20, r.Height);
                }
                TextRenderer.DrawText(e.Graphics, tab.Text, selected ? SelectedTabFont : Font, text,
                    selected ? m_ColorScheme.TabItemSelectedText : m_ColorScheme.TabItemText,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) return;
            TabItem tab = TabAt(e.Location);
            m_DragTab = tab;
            if (tab != null) Select(tab);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (!CanReorderTabs || m_DragTab == null || e.Button != MouseButtons.Left) return;
            TabItem over = TabAt(e.Location);
            if (over == null || over == m_DragTab) return;
            int oldIndex = m_Tabs.IndexOf(m_DragTab);
            int newIndex = m_Tabs.IndexOf(over);
            TabStripTabMovedEventArgs moved = new TabStripTabMovedEventArgs(m_DragTab, oldIndex, newIndex);
            if (TabMoved != null) TabMoved(this, moved);
            if (moved.Cancel)
            {
                m_DragTab = null;
                return;
            }
            m_Tabs.Move(oldIndex, newIndex);
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            m_DragTab = null;
        }
    }

    /// <summary>
    /// Tabs over a set of panels: the panel of the selected tab fills the rest of the control.
    /// </summary>
    public class TabControl : Control, ISupportInitialize
    {
        private readonly TabStrip m_TabStrip;

        public event TabStrip.SelectedTabChangedEventHandler SelectedTabChanged;
        public event TabStrip.TabMovedEventHandler TabMoved;
        public event EventHandler BeforeTabDisplay;

        public TabControl()
        {
            m_TabStrip = new TabStrip();
            m_TabStrip.SelectedTabChanged += delegate (object sender, TabStripTabChangedEventArgs e)
            {
                PerformLayout();
                if (SelectedTabChanged != null) SelectedTabChanged(this, e);
            };
            m_TabStrip.TabMoved += delegate (object sender, TabStripTabMovedEventArgs e)
            {
                if (TabMoved != null) TabMoved(this, e);
            };
            m_TabStrip.BeforeTabDisplay += delegate (object sender, EventArgs e)
            {
                if (BeforeTabDisplay != null) BeforeTabDisplay(this, e);
            };
            Controls.Add(m_TabStrip);
        }

        protected override Size DefaultSize
        {
            get { return new Size(200, 100); }
        }

        public TabsCollection Tabs
        {
            get { return m_TabStrip.Tabs; }
        }

        public TabItem SelectedTab
        {
            get { return m_TabStrip.SelectedTab; }
            set { m_TabStrip.SelectedTab = value; }
        }

        public int SelectedTabIndex
        {
            get { return m_TabStrip.SelectedTabIndex; }
            set { m_TabStrip.SelectedTabIndex = value; }
        }

        public Font SelectedTabFont
        {
            get { return m_TabStrip.SelectedTabFont; }
            set { m_TabStrip.SelectedTabFont = value; }
        }

        public eTabStripStyle Style
        {
            get { return m_TabStrip.Style; }
            set { m_TabStrip.Style = value; }
        }

        public eTabStripAlignment TabAlignment
        {
            get { return m_TabStrip.TabAlignment; }
            set { m_TabStrip.TabAlignment = value; PerformLayout(); }
        }

        public eTabLayoutType TabLayoutType
        {
            get { return m_TabStrip.TabLayoutType; }
            set { m_TabStrip.TabLayoutType = value; }
        }

        public bool CanReorderTabs
        {
            get { return m_TabStrip.CanReorderTabs; }
            set { m_TabStrip.CanReorderTabs = value; }
        }

        public bool AutoHideSystemBox
        {
            get { return m_TabStrip.AutoHideSystemBox; }
            set { m_TabStrip.AutoHideSystemBox = value; }
        }

        public TabColorScheme ColorScheme
        {
            get { return m_TabStrip.ColorScheme; }
        }

        public bool ThemeAware { get; set; }

        void ISupportInitialize.BeginInit() { }

        void ISupportInitialize.EndInit()
        {
            m_TabStrip.ShowSelected();
            PerformLayout();
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            m_TabStrip.ShowSelected();
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            int height = Font.Height + 10;
            Rectangle page;
            if (TabAlignment == eTabStripAlignment.Bottom)
            {
                m_TabStrip.Bounds = new Rectangle(0, ClientSize.Height - height, ClientSize.Width, height);
                page = new Rectangle(0, 0, ClientSize.Width, Math.Max(0, ClientSize.Height - height));
            }
            else
            {
                m_TabStrip.Bounds = new Rectangle(0, 0, ClientSize.Width, height);
                page = new Rectangle(0, height, ClientSize.Width, Math.Max(0, ClientSize.Height - height));
            }
            foreach (Control control in Controls)
                if (control != m_TabStrip) control.Bounds = page;
        }
    }

    /// <summary>
    /// The panel a tab of a tab control shows.
    /// </summary>
    public class TabControlPanel : PanelEx
    {
        private TabItem m_TabItem;

        public TabItem TabItem
        {
            get { return m_TabItem; }
            set
            {
                m_TabItem = value;
                if (value != null && value.AttachedControl != this) value.AttachedControl = this;
            }
        }
    }
}
