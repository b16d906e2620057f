// Stand-in for DevComponents.DotNetBar: button, label, combo box, progress bar, text box and dock container items.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class ShortcutsCollection : Collection<eShortcut>
    {
    }

    /// <summary>
    /// A button of a tool bar or an entry of a menu; its sub-items open as a menu.
    /// </summary>
    public class ButtonItem : BaseItem
    {
        private bool m_Checked;
        private Image m_Image;
        private Icon m_Icon;
        private Image m_IconImage;
        private int m_ImageIndex = -1;
        private eButtonStyle m_ButtonStyle = eButtonStyle.Default;
        private eImagePosition m_ImagePosition = eImagePosition.Left;
        private readonly ShortcutsCollection m_Shortcuts = new ShortcutsCollection();
        private ContextMenuStrip m_Popup;

        public ButtonItem() { }
        public ButtonItem(string sName) : base(sName) { }
        public ButtonItem(string sItemName, string ItemText) : base(sItemName, ItemText) { }

        public bool Checked
        {
            get { return m_Checked; }
            set { m_Checked = value; UpdateView(); }
        }

        public Image Image
        {
            get { return m_Image; }
            set { m_Image = value; UpdateView(); }
        }

        public Icon Icon
        {
            get { return m_Icon; }
            set { m_Icon = value; m_IconImage = value != null ? value.ToBitmap() : null; UpdateView(); }
        }

        /// <summary>Index in the manager's image list, or -1.</summary>
        public int ImageIndex
        {
            get { return m_ImageIndex; }
            set { m_ImageIndex = value; UpdateView(); }
        }

        public eButtonStyle ButtonStyle
        {
            get { return m_ButtonStyle; }
            set { m_ButtonStyle = value; UpdateView(); }
        }

        public eImagePosition ImagePosition
        {
            get { return m_ImagePosition; }
            set { m_ImagePosition = value; UpdateView(); }
        }

        /// <summary>Buttons of one option group are checked one at a time, on click.</summary>
        public string OptionGroup { get; set; } = "";
        public ShortcutsCollection Shortcuts { get { return m_Shortcuts; } }
        /// <summary>
        /// PopupAnimation, HotFontUnderline, HotTrackingStyle, AutoExpand and Cursor are only
        /// stored in this stub, and no view reads them. The library animates, hot-tracks and
        /// expands menus with them.
        /// </summary>
        public ePopupAnimation PopupAnimation { get; set; }
        public bool HotFontUnderline { get; set; }
        public eHotTrackingStyle HotTrackingStyle { get; set; }
        public bool AutoExpand { get; set; } = true;
        public Cursor Cursor { get; set; }
        public Color ForeColor { get; set; } = Color.Empty;

        /// <summary>Opens the sub-items as a context menu at a screen point.</summary>
        public void Popup(Point p)
        {
            ClosePopup();
            m_Popup = new ContextMenuStrip();
            FillDropDown(m_Popup.Items);
            IItemHost host = Host;
            // PopupOpen is raised with fresh arguments, and the menu opens whatever a handler sets
            // in Cancel. In the library, Cancel stops the popup.
            if (host != null && host.Manager != null) host.Manager.OnPopupOpen(this);
            m_Popup.Show(p);
        }

        public void ClosePopup()
        {
            if (m_Popup != null)
            {
                m_Popup.Close();
                m_Popup.Items.Clear();
                m_Popup.Dispose();
                m_Popup = null;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) ClosePopup();
            base.Dispose(disposing);
        }

        internal Image DisplayImage
        {
            get
            {
                if (m_Image != null) return m_Image;
                if (m_IconImage != null) return m_IconImage;
                ImageList images = HostImages;
                if (images != null && m_ImageIndex >= 0 && m_ImageIndex < images.Images.Count) return images.Images[m_ImageIndex];
                return null;
            }
        }

        internal override void OnClicking()
        {
            if (!string.IsNullOrEmpty(OptionGroup))
            {
                if (m_Collection != null)
                {
                    foreach (BaseItem item in m_Collection)
                    {
                        ButtonItem button = item as ButtonItem;
                        if (button != null && button != this && button.OptionGroup == OptionGroup) button.Checked = false;
                    }
                }
                Checked = true;
            }
        }

        internal override bool ViewFits(bool inMenu)
        {
            if (inMenu) return m_View is ToolStripMenuItem;
            return SubItems.Count > 0 ? m_View is ToolStripDropDownButton : m_View is ToolStripButton;
        }

        internal override ToolStripItem CreateView(bool inMenu)
        {
            if (inMenu) return new ToolStripMenuItem();
            if (SubItems.Count > 0) return new ToolStripDropDownButton();
            return new ToolStripButton();
        }

        internal override void UpdateView()
        {
            base.UpdateView();
            if (m_View == null) return;
            Image image = DisplayImage;
            m_View.Image = image;
            if (!m_ViewInMenu && image != null && m_ButtonStyle == eButtonStyle.Default)
                m_View.DisplayStyle = ToolStripItemDisplayStyle.Image;
            else
                m_View.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            m_View.TextImageRelation = m_ImagePosition == eImagePosition.Top ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText;
            if (!ForeColor.IsEmpty) m_View.ForeColor = ForeColor;
            if (string.IsNullOrEmpty(Tooltip) && m_View.DisplayStyle == ToolStripItemDisplayStyle.Image) m_View.ToolTipText = Text;
            ToolStripMenuItem menuItem = m_View as ToolStripMenuItem;
            if (menuItem != null)
            {
                menuItem.Checked = m_Checked;
                if (m_Shortcuts.Count > 0 && ToolStripManager.IsValidShortcut((Keys)m_Shortcuts[0]))
                    menuItem.ShortcutKeys = (Keys)m_Shortcuts[0];
            }
            ToolStripButton button = m_View as ToolStripButton;
            if (button != null) button.Checked = m_Checked;
        }
    }

    /// <summary>
    /// A text, with an optional image, on a bar.
    /// </summary>
    public class LabelItem : BaseItem
    {
        private int m_Width;
        private int m_Height;
        private Image m_Image;
        private Icon m_Icon;
        private Image m_IconImage;
        private int m_ImageIndex = -1;
        private Color m_ForeColor = Color.Empty;
        private StringAlignment m_TextAlignment = StringAlignment.Near;

        public LabelItem() { }
        public LabelItem(string sName) : base(sName) { }
        public LabelItem(string sName, string ItemText) : base(sName, ItemText) { }

        public int Width
        {
            get { return m_Width; }
            set { m_Width = value; UpdateView(); }
        }

        public int Height
        {
            get { return m_Height; }
            set { m_Height = value; UpdateView(); }
        }

        public Image Image
        {
            get { return m_Image; }
            set { m_Image = value; UpdateView(); }
        }

        public Icon Icon
        {
            get { return m_Icon; }
            set { m_Icon = value; m_IconImage = value != null ? value.ToBitmap() : null; UpdateView(); }
        }

        /// <summary>Index in the manager's image list, or -1.</summary>
        public int ImageIndex
        {
            get { return m_ImageIndex; }
            set { m_ImageIndex = value; UpdateView(); }
        }

        public Color ForeColor
        {
            get { return m_ForeColor; }
            set { m_ForeColor = value; UpdateView(); }
        }

        public StringAlignment TextAlignment
        {
            get { return m_TextAlignment; }
            set { m_TextAlignment = value; UpdateView(); }
        }

        /// <summary>
        /// These settings are only kept in this stub and never reach the tool strip label. The
        /// library's LabelItem draws its back colour, border, divider, padding and image position
        /// from them.
        /// </summary>
        public StringAlignment TextLineAlignment { get; set; } = StringAlignment.Center;
        public eImagePosition ImagePosition { get; set; }
        public Color BackColor { get; set; } = Color.Empty;
        public Font Font { get; set; }
        public eBorderType BorderType { get; set; }
        public bool DividerStyle { get; set; }
        public Color SingleLineColor { get; set; } = Color.Empty;
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingBottom { get; set; }

        internal override ToolStripItem CreateView(bool inMenu)
        {
            return new ToolStripLabel();
        }

        internal override void UpdateView()
        {
            base.UpdateView();
            if (m_View == null) return;
            if (m_Width > 0)
            {
                m_View.AutoSize = false;
                m_View.Width = m_Width;
                if (m_Height > 0) m_View.Height = m_Height;
            }
            m_View.TextAlign = m_TextAlignment == StringAlignment.Center ? ContentAlignment.MiddleCenter
                : m_TextAlignment == StringAlignment.Far ? ContentAlignment.MiddleRight : ContentAlignment.MiddleLeft;
            m_View.ImageAlign = ContentAlignment.MiddleLeft;
            if (!m_ForeColor.IsEmpty) m_View.ForeColor = m_ForeColor;
            if (Font != null) m_View.Font = Font;
            Image image = m_Image ?? m_IconImage;
            ImageList images = HostImages;
            if (image == null && images != null && m_ImageIndex >= 0 && m_ImageIndex < images.Images.Count) image = images.Images[m_ImageIndex];
            m_View.Image = image;
        }
    }

    /// <summary>
    /// A drop-down list on a bar. A choice of the user raises the click events.
    /// </summary>
    public class ComboBoxItem : BaseItem
    {
        private readonly ToolStripComboBox m_Combo = new ToolStripComboBox();

        public ComboBoxItem()
        {
            m_Combo.DropDownStyle = ComboBoxStyle.DropDownList;
            m_Combo.ComboBox.SelectionChangeCommitted += Combo_SelectionChangeCommitted;
            m_Combo.SelectedIndexChanged += Combo_SelectedIndexChanged;
        }

        public ComboBoxItem(string sName) : this() { Name = sName; }
        public ComboBoxItem(string sName, string ItemText) : this() { Name = sName; Text = ItemText; }

        public event EventHandler SelectedIndexChanged;

        public ComboBox.ObjectCollection Items
        {
            get { return m_Combo.Items; }
        }

        public int SelectedIndex
        {
            get { return m_Combo.SelectedIndex; }
            set { m_Combo.SelectedIndex = value; }
        }

        public object SelectedItem
        {
            get { return m_Combo.SelectedItem; }
            set { m_Combo.SelectedItem = value; }
        }

        /// <summary>The text shown in the list box.</summary>
        public string ControlText
        {
            get { return m_Combo.Text; }
            set { m_Combo.Text = value; }
        }

        public int ComboWidth
        {
            get { return m_Combo.Width; }
            set { m_Combo.Width = value; }
        }

        public ComboBoxStyle DropDownStyle
        {
            get { return m_Combo.DropDownStyle; }
            set { m_Combo.DropDownStyle = value; }
        }

        internal override ToolStripItem CreateView(bool inMenu)
        {
            return m_Combo;
        }

        internal override void UpdateView()
        {
            if (m_View == null) return;
            m_View.Name = Name;
            m_View.Enabled = Enabled;
            m_View.Available = Visible;
            m_View.ToolTipText = Tooltip;
        }

        private void Combo_SelectionChangeCommitted(object sender, EventArgs e)
        {
            DoClick();
        }

        private void Combo_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (SelectedIndexChanged != null) SelectedIndexChanged(this, e);
        }
    }

    /// <summary>
    /// A text box on a bar.
    /// </summary>
    public class TextBoxItem : BaseItem
    {
        private readonly ToolStripTextBox m_TextBox = new ToolStripTextBox();

        public TextBoxItem() { }
        public TextBoxItem(string sName) : base(sName) { }
        public TextBoxItem(string sName, string ItemText) : base(sName, ItemText) { }

        public int TextBoxWidth
        {
            get { return m_TextBox.Width; }
            set { m_TextBox.Width = value; }
        }

        /// <summary>The text typed in the box.</summary>
        public string ControlText
        {
            get { return m_TextBox.Text; }
            set { m_TextBox.Text = value; }
        }

        internal override ToolStripItem CreateView(bool inMenu)
        {
            return m_TextBox;
        }

        internal override void UpdateView()
        {
            if (m_View == null) return;
            m_View.Name = Name;
            m_View.Enabled = Enabled;
            m_View.Available = Visible;
            m_View.ToolTipText = Tooltip;
        }
    }

    /// <summary>
    /// A progress bar on a bar.
    /// </summary>
    public class ProgressBarItem : BaseItem
    {
        private readonly ToolStripProgressBar m_Progress = new ToolStripProgressBar();

        public ProgressBarItem() { }
        public ProgressBarItem(string sName) : base(sName) { }
        public ProgressBarItem(string sName, string ItemText) : base(sName, ItemText) { }

        public int Value
        {
            get { return m_Progress.Value; }
            // a value outside the range is taken as the nearest end (the LON plug-in window ends an operation with -1)
            set { m_Progress.Value = Math.Max(m_Progress.Minimum, Math.Min(m_Progress.Maximum, value)); }
        }

        public int Minimum
        {
            get { return m_Progress.Minimum; }
            set { m_Progress.Minimum = value; }
        }

        public int Maximum
        {
            get { return m_Progress.Maximum; }
            set { m_Progress.Maximum = value; }
        }

        public int Step
        {
            get { return m_Progress.Step; }
            set { m_Progress.Step = value; }
        }

        public bool TextVisible { get; set; }

        public int Width
        {
            get { return m_Progress.Width; }
            set { m_Progress.AutoSize = false; m_Progress.Width = value; }
        }

        public int Height
        {
            get { return m_Progress.Height; }
            set { m_Progress.AutoSize = false; m_Progress.Height = value; }
        }

        internal override ToolStripItem CreateView(bool inMenu)
        {
            return m_Progress;
        }

        internal override void UpdateView()
        {
            if (m_View == null) return;
            m_View.Name = Name;
            m_View.Enabled = Enabled;
            m_View.Available = Visible;
            // In this stub, TextVisible only makes the item's text the tooltip. The library's
            // progress bar draws the text on the bar itself.
            m_View.ToolTipText = TextVisible ? Text : Tooltip;
        }
    }

    /// <summary>
    /// A page of a docking window: it shows one control.
    /// </summary>
    public class DockContainerItem : BaseItem
    {
        private Control m_Control;
        private Image m_Image;

        public DockContainerItem() { }
        public DockContainerItem(string sName) : base(sName) { }
        public DockContainerItem(string sName, string ItemText) : base(sName, ItemText) { }

        public Control Control
        {
            get { return m_Control; }
            set { m_Control = value; NotifyChanged(); }
        }

        public Image Image
        {
            get { return m_Image; }
            set { m_Image = value; NotifyChanged(); }
        }

        /// <summary>
        /// Width, Height and MinimumSize are kept in this stub, but nothing sizes the page by them.
        /// The library uses them for the size of the docked window.
        /// </summary>
        public int Width { get; set; }
        public int Height { get; set; }
        public Size MinimumSize { get; set; }

        internal override void UpdateView()
        {
            // A dock page has no tool strip view; the bar shows its control.
            if (m_Collection != null && m_Container != null) m_Container.ItemsChanged();
        }
    }
}
