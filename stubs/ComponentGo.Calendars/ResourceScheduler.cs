// Stand-in for ComponentGo.Calendars: the ResourceScheduler, a time grid with one row per resource.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace ComponentGo.Calendars
{
    /// <summary>
    /// One row per resource (its Text in the resource column on the left) and one column per time
    /// cell of HoursResolution, from FirstDateTime on and between MinDate and MaxDate. Cells
    /// between WorkHourBegin and WorkHourEnd are white, the others FreeHourColor. Appointments are
    /// drawn on the row of their ResourceIndex.
    /// </summary>
    public class ResourceScheduler : CalendarBase
    {
        private ResourceCollection m_resources;
        private DateTime m_firstDateTime = DateTime.Today;
        private DateTime m_minDate = new DateTime(1900, 1, 1);
        private DateTime m_maxDate = new DateTime(2100, 1, 1);
        private HoursResolutions m_hoursResolution = HoursResolutions.Half;
        private int m_cellWidth = 12;
        private int m_rowHeight = 20;
        private int m_resourceWidth = 100;
        private TimeSpan m_workHourBegin = new TimeSpan(8, 0, 0);
        private TimeSpan m_workHourEnd = new TimeSpan(17, 0, 0);
        private AmPmMode m_amPmMode = AmPmMode.None;
        private Font m_dateFont;
        private string m_dateLabelFormat = "D";
        private PrintingMode m_printingMode = PrintingMode.Fit;

        public ResourceScheduler()
        {
            m_resources = new ResourceCollection(this);
            m_dateFont = Font;
        }

        #region Properties

        public ResourceCollection Resources
        {
            get { return m_resources; }
        }

        public DateTime FirstDateTime
        {
            get { return m_firstDateTime; }
            set { m_firstDateTime = value; Invalidate(); }
        }

        public DateTime MinDate
        {
            get { return m_minDate; }
            set { m_minDate = value; Invalidate(); }
        }

        public DateTime MaxDate
        {
            get { return m_maxDate; }
            set { m_maxDate = value; Invalidate(); }
        }

        public HoursResolutions HoursResolution
        {
            get { return m_hoursResolution; }
            set { m_hoursResolution = value; Invalidate(); }
        }

        public int CellWidth
        {
            get { return m_cellWidth; }
            set { m_cellWidth = Math.Max(1, value); Invalidate(); }
        }

        public int RowHeight
        {
            get { return m_rowHeight; }
            set { m_rowHeight = Math.Max(1, value); Invalidate(); }
        }

        public int ResourceWidth
        {
            get { return m_resourceWidth; }
            set { m_resourceWidth = Math.Max(0, value); Invalidate(); }
        }

        public TimeSpan WorkHourBegin
        {
            get { return m_workHourBegin; }
            set { m_workHourBegin = value; Invalidate(); }
        }

        public TimeSpan WorkHourEnd
        {
            get { return m_workHourEnd; }
            set { m_workHourEnd = value; Invalidate(); }
        }

        public AmPmMode AmPmMode
        {
            get { return m_amPmMode; }
            set { m_amPmMode = value; Invalidate(); }
        }

        public Font DateFont
        {
            get { return m_dateFont; }
            set { m_dateFont = value; Invalidate(); }
        }

        /// <summary>
        /// Format of the date shown over the time cells of each day.
        /// </summary>
        public string DateLabelFormat
        {
            get { return m_dateLabelFormat; }
            set { m_dateLabelFormat = value; Invalidate(); }
        }

        public PrintingMode PrintingMode
        {
            get { return m_printingMode; }
            set { m_printingMode = value; }
        }

        /// <summary>
        /// Row of the selected cells.
        /// </summary>
        public int SelectedResource
        {
            get { return SelectedRow; }
            set { SelectedRow = value; }
        }

        #endregion

        public void EnsureSelectionVisible()
        {
            pScrollTo(SelectedDateBegin);
        }

        #region Geometry

        private int HeaderHeight
        {
            get { return m_dateFont.Height + Font.Height + 4; }
        }

        protected override TimeSpan CellSpan
        {
            get
            {
                switch (m_hoursResolution)
                {
                    case HoursResolutions.One: return new TimeSpan(1, 0, 0);
                    case HoursResolutions.Ten: return new TimeSpan(0, 10, 0);
                    case HoursResolutions.Five: return new TimeSpan(0, 5, 0);
                    default: return new TimeSpan(0, 30, 0);
                }
            }
        }

        private int X(DateTime time)
        {
            return m_resourceWidth + (int)Math.Round((time - m_firstDateTime).TotalMinutes / CellSpan.TotalMinutes * m_cellWidth);
        }

        /// <summary>
        /// Cells that fit in the control, up to MaxDate.
        /// </summary>
        private int VisibleCells
        {
            get
            {
                int cells = (Width - m_resourceWidth + m_cellWidth - 1) / m_cellWidth;
                int toMax = (int)Math.Ceiling((m_maxDate - m_firstDateTime).TotalMinutes / CellSpan.TotalMinutes);
                return Math.Max(0, Math.Min(cells, toMax));
            }
        }

        protected override Rectangle CellArea
        {
            get { return new Rectangle(m_resourceWidth, HeaderHeight, Math.Max(1, VisibleCells * m_cellWidth), Math.Max(1, m_resources.Count * m_rowHeight)); }
        }

        protected override bool HitCell(Point pt, out int resource, out DateTime cellBegin)
        {
            resource = -1;
            cellBegin = DateTime.MinValue;
            if (pt.X < m_resourceWidth || pt.Y < HeaderHeight)
                return false;
            int row = (pt.Y - HeaderHeight) / m_rowHeight;
            int cell = (pt.X - m_resourceWidth) / m_cellWidth;
            if (row >= m_resources.Count || cell >= VisibleCells)
                return false;
            resource = row;
            cellBegin = m_firstDateTime + TimeSpan.FromTicks(CellSpan.Ticks * cell);
            return cellBegin >= m_minDate;
        }

        protected override Rectangle[] GetBounds(Appointment appointment)
        {
            int row = appointment.ResourceIndex;
            if (row < 0 || row >= m_resources.Count || m_resources[row].ForceEmpty)
                return new Rectangle[0];
            DateTime end = appointment.AllDay ? appointment.DateEnd.Date.AddDays(1) : appointment.DateEnd;
            int left = X(appointment.DateBegin);
            int right = X(end);
            int top = HeaderHeight + row * m_rowHeight;
            return new Rectangle[] { new Rectangle(left, top + 2, Math.Max(right - left, 3), Math.Max(m_rowHeight - 4, 1)) };
        }

        protected override bool Accepts(DateTime begin, DateTime end)
        {
            return begin >= m_minDate && end <= m_maxDate;
        }

        internal override void EnsureVisible(Appointment appointment)
        {
            pScrollTo(appointment.DateBegin);
        }

        /// <summary>
        /// Moves FirstDateTime, in whole cells, so that time is shown; nothing changes when it is
        /// shown already.
        /// </summary>
        private void pScrollTo(DateTime time)
        {
            int cells = (Width - m_resourceWidth) / m_cellWidth;
            if (cells <= 0)
                return;
            TimeSpan shown = TimeSpan.FromTicks(CellSpan.Ticks * cells);
            if (time >= m_firstDateTime && time < m_firstDateTime + shown)
                return;
            long steps = (time - m_minDate).Ticks / CellSpan.Ticks;
            DateTime first = m_minDate + TimeSpan.FromTicks(steps * CellSpan.Ticks);
            if (first + shown > m_maxDate)
                first = m_maxDate - shown;
            if (first < m_minDate)
                first = m_minDate;
            FirstDateTime = first;
        }

        #endregion

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            int header = HeaderHeight;
            int cells = VisibleCells;
            TimeSpan span = CellSpan;
            int cellsPerHour = (int)(60 / span.TotalMinutes);

            g.Clear(BackColor);
            g.FillRectangle(SystemBrushes.Control, 0, 0, Width, header);

            // The date over each day's cells, the hour over each hour.
            for (int i = 0; i < cells; i++)
            {
                DateTime time = m_firstDateTime + TimeSpan.FromTicks(span.Ticks * i);
                int x = m_resourceWidth + i * m_cellWidth;
                if ((i == 0 || time.TimeOfDay == TimeSpan.Zero) && m_dateLabelFormat.Trim().Length > 0)
                    g.DrawString(time.ToString(m_dateLabelFormat), m_dateFont, Brushes.Black, x + 2, 1);
                if (time.Minute == 0)
                {
                    g.DrawLine(SystemPens.ControlDark, x, m_dateFont.Height + 2, x, header);
                    if (cellsPerHour * m_cellWidth >= 14)
                        g.DrawString(time.Hour.ToString(), Font, Brushes.Black, x + 1, m_dateFont.Height + 3);
                }
            }

            for (int row = 0; row < m_resources.Count; row++)
            {
                Resource resource = m_resources[row];
                int top = header + row * m_rowHeight;
                g.FillRectangle(SystemBrushes.Control, 0, top, m_resourceWidth, m_rowHeight);
                if (m_resourceWidth > 0)
                    g.DrawString(resource.Text, Font, Brushes.Black, new RectangleF(2, top + 2, m_resourceWidth - 4, m_rowHeight - 4));
                for (int i = 0; i < cells; i++)
                {
                    DateTime time = m_firstDateTime + TimeSpan.FromTicks(span.Ticks * i);
                    int x = m_resourceWidth + i * m_cellWidth;
                    Color back;
                    if (resource.BackColor != Color.Transparent)
                        back = resource.BackColor;
                    else if (time.TimeOfDay >= m_workHourBegin && time.TimeOfDay < m_workHourEnd)
                        back = Color.White;
                    else
                        back = FreeHourColor;
                    if (row == SelectedResource && time >= SelectedDateBegin && time < SelectedDateEnd)
                        back = SystemColors.Highlight;
                    using (SolidBrush brush = new SolidBrush(back))
                        g.FillRectangle(brush, x, top, m_cellWidth, m_rowHeight);
                    g.DrawLine(time.Minute == 0 ? SystemPens.ControlDark : SystemPens.ControlLight, x, top, x, top + m_rowHeight);
                }
                if (resource.ForceEmpty)
                {
                    using (HatchBrush hatch = new HatchBrush(HatchStyle.BackwardDiagonal, Color.Gray, Color.Transparent))
                        g.FillRectangle(hatch, m_resourceWidth, top, cells * m_cellWidth, m_rowHeight);
                }
                g.DrawLine(SystemPens.ControlDark, 0, top + m_rowHeight - 1, m_resourceWidth + cells * m_cellWidth, top + m_rowHeight - 1);
            }

            if (TodayMarkerVisible && DateTime.Now >= m_firstDateTime && DateTime.Now < m_maxDate)
                g.DrawLine(Pens.Red, X(DateTime.Now), header, X(DateTime.Now), header + m_resources.Count * m_rowHeight);

            foreach (Appointment appointment in Appointments)
            {
                foreach (Rectangle bounds in GetBounds(appointment))
                    DrawAppointment(g, appointment, bounds);
            }
            base.OnPaint(e);
        }
    }
}
