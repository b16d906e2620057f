// Stand-in for ComponentGo.Calendars: the rows of a ResourceScheduler.
using System;
using System.Collections;
using System.Drawing;

namespace ComponentGo.Calendars
{
    /// <summary>
    /// One row of a ResourceScheduler, labelled with Text in the resource column.
    /// </summary>
    public class Resource
    {
        private string m_text;
        private Color m_backColor = Color.Transparent;
        private bool m_forceEmpty;
        internal CalendarBase m_owner;

        public Resource(string text)
        {
            m_text = text;
        }

        public string Text
        {
            get { return m_text; }
            set { m_text = value; Changed(); }
        }

        /// <summary>
        /// Background of the row's cells; Transparent leaves the work-hour colours.
        /// </summary>
        public Color BackColor
        {
            get { return m_backColor; }
            set { m_backColor = value; Changed(); }
        }

        /// <summary>
        /// A row forced empty is hatched and shows none of its appointments.
        /// </summary>
        public bool ForceEmpty
        {
            get { return m_forceEmpty; }
            set { m_forceEmpty = value; Changed(); }
        }

        private void Changed()
        {
            if (m_owner != null)
                m_owner.Invalidate();
        }
    }

    public class ResourceCollection : CollectionBase
    {
        private CalendarBase m_owner;

        internal ResourceCollection(CalendarBase owner)
        {
            m_owner = owner;
        }

        public Resource this[int index]
        {
            get { return (Resource)List[index]; }
        }

        public int Add(Resource resource)
        {
            return List.Add(resource);
        }

        public void AddRange(Resource[] resources)
        {
            foreach (Resource resource in resources)
                Add(resource);
        }

        public int IndexOf(Resource resource)
        {
            return List.IndexOf(resource);
        }

        protected override void OnValidate(object value)
        {
            if (!(value is Resource))
                throw new ArgumentException("Only resources can be added.");
        }

        protected override void OnInsertComplete(int index, object value)
        {
            ((Resource)value).m_owner = m_owner;
            m_owner.Invalidate();
        }

        protected override void OnRemoveComplete(int index, object value)
        {
            ((Resource)value).m_owner = null;
            m_owner.Invalidate();
        }

        protected override void OnClearComplete()
        {
            m_owner.Invalidate();
        }
    }
}
