/*
 * Extends a calendar appointment with an integer status and an optional single-day mode. The
 * four-argument constructor pins the appointment to the date passed in, and the `DateBegin` and
 * `DateEnd` properties then move any time that falls on another day back onto that date. The
 * getters write the corrected time into the base appointment before returning it. Both time-taking
 * constructors turn an end at midnight of the next day into hour 24 of the start day.
 */
using System;

using ComponentGo.Calendars;

using JALBERIO.Common.Types;

namespace JALBERIO.UI.Editors.Items.Schedulers
{
	public class ExtendedAppointment: Appointment
	{
		#region Fields

		/// <summary>
		/// Status value shown by the appointment, read and written through `Status`.
		/// </summary>
		private int internalStatus;
		/// <summary>
		/// True only when the constructor that takes a pinned date was used.
		/// </summary>
		private bool IsSingleDay;
		/// <summary>
		/// Pinned date for single-day mode; its time part is ignored.
		/// </summary>
		private DateTime UniqueDate;
	

		#endregion

		#region Constructors

		public ExtendedAppointment()
		{
			this.internalStatus = 0;
			IsSingleDay = false;
		}

		public ExtendedAppointment(DateTime StartTime, DateTime StopTime, int Status)
		{
			base.DateBegin = StartTime;
			// Example: start 2000-01-01 22:00 and stop 2000-01-02 00:00 give `GetTime(2000, 1, 1,
			// 24, 0)`, so the end is expressed on the start day.
			if (StopTime.Date == StartTime.Date.AddDays(1) && StopTime.Hour == 0 && StopTime.Minute == 0)
				StopTime = WOCompiler.GetTime(StartTime.Year, StartTime.Month, StartTime.Day, 24, 0);
			base.DateEnd = StopTime;
			this.internalStatus = Status;
			IsSingleDay = false;
		}

		public ExtendedAppointment(DateTime StartTime, DateTime StopTime, int Status, DateTime UDate)
		{
			// Year 1 is the value of `default(DateTime)`; both times are then replaced with
			// 2000-01-01 00:00.
			if (StartTime.Year == 1)
			{
				StartTime = new DateTime(2000, 1, 1);
				StopTime = new DateTime(2000, 1, 1);
			}
			base.DateBegin = StartTime;
			if (StopTime.Date == StartTime.Date.AddDays(1) && StopTime.Hour == 0 && StopTime.Minute == 0)
				StopTime = WOCompiler.GetTime(StartTime.Year, StartTime.Month, StartTime.Day, 24, 0);
			base.DateEnd = StopTime;
			this.internalStatus = Status;

			this.UniqueDate = UDate;
			IsSingleDay = true;
		}

		#endregion

		#region Methods
		#endregion

		#region Public Properties

		public int Status
		{
			get
			{
				return this.internalStatus;
			}
			set
			{
				this.internalStatus = value;
			}
		}

		public new DateTime DateBegin
		{
			get
			{
				if (this.IsSingleDay)
				{
					// A begin time on any other date is moved to midnight of the pinned date and
					// stored in the base appointment.
					if (base.DateBegin.Date != this.UniqueDate.Date && IsSingleDay)
					{
						base.DateBegin = new DateTime(UniqueDate.Date.Year, UniqueDate.Date.Month, 
							UniqueDate.Date.Day, 0, 0, 0, 0);	
					}
				}
				return base.DateBegin;
			}
			set
			{
				if (this.IsSingleDay)
				{
					// Only the day of the month is compared. A value on another day puts the begin
					// time at midnight of the pinned date.
					if (value.Date.Day != this.UniqueDate.Date.Day && IsSingleDay)
					{
						base.DateBegin = new DateTime(UniqueDate.Date.Year, UniqueDate.Date.Month, 
							UniqueDate.Date.Day, 0, 0, 0, 0);							
						return;
					}
				}
				else
				{
					base.DateBegin = value;
				}
			}
		}
		/// <summary>
		/// For a single-day appointment, an end on another day is moved to 23:59 of the pinned
		/// date. Otherwise the setter stores the value.
		/// </summary>
		public new DateTime DateEnd
		{
			get
			{
				// The getter also stores the corrected end time in the base appointment, so
				// reading the property can change it.
				if (base.DateEnd.Date != this.UniqueDate.Date && IsSingleDay)
				{
					base.DateEnd = new DateTime(UniqueDate.Date.Year, UniqueDate.Date.Month, 
						UniqueDate.Date.Day, 23, 59, 0, 0);						
				}
				return base.DateEnd;
			}
			set
			{
				if (value.Date.Day != this.UniqueDate.Date.Day && IsSingleDay)
				{
					base.DateEnd = new DateTime(UniqueDate.Date.Year, UniqueDate.Date.Month, 
						UniqueDate.Date.Day, 23, 59, 0, 0);							
				}
				else
				{
					base.DateEnd = value;
				}
			}
		}

		#endregion
	}
}
