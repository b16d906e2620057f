// Stand-in for DevComponents.DotNetBar: the manager of a form's bars, dock sites, context menus and item clicks.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class PopupOpenEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }

    public delegate void PopupOpenEventHandler(object sender, PopupOpenEventArgs e);

    /// <summary>
    /// Keeps the bars of a form and places each on the dock site of its side. Every click on an
    /// item of its bars or context menus raises ItemClick with the item as sender. DefinitionName
    /// loads bars and context menus from a definition file (see BarDefinition).
    /// </summary>
    public class DotNetBarManager : Component, IItemHost
    {
        private readonly BarsCollection m_Bars;
        private readonly SubItemsCollection m_ContextMenus;
        private readonly Collection<eShortcut> m_AutoDispatchShortcuts = new Collection<eShortcut>();
        private readonly Dictionary<Control, string> m_ContextMenuControls = new Dictionary<Control, string>();
        private DockSite m_TopDockSite, m_BottomDockSite, m_LeftDockSite, m_RightDockSite, m_FillDockSite;
        private string m_DefinitionName = "";
        private ImageList m_Images;
        private bool m_ControlsLoaded;

        /// <summary>Raised with the clicked item as sender.</summary>
        public event EventHandler ItemClick;
        /// <summary>Raised with each dock page of a definition that has no control yet, once the sites are shown.</summary>
        public event EventHandler ContainerLoadControl;
        /// <summary>Raised with the item whose menu opens as sender.</summary>
        public event PopupOpenEventHandler PopupOpen;
        /// <summary>Raised with the bar the user closes as sender.</summary>
        public event BarClosingEventHandler BarClosing;
        public event EventHandler BarDock;
        public event EventHandler BarUndock;

        public DotNetBarManager()
        {
            m_Bars = new BarsCollection(this);
            m_ContextMenus = new SubItemsCollection(this);
        }

        public DotNetBarManager(IContainer container) : this()
        {
            if (container != null) container.Add(this);
        }

        public BarsCollection Bars
        {
            get { return m_Bars; }
        }

        /// <summary>Items that open as context menus; their sub-items are the entries.</summary>
        public SubItemsCollection ContextMenus
        {
            get { return m_ContextMenus; }
        }

        public Collection<eShortcut> AutoDispatchShortcuts
        {
            get { return m_AutoDispatchShortcuts; }
        }

        /// <summary>Kept as given; nothing checks it.</summary>
        public string LicenseKey { get; set; } = "";

        public Form ParentForm { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public bool ThemeAware { get; set; }
        public bool ShowCustomizeContextMenu { get; set; } = true;
        public bool AllowUserBarCustomize { get; set; } = true;
        public ePopupAnimation PopupAnimation { get; set; }
        public ImageList ImagesLarge { get; set; }
        public ImageList ImagesMedium { get; set; }

        /// <summary>While true, bars are not laid out again.</summary>
        public bool SuspendLayout { get; set; }

        public ImageList Images
        {
            get { return m_Images; }
            set
            {
                m_Images = value;
                foreach (Bar bar in m_Bars) bar.ItemsChanged();
            }
        }

        public DockSite TopDockSite { get { return m_TopDockSite; } set { m_TopDockSite = SetSite(value, eDockSide.Top); } }
        public DockSite BottomDockSite { get { return m_BottomDockSite; } set { m_BottomDockSite = SetSite(value, eDockSide.Bottom); } }
        public DockSite LeftDockSite { get { return m_LeftDockSite; } set { m_LeftDockSite = SetSite(value, eDockSide.Left); } }
        public DockSite RightDockSite { get { return m_RightDockSite; } set { m_RightDockSite = SetSite(value, eDockSide.Right); } }
        public DockSite FillDockSite { get { return m_FillDockSite; } set { m_FillDockSite = SetSite(value, eDockSide.Document); } }

        /// <summary>
        /// The definition file, relative to the program's folder. Setting it loads the bars and
        /// context menus the file holds; a name with no file beside the program loads nothing.
        /// </summary>
        public string DefinitionName
        {
            get { return m_DefinitionName; }
            set
            {
                m_DefinitionName = value ?? "";
                if (m_DefinitionName.Length == 0 || DesignMode) return;
                string path = Path.IsPathRooted(m_DefinitionName) ? m_DefinitionName
                    : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, m_DefinitionName);
                if (File.Exists(path)) LoadDefinition(path);
            }
        }

        private void LoadDefinition(string fileName)
        {
            BarDefinition.Load(this, fileName);
            if (m_ControlsLoaded) LoadControls();
        }

        /// <summary>The first item of this name on any bar or context menu, at any depth, or null.</summary>
        public BaseItem GetItem(string ItemName)
        {
            foreach (Bar bar in m_Bars)
            {
                BaseItem item = bar.GetItem(ItemName);
                if (item != null) return item;
            }
            foreach (BaseItem item in m_ContextMenus)
            {
                if (item.Name == ItemName) return item;
                BaseItem found = item.FindSubItem(ItemName);
                if (found != null) return found;
            }
            return null;
        }

        public BaseItem GetItem(string ItemName, bool FullSearch)
        {
            return GetItem(ItemName);
        }

        /// <summary>A right click on the control opens the named context menu.</summary>
        public void SetContextMenuEx(Control control, string contextMenuName)
        {
            if (!m_ContextMenuControls.ContainsKey(control)) control.MouseUp += ContextControl_MouseUp;
            m_ContextMenuControls[control] = contextMenuName;
        }

        private void ContextControl_MouseUp(object sender, MouseEventArgs e)
        {
            string name;
            if (e.Button != MouseButtons.Right || !m_ContextMenuControls.TryGetValue((Control)sender, out name) || string.IsNullOrEmpty(name)) return;
            ButtonItem menu = (m_ContextMenus[name] ?? GetItem(name)) as ButtonItem;
            if (menu != null && menu.Enabled) menu.Popup(Cursor.Position);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                foreach (BaseItem item in m_ContextMenus) item.Dispose();
            base.Dispose(disposing);
        }

        internal void OnItemClick(BaseItem item)
        {
            if (ItemClick != null) ItemClick(item, EventArgs.Empty);
        }

        internal void OnPopupOpen(BaseItem item)
        {
            if (PopupOpen != null) PopupOpen(item, new PopupOpenEventArgs());
        }

        internal void OnBarClosing(Bar bar, BarClosingEventArgs e)
        {
            if (BarClosing != null) BarClosing(bar, e);
        }

        #region Placing bars

        private DockSite SetSite(DockSite site, eDockSide side)
        {
            DockSite old = GetSite(side);
            if (old != null && old != site) old.HandleCreated -= Site_HandleCreated;
            if (site != null && site != old)
            {
                site.m_Owner = this;
                site.HandleCreated += Site_HandleCreated;
                foreach (Control control in site.Controls)
                {
                    Bar bar = control as Bar;
                    if (bar != null && bar.m_Owner == null) m_Bars.Attach(bar);
                }
            }
            switch (side)
            {
                case eDockSide.Top: m_TopDockSite = site; break;
                case eDockSide.Bottom: m_BottomDockSite = site; break;
                case eDockSide.Left: m_LeftDockSite = site; break;
                case eDockSide.Right: m_RightDockSite = site; break;
                case eDockSide.Document: m_FillDockSite = site; break;
            }
            foreach (Bar bar in m_Bars)
                if (bar.DockSide == side) PlaceBar(bar, side);
            return site;
        }

        internal DockSite GetSite(eDockSide side)
        {
            switch (side)
            {
                case eDockSide.Top: return m_TopDockSite;
                case eDockSide.Bottom: return m_BottomDockSite;
                case eDockSide.Left: return m_LeftDockSite;
                case eDockSide.Right: return m_RightDockSite;
                case eDockSide.Document: return m_FillDockSite;
            }
            return null;
        }

        /// <summary>Moves a bar to the dock site of its side; a bar of no side is not shown.</summary>
        internal void PlaceBar(Bar bar, eDockSide oldSide)
        {
            DockSite site = GetSite(bar.DockSide);
            if (site == null)
            {
                if (bar.Parent is DockSite && bar.DockSide == eDockSide.None) bar.Parent.Controls.Remove(bar);
            }
            else
            {
                if (bar.DockSide == eDockSide.Document) site.AddDocument(bar);
                if (bar.Parent != site) site.Controls.Add(bar);
                site.RecalcLayout();
            }
            if (bar.DockSide != oldSide)
            {
                if (bar.DockSide == eDockSide.None) { if (BarUndock != null) BarUndock(bar, EventArgs.Empty); }
                else if (BarDock != null) BarDock(bar, EventArgs.Empty);
            }
        }

        private void Site_HandleCreated(object sender, EventArgs e)
        {
            if (m_ControlsLoaded) return;
            m_ControlsLoaded = true;
            LoadControls();
        }

        /// <summary>Asks the program for the control of each dock page that has none.</summary>
        private void LoadControls()
        {
            List<DockContainerItem> pages = new List<DockContainerItem>();
            foreach (Bar bar in m_Bars)
                foreach (BaseItem item in bar.Items)
                {
                    DockContainerItem page = item as DockContainerItem;
                    if (page != null && page.Control == null) pages.Add(page);
                }
            foreach (DockContainerItem page in pages)
                if (ContainerLoadControl != null) ContainerLoadControl(page, EventArgs.Empty);
        }

        #endregion

        #region IItemHost

        void IItemHost.ItemsChanged()
        {
        }

        void IItemHost.ItemClicking(BaseItem item)
        {
        }

        void IItemHost.ItemClicked(BaseItem item)
        {
            OnItemClick(item);
        }

        DotNetBarManager IItemHost.Manager
        {
            get { return this; }
        }

        #endregion
    }

    /// <summary>
    /// The bars of a manager, found by index or by name.
    /// </summary>
    public class BarsCollection : IEnumerable<Bar>
    {
        private readonly List<Bar> m_List = new List<Bar>();
        private readonly DotNetBarManager m_Owner;

        internal BarsCollection(DotNetBarManager owner)
        {
            m_Owner = owner;
        }

        public int Count
        {
            get { return m_List.Count; }
        }

        public Bar this[int index]
        {
            get { return m_List[index]; }
        }

        /// <summary>The bar of this name, or null.</summary>
        public Bar this[string name]
        {
            get
            {
                foreach (Bar bar in m_List)
                    if (bar.Name == name) return bar;
                return null;
            }
        }

        /// <summary>Adds the bar and docks it on the site of its side.</summary>
        public int Add(Bar bar)
        {
            Attach(bar);
            m_Owner.PlaceBar(bar, bar.DockSide);
            return m_List.IndexOf(bar);
        }

        public void Remove(Bar bar)
        {
            if (!m_List.Remove(bar)) return;
            bar.m_Owner = null;
            if (bar.Parent is DockSite) bar.Parent.Controls.Remove(bar);
        }

        public bool Contains(Bar bar)
        {
            return m_List.Contains(bar);
        }

        public bool Contains(string name)
        {
            return this[name] != null;
        }

        public int IndexOf(Bar bar)
        {
            return m_List.IndexOf(bar);
        }

        /// <summary>Takes the bar into the list without moving it.</summary>
        internal void Attach(Bar bar)
        {
            if (m_List.Contains(bar)) return;
            m_List.Add(bar);
            bar.m_Owner = m_Owner;
        }

        public IEnumerator<Bar> GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_List.GetEnumerator();
        }
    }
}
