/*
 * An appointment that carries an integer occupancy status and, when built with a unique date, is
 * held to that one day. Only the four-argument constructor turns on single-day mode. In that mode
 * the DateBegin and DateEnd accessors move a time whose day of month differs from UniqueDate to
 * midnight or 23:59 of UniqueDate, and write the result back to the base appointment. Both
 * constructors that take times also turn an end at the next midnight into hour 24 of the start
 * day.
 */
using System;
using ComponentGo.Calendars;

namespace JALBERIO.FX.UI.Schedulers
{
    public class ExtendedAppointment : Appointment
    {
        /// <summary>
        /// Holds an OccupancyValues number as an int; the parameterless constructor sets Occupied.
        /// </summary>
        private int internalStatus;
        /// <summary>
        /// True only for appointments built with a unique date.
        /// </summary>
        private bool IsSingleDay = false;
        private DateTime UniqueDate;

        public ExtendedAppointment()
        {
            this.internalStatus = (int)OccupancyValues.Occupied;
            this.IsSingleDay = false;
        }

        public ExtendedAppointment(DateTime StartTime, DateTime StopTime, int Status)
        {
            base.DateBegin = StartTime;
            // This compares calendar dates, so only an end at midnight on the day after the start
            // is rewritten.
            if ((StopTime.Date == StartTime.Date.AddDays(1)) && (StopTime.Hour == 0) && (StopTime.Minute == 0))
            {
                StopTime = WOCompiler.GetTime(StartTime.Year, StartTime.Month, StartTime.Day, 24, 0);
            }
            base.DateEnd = StopTime;
            this.internalStatus = Status;
            this.IsSingleDay = false;
        }


        public ExtendedAppointment(DateTime StartTime, DateTime StopTime, int Status, DateTime UDate)
        {
            // Year 1 is the year of a default DateTime; both times then take one fixed value, so
            // the appointment has zero length.
            if (StartTime.Year == 1)
            {
                StartTime = new DateTime(2000, 1, 1);
                StopTime = new DateTime(2000, 1, 1);
            }
            base.DateBegin = StartTime;
            if ((StopTime.Date == StartTime.Date.AddDays(1)) && (StopTime.Hour == 0) && (StopTime.Minute == 0))
            {
                StopTime = WOCompiler.GetTime(StartTime.Year, StartTime.Month, StartTime.Day, 24, 0);
            }
            base.DateEnd = StopTime;
            this.internalStatus = Status;
            this.UniqueDate = UDate;
            this.IsSingleDay = true;
        }

        public int Status
        {
            get { return this.internalStatus; }
            set { this.internalStatus = value; }
        }

        /// <summary>
        /// This property hides the base property rather than overriding it, so code that holds the
        /// object as an Appointment bypasses this day check.
        /// </summary>
        public DateTime DateBegin
        {
            get 
            {
                if (this.IsSingleDay)
                    if (base.DateBegin.Day != UniqueDate.Date.Day && IsSingleDay ) base.DateBegin = new DateTime(UniqueDate.Date.Year, UniqueDate.Date.Month, UniqueDate.Date.Day, 0, 0, 0, 0);
                return base.DateBegin; 
            }
            set
            {
                if (this.IsSingleDay)
                {
                    if (value.Date.Day != UniqueDate.Date.Day && IsSingleDay ) base.DateBegin = new DateTime(UniqueDate.Date.Year, UniqueDate.Date.Month, UniqueDate.Date.Day, 0, 0, 0, 0);
                }
                else
                {
                    base.DateBegin = value;
                }
            }
        }

        public DateTime DateEnd
        {
            get
            {
                // With UniqueDate on day 10, a stored end on day 11 is rewritten here as 23:59 of
                // UniqueDate's day and then returned.
                if (base.DateEnd.Day != UniqueDate.Date.Day && IsSingleDay ) base.DateEnd = new DateTime(UniqueDate.Date.Year, UniqueDate.Date.Month, UniqueDate.Date.Day, 23, 59, 0, 0);
                return base.DateEnd;
            }
            set
            {
                if (this.IsSingleDay)
                {
                    if (value.Date.Day != UniqueDate.Date.Day && IsSingleDay ) base.DateEnd = new DateTime(UniqueDate.Date.Year, UniqueDate.Date.Month, UniqueDate.Date.Day, 23, 59, 0, 0);
                    else base.DateEnd = value;
                }
                else
                {
                    base.DateEnd = value;
                }
            }
        }
    }
}
