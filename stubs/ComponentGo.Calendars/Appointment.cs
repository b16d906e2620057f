// Stand-in for ComponentGo.Calendars: appointments, their collection and change events.
using System;
using System.Collections;
using System.Drawing;

namespace ComponentGo.Calendars
{
    public delegate void AppointmentEventHandler(object sender, AppointmentEventArgs args);

    public class AppointmentEventArgs : EventArgs
    {
        private Appointment m_appointment;
        private AppointmentChangeReason m_reason;

        public AppointmentEventArgs(Appointment appointment, AppointmentChangeReason reason)
        {
            m_appointment = appointment;
            m_reason = reason;
        }

        public Appointment Appointment
        {
            get { return m_appointment; }
        }

        public AppointmentChangeReason Reason
        {
            get { return m_reason; }
        }
    }

    /// <summary>
    /// One entry of a calendar: a time span on one resource row, drawn as a rectangle in BackColor
    /// with a BusyColor bar on its left.
    /// </summary>
    public class Appointment
    {
        private DateTime m_dateBegin;
        private DateTime m_dateEnd;
        private string m_text = "";
        private Color m_backColor = Color.White;
        private Color m_busyColor = Color.Blue;
        private int m_resourceIndex;
        private bool m_allDay;
        private bool m_selected;
        internal CalendarBase m_owner;

        public DateTime DateBegin
        {
            get { return m_dateBegin; }
            set { m_dateBegin = value; Changed(); }
        }

        public DateTime DateEnd
        {
            get { return m_dateEnd; }
            set { m_dateEnd = value; Changed(); }
        }

        public string Text
        {
            get { return m_text; }
            set { m_text = value; Changed(); }
        }

        public Color BackColor
        {
            get { return m_backColor; }
            set { m_backColor = value; Changed(); }
        }

        public Color BusyColor
        {
            get { return m_busyColor; }
            set { m_busyColor = value; Changed(); }
        }

        public int ResourceIndex
        {
            get { return m_resourceIndex; }
            set { m_resourceIndex = value; Changed(); }
        }

        /// <summary>
        /// An all-day appointment covers whole days, from the day of DateBegin to the day of
        /// DateEnd.
        /// </summary>
        public bool AllDay
        {
            get { return m_allDay; }
            set { m_allDay = value; Changed(); }
        }

        public bool Selected
        {
            get { return m_selected; }
            set { m_selected = value; Changed(); }
        }

        /// <summary>
        /// Scrolls the calendar that holds the appointment so that it shows it.
        /// </summary>
        public void EnsureVisible()
        {
            if (m_owner != null)
                m_owner.EnsureVisible(this);
        }

        /// <summary>
        /// A copy of the same class that belongs to no calendar.
        /// </summary>
        public Appointment Clone()
        {
            Appointment copy = (Appointment)MemberwiseClone();
            copy.m_owner = null;
            copy.m_selected = false;
            return copy;
        }

        /// <summary>
        /// Last moment the appointment covers: the end of DateEnd's day for an all-day one.
        /// </summary>
        internal DateTime CoveredEnd
        {
            get { return m_allDay ? m_dateEnd.Date.AddDays(1).AddTicks(-1) : m_dateEnd; }
        }

        private void Changed()
        {
            if (m_owner != null)
                m_owner.Invalidate();
        }
    }

    public class AppointmentCollection : CollectionBase
    {
        private CalendarBase m_owner;

        internal AppointmentCollection(CalendarBase owner)
        {
            m_owner = owner;
        }

        public Appointment this[int index]
        {
            get { return (Appointment)List[index]; }
        }

        public int Add(Appointment appointment)
        {
            return List.Add(appointment);
        }

        public void Remove(Appointment appointment)
        {
            List.Remove(appointment);
        }

        public bool Contains(Appointment appointment)
        {
            return List.Contains(appointment);
        }

        /// <summary>
        /// The selected appointments, in collection order.
        /// </summary>
        public Appointment[] Selected
        {
            get
            {
                ArrayList selected = new ArrayList();
                foreach (Appointment appointment in List)
                {
                    if (appointment.Selected)
                        selected.Add(appointment);
                }
                return (Appointment[])selected.ToArray(typeof(Appointment));
            }
        }

        public Appointment FirstSelected
        {
            get
            {
                foreach (Appointment appointment in List)
                {
                    if (appointment.Selected)
                        return appointment;
                }
                return null;
            }
        }

        /// <summary>
        /// The appointments that cover the moment date.
        /// </summary>
        public Appointment[] Find(DateTime date)
        {
            ArrayList found = new ArrayList();
            foreach (Appointment appointment in List)
            {
                if (appointment.DateBegin <= date && date <= appointment.CoveredEnd)
                    found.Add(appointment);
            }
            return (Appointment[])found.ToArray(typeof(Appointment));
        }

        public Appointment FindFirst(DateTime date)
        {
            Appointment[] found = Find(date);
            return found.Length > 0 ? found[0] : null;
        }

        protected override void OnValidate(object value)
        {
            if (!(value is Appointment))
                throw new ArgumentException("Only appointments can be added.");
        }

        protected override void OnInsertComplete(int index, object value)
        {
            ((Appointment)value).m_owner = m_owner;
            m_owner.Invalidate();
        }

        protected override void OnRemoveComplete(int index, object value)
        {
            ((Appointment)value).m_owner = null;
            m_owner.Invalidate();
        }

        protected override void OnClear()
        {
            foreach (Appointment appointment in List)
                appointment.m_owner = null;
        }

        protected override void OnClearComplete()
        {
            m_owner.Invalidate();
        }
    }
}
