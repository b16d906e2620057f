// Stand-in for DevComponents.DotNetBar: dock sites and the document containers that split the fill site among bars.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// A part of the fill dock site: one bar or a group of parts.
    /// </summary>
    public abstract class DocumentBaseContainer
    {
        internal int m_LayoutWidth;
        internal int m_LayoutHeight;
        private Rectangle m_DisplayBounds;

        /// <summary>Asks for this width when the parts are laid side by side.</summary>
        public virtual void SetWidth(int width)
        {
            m_LayoutWidth = width;
        }

        /// <summary>Asks for this height when the parts are laid one above the other.</summary>
        public virtual void SetHeight(int height)
        {
            m_LayoutHeight = height;
        }

        /// <summary>Where the part was laid out last.</summary>
        public Rectangle DisplayBounds
        {
            get { return m_DisplayBounds; }
        }

        public abstract bool Visible { get; }

        internal virtual void Layout(Rectangle bounds)
        {
            m_DisplayBounds = bounds;
        }

        internal abstract bool Contains(Bar bar);
    }

    /// <summary>
    /// A bar in the fill dock site.
    /// </summary>
    public class DocumentBarContainer : DocumentBaseContainer
    {
        public DocumentBarContainer() { }

        public DocumentBarContainer(Bar bar)
        {
            Bar = bar;
        }

        public DocumentBarContainer(Bar bar, int width, int height) : this(bar)
        {
            SetWidth(width);
            SetHeight(height);
        }

        public Bar Bar { get; set; }

        public override bool Visible
        {
            get { return Bar != null && Bar.Visible; }
        }

        internal override void Layout(Rectangle bounds)
        {
            base.Layout(bounds);
            if (Bar != null) Bar.Bounds = bounds;
        }

        internal override bool Contains(Bar bar)
        {
            return Bar == bar;
        }
    }

    /// <summary>
    /// A group of parts laid side by side (Horizontal) or one above the other (Vertical). Each
    /// part gets the size asked with SetWidth/SetHeight; the last shown part takes what is left.
    /// </summary>
    public class DocumentDockContainer : DocumentBaseContainer
    {
        private readonly DocumentBaseContainerCollection m_Documents = new DocumentBaseContainerCollection();

        public DocumentDockContainer() { }

        public DocumentDockContainer(DocumentBaseContainer[] documents, eOrientation orientation)
        {
            foreach (DocumentBaseContainer document in documents) m_Documents.Add(document);
            Orientation = orientation;
        }

        public DocumentBaseContainerCollection Documents
        {
            get { return m_Documents; }
        }

        public eOrientation Orientation { get; set; }
        public int SplitterSize { get; set; } = 3;

        public override bool Visible
        {
            get
            {
                foreach (DocumentBaseContainer document in m_Documents)
                    if (document.Visible) return true;
                return false;
            }
        }

        internal override void Layout(Rectangle bounds)
        {
            base.Layout(bounds);
            List<DocumentBaseContainer> shown = new List<DocumentBaseContainer>();
            foreach (DocumentBaseContainer document in m_Documents)
                if (document.Visible) shown.Add(document);
            if (shown.Count == 0) return;

            bool sideBySide = Orientation == eOrientation.Horizontal;
            int total = (sideBySide ? bounds.Width : bounds.Height) - SplitterSize * (shown.Count - 1);
            int[] sizes = new int[shown.Count];
            int asked = 0;
            int free = 1;
            for (int i = 0; i < shown.Count - 1; i++)
            {
                sizes[i] = sideBySide ? shown[i].m_LayoutWidth : shown[i].m_LayoutHeight;
                if (sizes[i] > 0) asked += sizes[i];
                else free++;
            }
            // Parts that ask for more than there is are scaled down; parts that ask nothing share the rest.
            int room = Math.Max(0, total - 20 * free);
            if (asked > room)
            {
                for (int i = 0; i < shown.Count - 1; i++)
                    if (sizes[i] > 0) sizes[i] = (int)((long)sizes[i] * room / asked);
                asked = 0;
                for (int i = 0; i < shown.Count - 1; i++)
                    if (sizes[i] > 0) asked += sizes[i];
            }
            int share = Math.Max(0, total - asked) / free;
            int position = sideBySide ? bounds.X : bounds.Y;
            int end = sideBySide ? bounds.Right : bounds.Bottom;
            for (int i = 0; i < shown.Count; i++)
            {
                int size = i == shown.Count - 1 ? end - position : (sizes[i] > 0 ? sizes[i] : share);
                size = Math.Max(0, size);
                Rectangle r = sideBySide
                    ? new Rectangle(position, bounds.Y, size, bounds.Height)
                    : new Rectangle(bounds.X, position, bounds.Width, size);
                shown[i].Layout(r);
                position += size + SplitterSize;
            }
        }

        internal override bool Contains(Bar bar)
        {
            foreach (DocumentBaseContainer document in m_Documents)
                if (document.Contains(bar)) return true;
            return false;
        }
    }

    public class DocumentBaseContainerCollection : IEnumerable<DocumentBaseContainer>
    {
        private readonly List<DocumentBaseContainer> m_List = new List<DocumentBaseContainer>();

        public int Count
        {
            get { return m_List.Count; }
        }

        public DocumentBaseContainer this[int index]
        {
            get { return m_List[index]; }
        }

        public int Add(DocumentBaseContainer document)
        {
            m_List.Add(document);
            return m_List.Count - 1;
        }

        public void Remove(DocumentBaseContainer document)
        {
            m_List.Remove(document);
        }

        public void Clear()
        {
            m_List.Clear();
        }

        public bool Contains(DocumentBaseContainer document)
        {
            return m_List.Contains(document);
        }

        public IEnumerator<DocumentBaseContainer> GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_List.GetEnumerator();
        }
    }

    /// <summary>
    /// A side of a form where bars dock. The top and bottom sites stack their bars and take their
    /// height; the left and right sites take the width of their widest bar; the fill site lays its
    /// bars out through its DocumentDockContainer.
    /// </summary>
    public class DockSite : Control
    {
        internal DotNetBarManager m_Owner;
        private DocumentDockContainer m_DocumentDockContainer;
        private bool m_InLayout;

        public DocumentDockContainer DocumentDockContainer
        {
            get { return m_DocumentDockContainer; }
            set { m_DocumentDockContainer = value; PerformLayout(); }
        }

        public bool NeedsLayout { get; set; }
        public byte BackgroundImageAlpha { get; set; } = 255;

        public void RecalcLayout()
        {
            PerformLayout();
            Invalidate();
        }

        /// <summary>Puts a bar docked to the document side into the fill layout.</summary>
        internal void AddDocument(Bar bar)
        {
            if (m_DocumentDockContainer == null) m_DocumentDockContainer = new DocumentDockContainer();
            if (!m_DocumentDockContainer.Contains(bar)) m_DocumentDockContainer.Documents.Add(new DocumentBarContainer(bar));
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            Bar bar = e.Control as Bar;
            // A bar put on a site of a manager belongs to that manager.
            if (bar != null && m_Owner != null && bar.m_Owner == null) m_Owner.Bars.Attach(bar);
            RecalcLayout();
        }

        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
            RecalcLayout();
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            if (m_InLayout) return;
            m_InLayout = true;
            try
            {
                if (m_DocumentDockContainer != null || Dock == DockStyle.Fill)
                {
                    if (m_DocumentDockContainer != null) m_DocumentDockContainer.Layout(ClientRectangle);
                    return;
                }
                List<Bar> bars = new List<Bar>();
                foreach (Control control in Controls)
                {
                    Bar bar = control as Bar;
                    if (bar != null && bar.Visible) bars.Add(bar);
                }
                // Bars keep the order of their dock lines, then the order they came in.
                List<Bar> ordered = new List<Bar>(bars);
                ordered.Sort((a, b) => a.DockLine != b.DockLine ? a.DockLine.CompareTo(b.DockLine) : bars.IndexOf(a).CompareTo(bars.IndexOf(b)));
                if (Dock == DockStyle.Top || Dock == DockStyle.Bottom)
                {
                    int y = 0;
                    foreach (Bar bar in ordered)
                    {
                        int height = bar.DockedSize.Height;
                        bar.Bounds = new Rectangle(0, y, ClientSize.Width, height);
                        y += height;
                    }
                    if (Height != y) Height = y;
                }
                else if (Dock == DockStyle.Left || Dock == DockStyle.Right)
                {
                    int width = 0;
                    foreach (Bar bar in ordered) width = Math.Max(width, bar.DockedSize.Width);
                    if (Width != width) Width = width;
                    int y = 0;
                    for (int i = 0; i < ordered.Count; i++)
                    {
                        int height = i == ordered.Count - 1 ? ClientSize.Height - y : ClientSize.Height / ordered.Count;
                        ordered[i].Bounds = new Rectangle(0, y, width, height);
                        y += height;
                    }
                }
            }
            finally
            {
                m_InLayout = false;
            }
        }
    }

    /// <summary>
    /// The panel inside a docking window page.
    /// </summary>
    public class PanelDockContainer : PanelEx
    {
    }
}
