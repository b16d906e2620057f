// Stand-in for DevComponents.DotNetBar: the base of every bar item and the item collections.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// What holds a list of top-level items: a bar, a pane, the manager's context menus.
    /// </summary>
    internal interface IItemHost
    {
        void ItemsChanged();
        void ItemClicking(BaseItem item);
        void ItemClicked(BaseItem item);
        DotNetBarManager Manager { get; }
    }

    /// <summary>
    /// An item of a bar or menu. It shows itself through a tool strip item made on demand.
    /// </summary>
    [ToolboxItem(false), DesignTimeVisible(false)]
    public class BaseItem : Component
    {
        private string m_Name = "";
        private string m_Text = "";
        private bool m_Enabled = true;
        private bool m_Visible = true;
        private bool m_BeginGroup;
        private string m_Tooltip = "";
        private readonly SubItemsCollection m_SubItems;
        internal BaseItem m_Parent;
        internal IItemHost m_Container;
        internal SubItemsCollection m_Collection;
        internal ToolStripItem m_View;
        internal bool m_ViewInMenu;

        public event EventHandler Click;

        public BaseItem()
        {
            m_SubItems = new SubItemsCollection(this);
        }

        public BaseItem(string sItemName) : this()
        {
            m_Name = sItemName ?? "";
        }

        public BaseItem(string sItemName, string ItemText) : this(sItemName)
        {
            m_Text = ItemText ?? "";
        }

        public string Name
        {
            get { return m_Name; }
            set { m_Name = value ?? ""; UpdateView(); }
        }

        public virtual string Text
        {
            get { return m_Text; }
            set { m_Text = value ?? ""; UpdateView(); }
        }

        public object Tag { get; set; }

        /// <summary>Shared by the items of this name in the manager (a menu entry and its tool bar button).</summary>
        public bool Enabled
        {
            get { return m_Enabled; }
            set { foreach (BaseItem item in Namesakes()) { item.m_Enabled = value; item.UpdateView(); } }
        }

        /// <summary>Shared as Enabled is.</summary>
        public bool Visible
        {
            get { return m_Visible; }
            set { foreach (BaseItem item in Namesakes()) { item.m_Visible = value; item.UpdateView(); } }
        }

        public bool BeginGroup
        {
            get { return m_BeginGroup; }
            set { m_BeginGroup = value; NotifyChanged(); }
        }

        public string Tooltip
        {
            get { return m_Tooltip; }
            set { m_Tooltip = value ?? ""; UpdateView(); }
        }

        /// <summary>
        /// In DotNetBar, Stretch and Style change how an item is sized or drawn. Here Stretch,
        /// Style, ThemeAware and AccessibleRole are only stored: UpdateView does not copy them to
        /// the tool strip item.
        /// </summary>
        public bool Stretch { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public bool ThemeAware { get; set; }
        public AccessibleRole AccessibleRole { get; set; } = AccessibleRole.Default;

        public SubItemsCollection SubItems
        {
            get { return m_SubItems; }
        }

        public BaseItem Parent
        {
            get { return m_Parent; }
        }

        /// <summary>
        /// Clicks the item from code: the same events as a click of the user.
        /// </summary>
        public void RaiseClick()
        {
            DoClick();
        }

        public override string ToString()
        {
            return m_Text.Length > 0 ? m_Text : m_Name;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                foreach (BaseItem sub in m_SubItems) sub.Dispose();
                if (m_View != null) m_View.Dispose();
            }
            base.Dispose(disposing);
        }

        protected virtual void OnClick(EventArgs e)
        {
            if (Click != null) Click(this, e);
        }

        internal virtual void DoClick()
        {
            IItemHost host = Host;
            OnClicking();
            if (host != null) host.ItemClicking(this);
            OnClick(EventArgs.Empty);
            if (host != null) host.ItemClicked(this);
        }

        internal virtual void OnClicking()
        {
        }

        internal IItemHost Host
        {
            get
            {
                BaseItem item = this;
                while (item.m_Parent != null) item = item.m_Parent;
                return item.m_Container;
            }
        }

        internal ImageList HostImages
        {
            get
            {
                IItemHost host = Host;
                return host != null && host.Manager != null ? host.Manager.Images : null;
            }
        }

        /// <summary>Finds an item by name among the sub-items, at any depth.</summary>
        internal BaseItem FindSubItem(string name)
        {
            foreach (BaseItem item in m_SubItems)
            {
                if (item.Name == name) return item;
                BaseItem found = item.FindSubItem(name);
                if (found != null) return found;
            }
            return null;
        }

        /// <summary>This item and the other items of its name on the bars and context menus of its manager.</summary>
        private List<BaseItem> Namesakes()
        {
            List<BaseItem> items = new List<BaseItem>();
            items.Add(this);
            IItemHost host = Host;
            if (host == null || host.Manager == null || m_Name.Length == 0) return items;
            foreach (Bar bar in host.Manager.Bars) AddNamesakes(bar.Items, items);
            AddNamesakes(host.Manager.ContextMenus, items);
            return items;
        }

        private void AddNamesakes(SubItemsCollection list, List<BaseItem> items)
        {
            foreach (BaseItem item in list)
            {
                if (item.m_Name == m_Name && item != this) items.Add(item);
                AddNamesakes(item.SubItems, items);
            }
        }

        /// <summary>Tells the holder of the item that what it shows has changed.</summary>
        internal void NotifyChanged()
        {
            IItemHost host = Host;
            if (host != null) host.ItemsChanged();
        }

        #region View

        /// <summary>
        /// The tool strip item that shows this item, in a menu or on a tool bar.
        /// </summary>
        internal ToolStripItem GetView(bool inMenu)
        {
            if (m_View == null || !ViewFits(inMenu))
            {
                m_View = CreateView(inMenu);
                m_ViewInMenu = inMenu;
                // A hosted control (combo box, text box, progress bar) is no button to click.
                if (!(m_View is ToolStripControlHost)) m_View.Click += View_Click;
                ToolStripDropDownItem dropDown = m_View as ToolStripDropDownItem;
                if (dropDown != null) dropDown.DropDownOpening += View_DropDownOpening;
            }
            UpdateView();
            ToolStripDropDownItem parentView = m_View as ToolStripDropDownItem;
            if (parentView != null) FillDropDown(parentView.DropDownItems);
            return m_View;
        }

        internal virtual bool ViewFits(bool inMenu)
        {
            return true;
        }

        internal virtual ToolStripItem CreateView(bool inMenu)
        {
            return new ToolStripLabel();
        }

        internal virtual void UpdateView()
        {
            if (m_View == null) return;
            m_View.Name = m_Name;
            m_View.Text = m_Text;
            m_View.Enabled = m_Enabled;
            m_View.Available = m_Visible;
            m_View.ToolTipText = m_Tooltip;
        }

        /// <summary>Puts the views of the sub-items in a drop-down, a separator before each group.</summary>
        internal void FillDropDown(ToolStripItemCollection items)
        {
            items.Clear();
            foreach (BaseItem sub in m_SubItems)
            {
                if (sub.BeginGroup && items.Count > 0) items.Add(new ToolStripSeparator());
                items.Add(sub.GetView(true));
            }
        }

        private void View_Click(object sender, EventArgs e)
        {
            // An item that opens sub-items is clicked too, as it opens them.
            if (m_Enabled)
                DoClick();
        }

        private void View_DropDownOpening(object sender, EventArgs e)
        {
            IItemHost host = Host;
            if (host != null && host.Manager != null) host.Manager.OnPopupOpen(this);
        }

        #endregion
    }

    /// <summary>
    /// The items of a bar, of a pane or the sub-items of an item.
    /// </summary>
    public class SubItemsCollection : IEnumerable<BaseItem>
    {
        private readonly List<BaseItem> m_List = new List<BaseItem>();
        private readonly BaseItem m_ParentItem;
        private readonly IItemHost m_Container;

        internal SubItemsCollection(BaseItem parent)
        {
            m_ParentItem = parent;
        }

        internal SubItemsCollection(IItemHost container)
        {
            m_Container = container;
        }

        public int Count
        {
            get { return m_List.Count; }
        }

        public BaseItem this[int index]
        {
            get { return m_List[index]; }
        }

        /// <summary>The item of this name, or null.</summary>
        public BaseItem this[string name]
        {
            get
            {
                int index = IndexOf(name);
                return index >= 0 ? m_List[index] : null;
            }
        }

        public int Add(BaseItem item)
        {
            Attach(item);
            m_List.Add(item);
            Changed();
            return m_List.Count - 1;
        }

        public void AddRange(BaseItem[] items)
        {
            foreach (BaseItem item in items)
            {
                Attach(item);
                m_List.Add(item);
            }
            Changed();
        }

        public void Insert(int index, BaseItem item)
        {
            Attach(item);
            m_List.Insert(index, item);
            Changed();
        }

        public void Remove(BaseItem item)
        {
            if (m_List.Remove(item))
            {
                Detach(item);
                Changed();
            }
        }

        public void Remove(int index)
        {
            BaseItem item = m_List[index];
            m_List.RemoveAt(index);
            Detach(item);
            Changed();
        }

        public void Remove(string name)
        {
            int index = IndexOf(name);
            if (index >= 0) Remove(index);
        }

        public void Clear()
        {
            foreach (BaseItem item in m_List) Detach(item);
            m_List.Clear();
            Changed();
        }

        public bool Contains(BaseItem item)
        {
            return m_List.Contains(item);
        }

        public bool Contains(string name)
        {
            return IndexOf(name) >= 0;
        }

        public int IndexOf(BaseItem item)
        {
            return m_List.IndexOf(item);
        }

        public int IndexOf(string name)
        {
            for (int i = 0; i < m_List.Count; i++)
                if (m_List[i].Name == name) return i;
            return -1;
        }

        public IEnumerator<BaseItem> GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        private void Attach(BaseItem item)
        {
            if (item.m_Collection != null && item.m_Collection != this) item.m_Collection.m_List.Remove(item);
            item.m_Parent = m_ParentItem;
            item.m_Container = m_Container;
            item.m_Collection = this;
        }

        private void Detach(BaseItem item)
        {
            if (item.m_Collection != this) return;
            item.m_Parent = null;
            item.m_Container = null;
            item.m_Collection = null;
        }

        private void Changed()
        {
            if (m_ParentItem != null) m_ParentItem.NotifyChanged();
            else if (m_Container != null) m_Container.ItemsChanged();
        }
    }
}
