// Stand-in for ComponentGo.Calendars: what the ResourceScheduler and the MonthlyCalendar share (appointments, selection, editing with the mouse).
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentGo.Calendars
{
    /// <summary>
    /// A calendar made of time cells. With the left button the user selects cells by dragging over
    /// them, selects an appointment by clicking it, moves it by dragging its body and changes its
    /// begin or end by dragging its left or right edge; releasing the button after a change raises
    /// AppointmentChanged. A double click or Enter raises Default.
    /// </summary>
    public abstract class CalendarBase : Control
    {
        private enum DragMode { None, Select, Move, ResizeBegin, ResizeEnd }

        private const int EdgeWidth = 4;

        private AppointmentCollection m_appointments;
        private DateTime m_selectedDateBegin;
        private DateTime m_selectedDateEnd;
        private int m_selectedResource;
        private FreeDays m_freeDay = FreeDays.None;
        private Color m_freeHourColor = Color.Khaki;
        private bool m_enableEditInPlace = true;
        private bool m_todayMarkerVisible = true;
        private bool m_allowOverlap = true;
        private ScrollBars m_scrollBars = ScrollBars.Both;

        private DragMode m_drag = DragMode.None;
        private Appointment m_dragged;
        private DateTime m_anchor;
        private int m_anchorResource;
        private DateTime m_origBegin;
        private DateTime m_origEnd;
        private int m_origResource;
        private bool m_changed;

        public event AppointmentEventHandler AppointmentChanged;
        public event AppointmentEventHandler SelectionChanged;
        public event EventHandler Default;

        protected CalendarBase()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer
                | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = Color.White;
            m_appointments = new AppointmentCollection(this);
        }

        #region Properties

        public AppointmentCollection Appointments
        {
            get { return m_appointments; }
        }

        public DateTime SelectedDateBegin
        {
            get { return m_selectedDateBegin; }
            set { m_selectedDateBegin = value; Invalidate(); }
        }

        /// <summary>
        /// The selection ends at the start of this cell (the cell itself is not selected).
        /// </summary>
        public DateTime SelectedDateEnd
        {
            get { return m_selectedDateEnd; }
            set { m_selectedDateEnd = NormalizeSelectionEnd(m_selectedDateBegin, value); Invalidate(); }
        }

        public FreeDays FreeDay
        {
            get { return m_freeDay; }
            set { m_freeDay = value; Invalidate(); }
        }

        public Color FreeHourColor
        {
            get { return m_freeHourColor; }
            set { m_freeHourColor = value; Invalidate(); }
        }

        public bool EnableEditInPlace
        {
            get { return m_enableEditInPlace; }
            set { m_enableEditInPlace = value; }
        }

        public bool TodayMarkerVisible
        {
            get { return m_todayMarkerVisible; }
            set { m_todayMarkerVisible = value; Invalidate(); }
        }

        /// <summary>
        /// When false an appointment cannot be moved or stretched over another one of its row.
        /// </summary>
        public bool AllowOverlap
        {
            get { return m_allowOverlap; }
            set { m_allowOverlap = value; }
        }

        public ScrollBars ScrollBars
        {
            get { return m_scrollBars; }
            set { m_scrollBars = value; }
        }

        protected int SelectedRow
        {
            get { return m_selectedResource; }
            set { m_selectedResource = value; Invalidate(); }
        }

        #endregion

        #region Geometry given by the calendars

        /// <summary>
        /// The row and the first moment of the cell under pt; false outside the cells.
        /// </summary>
        protected abstract bool HitCell(Point pt, out int resource, out DateTime cellBegin);

        protected abstract TimeSpan CellSpan { get; }

        /// <summary>
        /// The part of the control that holds the cells.
        /// </summary>
        protected abstract Rectangle CellArea { get; }

        /// <summary>
        /// The rectangles an appointment is drawn in, left to right; none when it is not shown.
        /// </summary>
        protected abstract Rectangle[] GetBounds(Appointment appointment);

        internal abstract void EnsureVisible(Appointment appointment);

        /// <summary>
        /// True when a moved appointment keeps its row.
        /// </summary>
        protected virtual bool KeepsResource
        {
            get { return false; }
        }

        protected virtual bool Accepts(DateTime begin, DateTime end)
        {
            return true;
        }

        protected virtual DateTime NormalizeSelectionEnd(DateTime begin, DateTime end)
        {
            return end;
        }

        #endregion

        #region Hit tests

        public Appointment HitAppointmentTest(Point pt)
        {
            for (int i = m_appointments.Count - 1; i >= 0; i--)
            {
                foreach (Rectangle bounds in GetBounds(m_appointments[i]))
                {
                    if (bounds.Contains(pt))
                        return m_appointments[i];
                }
            }
            return null;
        }

        /// <summary>
        /// The first moment of the cell nearest to pt.
        /// </summary>
        public DateTime HitDateTimeTest(Point pt)
        {
            int resource;
            DateTime cellBegin;
            HitCell(pClamp(pt), out resource, out cellBegin);
            return cellBegin;
        }

        private Point pClamp(Point pt)
        {
            Rectangle area = CellArea;
            int x = Math.Max(area.Left, Math.Min(area.Right - 1, pt.X));
            int y = Math.Max(area.Top, Math.Min(area.Bottom - 1, pt.Y));
            return new Point(x, y);
        }

        #endregion

        #region Mouse and keyboard

        protected override void OnMouseDown(MouseEventArgs e)
        {
            Focus();
            if (e.Clicks < 2)
                pBeginDrag(e);
            base.OnMouseDown(e);
        }

        private void pBeginDrag(MouseEventArgs e)
        {
            int resource;
            DateTime cell;
            Appointment hit = HitAppointmentTest(e.Location);
            if (hit != null)
            {
                pSelect(hit);
                if (e.Button != MouseButtons.Left || !HitCell(e.Location, out resource, out cell))
                    return;
                Rectangle[] bounds = GetBounds(hit);
                Rectangle first = bounds[0];
                Rectangle last = bounds[bounds.Length - 1];
                m_drag = DragMode.Move;
                if (first.Contains(e.Location) && e.X - first.Left <= EdgeWidth)
                    m_drag = DragMode.ResizeBegin;
                else if (last.Contains(e.Location) && last.Right - e.X <= EdgeWidth)
                    m_drag = DragMode.ResizeEnd;
                m_dragged = hit;
                m_anchor = cell;
                m_anchorResource = resource;
                m_origBegin = hit.DateBegin;
                m_origEnd = hit.DateEnd;
                m_origResource = hit.ResourceIndex;
                m_changed = false;
                Capture = true;
                return;
            }

            if (!HitCell(e.Location, out resource, out cell))
                return;
            // A right click inside the selection keeps it for the context menu the owner shows.
            if (e.Button == MouseButtons.Right && resource == m_selectedResource
                && cell >= m_selectedDateBegin && cell < m_selectedDateEnd)
                return;
            pSelect(null);
            m_selectedResource = resource;
            m_selectedDateBegin = cell;
            m_selectedDateEnd = cell + CellSpan;
            Invalidate();
            if (e.Button == MouseButtons.Left)
            {
                m_drag = DragMode.Select;
                m_anchor = cell;
                m_anchorResource = resource;
                Capture = true;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (m_drag == DragMode.None)
            {
                Cursor = pOnEdge(e.Location) ? Cursors.SizeWE : Cursors.Default;
                return;
            }
            int resource;
            DateTime cell;
            if (!HitCell(pClamp(e.Location), out resource, out cell))
                return;
            TimeSpan delta = cell - m_anchor;
            switch (m_drag)
            {
                case DragMode.Select:
                    m_selectedDateBegin = (cell < m_anchor) ? cell : m_anchor;
                    m_selectedDateEnd = ((cell < m_anchor) ? m_anchor : cell) + CellSpan;
                    Invalidate();
                    break;
                case DragMode.Move:
                    pTrack(m_origBegin + delta, m_origEnd + delta,
                        KeepsResource ? m_origResource : m_origResource + resource - m_anchorResource);
                    break;
                case DragMode.ResizeBegin:
                    DateTime begin = m_origBegin + delta;
                    if (begin < m_origEnd || (m_dragged.AllDay && begin.Date <= m_origEnd.Date))
                        pTrack(begin, m_origEnd, m_origResource);
                    break;
                case DragMode.ResizeEnd:
                    DateTime end = m_origEnd + delta;
                    if (end > m_origBegin || (m_dragged.AllDay && end.Date >= m_origBegin.Date))
                        pTrack(m_origBegin, end, m_origResource);
                    break;
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            DragMode drag = m_drag;
            m_drag = DragMode.None;
            Capture = false;
            if ((drag == DragMode.Move || drag == DragMode.ResizeBegin || drag == DragMode.ResizeEnd) && m_changed)
            {
                OnAppointmentChanged(new AppointmentEventArgs(m_dragged,
                    drag == DragMode.Move ? AppointmentChangeReason.Move : AppointmentChangeReason.Resize));
            }
            base.OnMouseUp(e);
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            OnDefault(EventArgs.Empty);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Enter)
                OnDefault(EventArgs.Empty);
        }

        private bool pOnEdge(Point pt)
        {
            Appointment hit = HitAppointmentTest(pt);
            if (hit == null)
                return false;
            Rectangle[] bounds = GetBounds(hit);
            return (bounds[0].Contains(pt) && pt.X - bounds[0].Left <= EdgeWidth)
                || (bounds[bounds.Length - 1].Contains(pt) && bounds[bounds.Length - 1].Right - pt.X <= EdgeWidth);
        }

        /// <summary>
        /// Puts the dragged appointment where the mouse takes it, unless the calendar refuses the
        /// span or the row would get two appointments over each other.
        /// </summary>
        private void pTrack(DateTime begin, DateTime end, int resource)
        {
            if (!Accepts(begin, end) || resource < 0)
                return;
            if (!m_allowOverlap)
            {
                foreach (Appointment other in m_appointments)
                {
                    if (other != m_dragged && other.ResourceIndex == resource
                        && begin < other.DateEnd && other.DateBegin < end)
                        return;
                }
            }
            m_dragged.DateBegin = begin;
            m_dragged.DateEnd = end;
            m_dragged.ResourceIndex = resource;
            m_changed = begin != m_origBegin || end != m_origEnd || resource != m_origResource;
        }

        private void pSelect(Appointment appointment)
        {
            foreach (Appointment other in m_appointments)
            {
                if (other != appointment && other.Selected)
                    other.Selected = false;
            }
            if (appointment != null)
                appointment.Selected = true;
            OnSelectionChanged(new AppointmentEventArgs(appointment, AppointmentChangeReason.Move));
        }

        #endregion

        protected virtual void OnAppointmentChanged(AppointmentEventArgs e)
        {
            if (AppointmentChanged != null)
                AppointmentChanged(this, e);
            Invalidate();
        }

        protected virtual void OnSelectionChanged(AppointmentEventArgs e)
        {
            if (SelectionChanged != null)
                SelectionChanged(this, e);
        }

        protected virtual void OnDefault(EventArgs e)
        {
            if (Default != null)
                Default(this, e);
        }

        /// <summary>
        /// Draws an appointment: its colour, the busy bar on the left, a frame (thicker when it is
        /// selected) and its text.
        /// </summary>
        protected void DrawAppointment(Graphics g, Appointment appointment, Rectangle bounds)
        {
            using (SolidBrush back = new SolidBrush(appointment.BackColor))
                g.FillRectangle(back, bounds);
            using (SolidBrush busy = new SolidBrush(appointment.BusyColor))
                g.FillRectangle(busy, bounds.Left, bounds.Top, Math.Min(5, bounds.Width), bounds.Height);
            using (Pen frame = new Pen(appointment.Selected ? Color.Black : Color.DimGray, appointment.Selected ? 2 : 1))
                g.DrawRectangle(frame, bounds.Left, bounds.Top, bounds.Width - 1, bounds.Height - 1);
            RectangleF text = new RectangleF(bounds.Left + 6, bounds.Top + 1, Math.Max(0, bounds.Width - 7), bounds.Height - 2);
            using (StringFormat format = new StringFormat(StringFormatFlags.NoWrap))
            {
                format.Trimming = StringTrimming.EllipsisCharacter;
                format.LineAlignment = StringAlignment.Center;
                g.DrawString(appointment.Text, Font, Brushes.Black, text, format);
            }
        }
    }
}
