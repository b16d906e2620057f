// Stand-in for DevComponents.DotNetBar: navigation pane, side bar, explorer bar and ribbon bar.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// A panel of a navigation pane, shown when its button (ParentItem) is clicked.
    /// </summary>
    public class NavigationPanePanel : PanelEx
    {
        public BaseItem ParentItem { get; set; }
    }

    /// <summary>
    /// A row of buttons at the bottom, a title on top and, between them, the panel of the checked button.
    /// </summary>
    public class NavigationPane : Control, IItemHost
    {
        private readonly SubItemsCollection m_Items;
        private readonly PanelEx m_TitlePanel = new PanelEx();
        private readonly ToolStrip m_Buttons = new ToolStrip();
        private NavigationPanePanel m_SelectedPanel;

        public NavigationPane()
        {
            m_Items = new SubItemsCollection(this);
            m_Buttons.GripStyle = ToolStripGripStyle.Hidden;
            m_Buttons.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow;
            m_Buttons.Dock = DockStyle.None;
            m_Buttons.AutoSize = false;
            m_TitlePanel.Height = 24;
            Controls.Add(m_TitlePanel);
            Controls.Add(m_Buttons);
        }

        protected override Size DefaultSize
        {
            get { return new Size(180, 300); }
        }

        public SubItemsCollection Items
        {
            get { return m_Items; }
        }

        public PanelEx TitlePanel
        {
            get { return m_TitlePanel; }
        }

        public NavigationPanePanel SelectedPanel
        {
            get { return m_SelectedPanel; }
            set { Show(value); }
        }

        /// <summary>
        /// Stored and never read. OnLayout takes the button row's height from the buttons'
        /// preferred sizes, whereas in DotNetBar this property sets the height of the button area.
        /// </summary>
        public int NavigationBarHeight { get; set; }
        /// <summary>
        /// Lets the panels of the pane scroll their content.
        /// </summary>
        public bool AutoScroll
        {
            get { return m_AutoScroll; }
            set
            {
                m_AutoScroll = value;
                foreach (Control c in Controls)
                    if (c is ScrollableControl) ((ScrollableControl)c).AutoScroll = value;
            }
        }
        private bool m_AutoScroll;

        /// <summary>
        /// The Configure flags are stored and never read, so in this stub the button row never
        /// shows the configure item that DotNetBar's NavigationPane offers.
        /// </summary>
        public bool ConfigureAddRemoveVisible { get; set; }
        public bool ConfigureItemVisible { get; set; }
        public bool ConfigureNavOptionsVisible { get; set; }
        public bool ConfigureShowHideVisible { get; set; }
        /// <summary>
        /// Never read. Panels switch at once in Show, unlike DotNetBar, which animates the switch
        /// over this time.
        /// </summary>
        public int AnimationTime { get; set; }
        public int ItemPaddingTop { get; set; }
        public int ItemPaddingBottom { get; set; }

        private void Show(NavigationPanePanel panel)
        {
            m_SelectedPanel = panel;
            foreach (Control control in Controls)
            {
                NavigationPanePanel pane = control as NavigationPanePanel;
                if (pane != null) pane.Visible = pane == panel;
            }
            PerformLayout();
        }

        private NavigationPanePanel PanelOf(BaseItem item)
        {
            foreach (Control control in Controls)
            {
                NavigationPanePanel pane = control as NavigationPanePanel;
                if (pane != null && pane.ParentItem == item) return pane;
            }
            return null;
        }

        /// <summary>With no panel shown yet, shows the one of the checked button, or the first.</summary>
        private void SelectDefault()
        {
            if (m_SelectedPanel != null && Controls.Contains(m_SelectedPanel)) return;
            foreach (BaseItem item in m_Items)
            {
                ButtonItem button = item as ButtonItem;
                if (button != null && button.Checked && PanelOf(button) != null)
                {
                    Show(PanelOf(button));
                    return;
                }
            }
            foreach (Control control in Controls)
            {
                NavigationPanePanel pane = control as NavigationPanePanel;
                if (pane != null)
                {
                    Show(pane);
                    return;
                }
            }
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is NavigationPanePanel)
            {
                if (m_SelectedPanel == null) SelectDefault();
                else e.Control.Visible = false;
            }
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            Rectangle r = ClientRectangle;
            int title = m_TitlePanel.Height;
            m_TitlePanel.Bounds = new Rectangle(r.X, r.Y, r.Width, title);
            int buttons = 0;
            foreach (ToolStripItem view in m_Buttons.Items)
                if (view.Available) buttons = Math.Max(buttons, view.GetPreferredSize(Size.Empty).Height + view.Margin.Vertical + m_Buttons.Padding.Vertical + 2);
            m_Buttons.Bounds = new Rectangle(r.X, r.Bottom - buttons, r.Width, buttons);
            if (m_SelectedPanel != null) m_SelectedPanel.Bounds = new Rectangle(r.X, r.Y + title, r.Width, Math.Max(0, r.Height - title - buttons));
        }

        void IItemHost.ItemsChanged()
        {
            m_Buttons.SuspendLayout();
            m_Buttons.Items.Clear();
            foreach (BaseItem item in m_Items) m_Buttons.Items.Add(item.GetView(false));
            m_Buttons.ResumeLayout(true);
            SelectDefault();
            PerformLayout();
        }

        void IItemHost.ItemClicking(BaseItem item)
        {
            NavigationPanePanel panel = PanelOf(item);
            if (panel != null)
            {
                m_TitlePanel.Text = item.Text;
                Show(panel);
            }
        }

        void IItemHost.ItemClicked(BaseItem item)
        {
        }

        DotNetBarManager IItemHost.Manager
        {
            get { return null; }
        }
    }

    /// <summary>
    /// A control that lists groups (a header each) and, under each expanded group, its sub-items.
    /// A click on a header or on an enabled sub-item clicks that item.
    /// </summary>
    public abstract class ItemPanelControl : Control, IItemHost
    {
        private readonly List<KeyValuePair<BaseItem, Rectangle>> m_Rows = new List<KeyValuePair<BaseItem, Rectangle>>();

        /// <summary>Raised with the clicked item as sender.</summary>
        public event EventHandler ItemClick;

        protected ItemPanelControl()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
            BackColor = SystemColors.Window;
        }

        public eDotNetBarStyle Style { get; set; }

        internal abstract SubItemsCollection GroupItems { get; }
        internal abstract bool IsExpanded(BaseItem group);
        internal abstract void HeaderClicked(BaseItem group);
        internal abstract Image ImageOf(BaseItem item);

        public void RecalcLayout()
        {
            Invalidate();
        }

        private void MeasureRows()
        {
            m_Rows.Clear();
            int y = 0;
            int header = Font.Height + 10;
            foreach (BaseItem group in GroupItems)
            {
                if (!group.Visible) continue;
                m_Rows.Add(new KeyValuePair<BaseItem, Rectangle>(group, new Rectangle(0, y, Width, header)));
                y += header + 1;
                if (!IsExpanded(group)) continue;
                foreach (BaseItem item in group.SubItems)
                {
                    if (!item.Visible) continue;
                    Image image = ImageOf(item);
                    bool above = item is ButtonItem && ((ButtonItem)item).ImagePosition == eImagePosition.Top && image != null;
                    int height = above ? image.Height + Font.Height + 10 : Math.Max(Font.Height + 8, image != null ? image.Height + 4 : 0);
                    m_Rows.Add(new KeyValuePair<BaseItem, Rectangle>(item, new Rectangle(0, y, Width, height)));
                    y += height;
                }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            MeasureRows();
            foreach (KeyValuePair<BaseItem, Rectangle> row in m_Rows)
            {
                BaseItem item = row.Key;
                Rectangle r = row.Value;
                Color text = item.Enabled ? ForeColor : SystemColors.GrayText;
                if (item.Parent == null)
                {
                    e.Graphics.FillRectangle(SystemBrushes.ActiveCaption, r);
                    text = SystemColors.ActiveCaptionText;
                }
                ButtonItem button = item as ButtonItem;
                if (button != null && !button.ForeColor.IsEmpty && item.Enabled) text = button.ForeColor;
                Image image = ImageOf(item);
                Rectangle textBounds = new Rectangle(r.X + 4, r.Y, r.Width - 8, r.Height);
                if (image != null)
                {
                    if (button != null && button.ImagePosition == eImagePosition.Top)
                    {
                        e.Graphics.DrawImage(image, r.X + (r.Width - image.Width) / 2, r.Y + 4, image.Width, image.Height);
                        textBounds = new Rectangle(r.X, r.Y + image.Height + 4, r.Width, r.Height - image.Height - 4);
                        TextRenderer.DrawText(e.Graphics, item.Text, Font, textBounds, text, TextFormatFlags.HorizontalCenter | TextFormatFlags.Top | TextFormatFlags.EndEllipsis);
                        continue;
                    }
                    e.Graphics.DrawImage(image, r.X + 4, r.Y + (r.Height - image.Height) / 2, image.Width, image.Height);
                    textBounds = new Rectangle(r.X + image.Width + 8, r.Y, r.Width - image.Width - 12, r.Height);
                }
                TextRenderer.DrawText(e.Graphics, item.Text, Font, textBounds, text, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (e.Button != MouseButtons.Left) return;
            MeasureRows();
            foreach (KeyValuePair<BaseItem, Rectangle> row in m_Rows)
            {
                if (!row.Value.Contains(e.Location)) continue;
                if (row.Key.Parent == null) HeaderClicked(row.Key);
                else if (row.Key.Enabled) row.Key.DoClick();
                return;
            }
        }

        void IItemHost.ItemsChanged()
        {
            Invalidate();
        }

        void IItemHost.ItemClicking(BaseItem item)
        {
        }

        void IItemHost.ItemClicked(BaseItem item)
        {
            if (ItemClick != null) ItemClick(item, EventArgs.Empty);
        }

        DotNetBarManager IItemHost.Manager
        {
            get { return null; }
        }
    }

    /// <summary>
    /// A panel of a side bar: its sub-items show while it is the expanded panel.
    /// </summary>
    public class SideBarPanelItem : BaseItem
    {
        private readonly ItemStyle m_BackgroundStyle = new ItemStyle();

        public SideBarPanelItem() { }
        public SideBarPanelItem(string sName) : base(sName) { }
        public SideBarPanelItem(string sName, string ItemText) : base(sName, ItemText) { }

        public ItemStyle BackgroundStyle
        {
            get { return m_BackgroundStyle; }
        }

        /// <summary>
        /// Never read. In this stub rows that do not fit are clipped, whereas DotNetBar shows
        /// scroll buttons when this is set.
        /// </summary>
        public bool EnableScrollButtons { get; set; }
        public Size Size { get; set; }
    }

    /// <summary>
    /// Panels one above the other; one is expanded at a time. A click on a panel's header
    /// expands it and raises ItemClick with the panel; a click on a button raises it with the button.
    /// </summary>
    public class SideBar : ItemPanelControl
    {
        private readonly SubItemsCollection m_Panels;
        private SideBarPanelItem m_ExpandedPanel;

        public SideBar()
        {
            m_Panels = new SubItemsCollection(this);
        }

        public SubItemsCollection Panels
        {
            get { return m_Panels; }
        }

        private SideBarPanelItem ExpandedPanel
        {
            get
            {
                if (m_ExpandedPanel != null && m_Panels.Contains(m_ExpandedPanel)) return m_ExpandedPanel;
                return m_Panels.Count > 0 ? m_Panels[0] as SideBarPanelItem : null;
            }
            set { m_ExpandedPanel = value; Invalidate(); }
        }

        /// <summary>
        /// Appearance, BorderStyle and Images are stored and never read. Headers always paint in
        /// caption colours, no border is drawn, and images come only from ButtonItem.Image, whereas
        /// DotNetBar's SideBar uses these for its look, border and image list.
        /// </summary>
        public eSideBarAppearance Appearance { get; set; }
        public eBorderType BorderStyle { get; set; }
        public ImageList Images { get; set; }

        internal override SubItemsCollection GroupItems
        {
            get { return m_Panels; }
        }

        internal override bool IsExpanded(BaseItem group)
        {
            return group == ExpandedPanel;
        }

        internal override void HeaderClicked(BaseItem group)
        {
            ExpandedPanel = group as SideBarPanelItem;
            group.DoClick();
        }

        internal override Image ImageOf(BaseItem item)
        {
            ButtonItem button = item as ButtonItem;
            return button != null ? button.Image : null;
        }
    }

    /// <summary>
    /// A group of an explorer bar: a header and, when expanded, its sub-items.
    /// </summary>
    public class ExplorerBarGroupItem : BaseItem
    {
        private bool m_Expanded;
        private Image m_Image;
        private int m_ImageIndex = -1;

        public ExplorerBarGroupItem() { }
        public ExplorerBarGroupItem(string sName) : base(sName) { }
        public ExplorerBarGroupItem(string sName, string ItemText) : base(sName, ItemText) { }

        public bool Expanded
        {
            get { return m_Expanded; }
            set { m_Expanded = value; NotifyChanged(); }
        }

        public Image Image
        {
            get { return m_Image; }
            set { m_Image = value; NotifyChanged(); }
        }

        /// <summary>Index in the explorer bar's GroupImages, or -1.</summary>
        public int ImageIndex
        {
            get { return m_ImageIndex; }
            set { m_ImageIndex = value; NotifyChanged(); }
        }

        /// <summary>
        /// StockStyle, ExpandButtonVisible and AutoExpand are stored and never read. Every header
        /// paints in caption colours with no expand button, unlike DotNetBar's ExplorerBar.
        /// </summary>
        public eExplorerBarStockStyle StockStyle { get; set; }
        public bool ExpandButtonVisible { get; set; } = true;
        public bool AutoExpand { get; set; }
        /// <summary>Whether a click on the header expands or collapses the group.</summary>
        public bool HeaderExpands { get; set; } = true;
    }

    /// <summary>
    /// Groups one above the other. A click on a group's header raises the group's Click.
    /// </summary>
    public class ExplorerBar : ItemPanelControl, ISupportInitialize
    {
        private readonly SubItemsCollection m_Groups;
        private readonly ElementStyle m_BackStyle = new ElementStyle();

        public ExplorerBar()
        {
            m_Groups = new SubItemsCollection(this);
        }

        public SubItemsCollection Groups
        {
            get { return m_Groups; }
        }

        /// <summary>
        /// Never read. The background is the plain BackColor, whereas DotNetBar's ExplorerBar
        /// paints its background from BackStyle.
        /// </summary>
        public ElementStyle BackStyle
        {
            get { return m_BackStyle; }
        }

        public ImageList GroupImages { get; set; }
        public ImageList Images { get; set; }
        /// <summary>
        /// Never read. MeasureRows puts the next header straight after the last row of the previous
        /// group, with no configurable gap.
        /// </summary>
        public int GroupSpacing { get; set; }

        void ISupportInitialize.BeginInit() { }

        void ISupportInitialize.EndInit()
        {
            Invalidate();
        }

        internal override SubItemsCollection GroupItems
        {
            get { return m_Groups; }
        }

        internal override bool IsExpanded(BaseItem group)
        {
            ExplorerBarGroupItem item = group as ExplorerBarGroupItem;
            return item != null && item.Expanded;
        }

        internal override void HeaderClicked(BaseItem group)
        {
            ExplorerBarGroupItem item = group as ExplorerBarGroupItem;
            if (item != null && item.HeaderExpands) item.Expanded = !item.Expanded;
            group.DoClick();
        }

        internal override Image ImageOf(BaseItem item)
        {
            ExplorerBarGroupItem group = item as ExplorerBarGroupItem;
            if (group != null)
            {
                if (group.Image != null) return group.Image;
                if (GroupImages != null && group.ImageIndex >= 0 && group.ImageIndex < GroupImages.Images.Count) return GroupImages.Images[group.ImageIndex];
                return null;
            }
            ButtonItem button = item as ButtonItem;
            return button != null ? button.Image : null;
        }
    }

    /// <summary>
    /// A control with a title under its content; a double click on the title raises DoubleClick.
    /// </summary>
    public class RibbonBar : Control
    {
        private readonly ElementStyle m_BackgroundStyle = new ElementStyle();
        private readonly ElementStyle m_TitleStyle = new ElementStyle();
        /// <summary>
        /// Never read, so the title does not change under the mouse, unlike DotNetBar's RibbonBar.
        /// </summary>
        private readonly ElementStyle m_TitleStyleMouseOver = new ElementStyle();

        public RibbonBar()
        {
            SetStyle(ControlStyles.ResizeRedraw, true);
        }

        /// <summary>
        /// BackgroundStyle is never read. The background is the control's BackColor.
        /// </summary>
        public ElementStyle BackgroundStyle { get { return m_BackgroundStyle; } }
        public ElementStyle TitleStyle { get { return m_TitleStyle; } }
        public ElementStyle TitleStyleMouseOver { get { return m_TitleStyleMouseOver; } }
        public bool AntiAlias { get; set; }
        /// <summary>
        /// Stored and never read. OnLayout always stretches children over the content area instead
        /// of collapsing the bar to an overflow button when space runs short, as DotNetBar does.
        /// </summary>
        public bool AutoOverflowEnabled { get; set; }
        public bool ThemeAware { get; set; }
        public eDotNetBarStyle Style { get; set; }
        /// <summary>Kept as given; nothing checks it.</summary>
        public string LicenseKey { get; set; } = "";

        private int TitleHeight
        {
            get { return Font.Height + m_TitleStyle.PaddingTop + m_TitleStyle.PaddingBottom + 2; }
        }

        public override string Text
        {
            get { return base.Text; }
            set { base.Text = value; Invalidate(); }
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            Rectangle content = new Rectangle(0, 0, ClientSize.Width, Math.Max(0, ClientSize.Height - TitleHeight));
            foreach (Control control in Controls) control.Bounds = content;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle title = new Rectangle(0, ClientSize.Height - TitleHeight, ClientSize.Width, TitleHeight);
            Color back = m_TitleStyle.BackColor.IsEmpty ? SystemColors.ActiveCaption : m_TitleStyle.BackColor;
            using (Brush brush = new SolidBrush(back)) e.Graphics.FillRectangle(brush, title);
            Color text = m_TitleStyle.TextColor.IsEmpty ? SystemColors.ActiveCaptionText : m_TitleStyle.TextColor;
            Rectangle textBounds = new Rectangle(title.X + m_TitleStyle.PaddingLeft, title.Y, title.Width - m_TitleStyle.PaddingLeft - m_TitleStyle.PaddingRight, title.Height);
            TextRenderer.DrawText(e.Graphics, Text, Font, textBounds, text, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
        }
    }
}
