// Stand-in for ComponentGo.Calendars: the MonthlyCalendar, six weeks of days with all-day appointments.
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace ComponentGo.Calendars
{
    /// <summary>
    /// Six weeks of days, Monday first, starting with the week of FirstDate. Days of FirstDate's
    /// month are drawn in WorkHourColor, the others in WorkHourColorSecond. A selection is made of
    /// whole days; appointments are bars across the days they cover.
    /// </summary>
    public class MonthlyCalendar : CalendarBase
    {
        private const int Weeks = 6;
        private const int BarHeight = 14;

        private DateTime m_firstDate;
        private Color m_workHourColor = Color.White;
        private Color m_workHourColorSecond = Color.FromArgb(224, 224, 224);

        public MonthlyCalendar()
        {
            m_firstDate = new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1);
            SelectedDateBegin = DateTime.Today;
            SelectedDateEnd = DateTime.Today.AddDays(1);
        }

        public DateTime FirstDate
        {
            get { return m_firstDate; }
            set { m_firstDate = value; Invalidate(); }
        }

        public Color WorkHourColor
        {
            get { return m_workHourColor; }
            set { m_workHourColor = value; Invalidate(); }
        }

        public Color WorkHourColorSecond
        {
            get { return m_workHourColorSecond; }
            set { m_workHourColorSecond = value; Invalidate(); }
        }

        #region Geometry

        private DateTime GridStart
        {
            get { return m_firstDate.Date.AddDays(-(((int)m_firstDate.DayOfWeek + 6) % 7)); }
        }

        private int HeaderHeight
        {
            get { return Font.Height + 6; }
        }

        private int DayWidth
        {
            get { return Math.Max(1, Width / 7); }
        }

        private int DayHeight
        {
            get { return Math.Max(1, (Height - HeaderHeight) / Weeks); }
        }

        protected override TimeSpan CellSpan
        {
            get { return new TimeSpan(1, 0, 0, 0); }
        }

        protected override bool KeepsResource
        {
            get { return true; }
        }

        protected override Rectangle CellArea
        {
            get { return new Rectangle(0, HeaderHeight, DayWidth * 7, DayHeight * Weeks); }
        }

        protected override bool HitCell(Point pt, out int resource, out DateTime cellBegin)
        {
            resource = 0;
            cellBegin = DateTime.MinValue;
            if (pt.X < 0 || pt.Y < HeaderHeight)
                return false;
            int column = pt.X / DayWidth;
            int week = (pt.Y - HeaderHeight) / DayHeight;
            if (column > 6 || week >= Weeks)
                return false;
            cellBegin = GridStart.AddDays(week * 7 + column);
            return true;
        }

        /// <summary>
        /// A selection always holds at least the day it begins on.
        /// </summary>
        protected override DateTime NormalizeSelectionEnd(DateTime begin, DateTime end)
        {
            return (end <= begin) ? begin.Date.AddDays(1) : end;
        }

        /// <summary>
        /// Last day an appointment covers: an end at midnight belongs to the day before, unless
        /// the appointment is all-day.
        /// </summary>
        private static DateTime LastDay(Appointment appointment)
        {
            DateTime last = appointment.DateEnd.Date;
            if (!appointment.AllDay && appointment.DateEnd > appointment.DateBegin && appointment.DateEnd.TimeOfDay == TimeSpan.Zero)
                last = last.AddDays(-1);
            return (last < appointment.DateBegin.Date) ? appointment.DateBegin.Date : last;
        }

        /// <summary>
        /// One bar per week the appointment covers; in each week the bars of the appointments
        /// before it in the collection come first.
        /// </summary>
        protected override Rectangle[] GetBounds(Appointment appointment)
        {
            System.Collections.ArrayList bounds = new System.Collections.ArrayList();
            DateTime first = appointment.DateBegin.Date;
            DateTime last = LastDay(appointment);
            for (int week = 0; week < Weeks; week++)
            {
                DateTime weekStart = GridStart.AddDays(week * 7);
                DateTime weekEnd = weekStart.AddDays(6);
                if (last < weekStart || first > weekEnd)
                    continue;
                int lane = 0;
                foreach (Appointment other in Appointments)
                {
                    if (other == appointment)
                        break;
                    if (!(LastDay(other) < weekStart || other.DateBegin.Date > weekEnd))
                        lane++;
                }
                DateTime from = (first > weekStart) ? first : weekStart;
                DateTime to = (last < weekEnd) ? last : weekEnd;
                int top = HeaderHeight + week * DayHeight + Font.Height + 2 + lane * (BarHeight + 1);
                if (top + BarHeight > HeaderHeight + (week + 1) * DayHeight)
                    continue;
                int left = (from - weekStart).Days * DayWidth + 2;
                int width = ((to - from).Days + 1) * DayWidth - 4;
                bounds.Add(new Rectangle(left, top, width, BarHeight));
            }
            return (Rectangle[])bounds.ToArray(typeof(Rectangle));
        }

        internal override void EnsureVisible(Appointment appointment)
        {
            DateTime begin = appointment.DateBegin.Date;
            if (begin < GridStart || begin >= GridStart.AddDays(Weeks * 7))
                FirstDate = new DateTime(begin.Year, begin.Month, 1);
        }

        #endregion

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            int header = HeaderHeight;
            int dayWidth = DayWidth;
            int dayHeight = DayHeight;
            DateTime gridStart = GridStart;

            g.Clear(BackColor);
            g.FillRectangle(SystemBrushes.Control, 0, 0, dayWidth * 7, header);
            for (int column = 0; column < 7; column++)
            {
                string name = CultureInfo.CurrentCulture.DateTimeFormat.GetAbbreviatedDayName((DayOfWeek)((column + 1) % 7));
                g.DrawString(name, Font, Brushes.Black, column * dayWidth + 2, 3);
            }

            for (int week = 0; week < Weeks; week++)
            {
                for (int column = 0; column < 7; column++)
                {
                    DateTime day = gridStart.AddDays(week * 7 + column);
                    Rectangle cell = new Rectangle(column * dayWidth, header + week * dayHeight, dayWidth, dayHeight);
                    bool weekend = column >= 5;
                    Color back = (day.Month == m_firstDate.Month) ? m_workHourColor : m_workHourColorSecond;
                    if (weekend && FreeDay == FreeDays.Selectable)
                        back = FreeHourColor;
                    if (day >= SelectedDateBegin.Date && day < SelectedDateEnd)
                        back = SystemColors.Highlight;
                    using (SolidBrush brush = new SolidBrush(back))
                        g.FillRectangle(brush, cell);
                    g.DrawRectangle(SystemPens.ControlDark, cell.Left, cell.Top, cell.Width - 1, cell.Height - 1);
                    Brush number = (weekend && FreeDay == FreeDays.Red) ? Brushes.Red : Brushes.Black;
                    g.DrawString(day.Day.ToString(), Font, number, cell.Left + 2, cell.Top + 1);
                    if (TodayMarkerVisible && day == DateTime.Today)
                        g.DrawRectangle(Pens.Red, cell.Left + 1, cell.Top + 1, cell.Width - 3, cell.Height - 3);
                }
            }

            foreach (Appointment appointment in Appointments)
            {
                foreach (Rectangle bounds in GetBounds(appointment))
                    DrawAppointment(g, appointment, bounds);
            }
            base.OnPaint(e);
        }
    }
}
