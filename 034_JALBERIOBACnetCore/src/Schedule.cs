/*
 * Describes a schedule as a BACnetObject subclass holding sixteen property holders, each a
 * BACnetProperty subclass reached through a virtual get/set pair. All start null and are assigned
 * by callers. The class has no logic linking them, so nothing here chooses between PresentValue
 * and FakePresentValue, checks that OnForcing and OffForcing are not both set, or ties
 * EffectivePeriod to WeeklySchedule and ExceptionSchedule.
 */
using System;

namespace JALBERIO.BACnet.Core
{
	[Serializable()]
	public class Schedule : BACnetObject
	{
        //# Codegen 1.00: Below is user modifiable section.

		///
		/// BACnetProperty Class
		///
		private PresentValue _PresentValue;
		private OnForcing _OnForcing;
		private OffForcing _OffForcing;
		private EffectivePeriod _EffectivePeriod;
		private WeeklySchedule _WeeklySchedule;
		private ExceptionSchedule _ExceptionSchedule;
		private ScheduleDefault _ScheduleDefault;
		private ListOfObjectPropertyReferences _ListOfObjectPropertyReferences;
		/// <summary>
		/// Stored like every other holder, as a Value string, so nothing here limits the priority
		/// to any range.
		/// </summary>
		private PriorityForWriting _PriorityForWriting;
		/// <summary>
		/// The field and property are named StatusFlag in the singular while the type is
		/// StatusFlags. Code that looks members up by name must use StatusFlag.
		/// </summary>
		private StatusFlags _StatusFlag;
		private Reliability _Reliability;
		private OutOfService _OutOfService;
		private FakePresentValue _FakePresentValue;
		/// <summary>
		/// HolidayCalendar and AlternateCalendar are separate holders of different types, so each
		/// can be assigned or left null on its own.
		/// </summary>
		private HolidayCalendar _HolidayCalendar;
		private AlternateCalendar _AlternateCalendar;
		private SchedulerType _SchedulerType;

		public virtual PresentValue PresentValue { get { return _PresentValue; } set { _PresentValue = value; } }
		public virtual OnForcing OnForcing { get { return _OnForcing; } set { _OnForcing = value; } }
		public virtual OffForcing OffForcing { get { return _OffForcing; } set { _OffForcing = value; } }
		public virtual EffectivePeriod EffectivePeriod { get { return _EffectivePeriod; } set { _EffectivePeriod = value; } }
		public virtual WeeklySchedule WeeklySchedule { get { return _WeeklySchedule; } set { _WeeklySchedule = value; } }
		public virtual ExceptionSchedule ExceptionSchedule { get { return _ExceptionSchedule; } set { _ExceptionSchedule = value; } }
		public virtual ScheduleDefault ScheduleDefault { get { return _ScheduleDefault; } set { _ScheduleDefault = value; } }
		public virtual ListOfObjectPropertyReferences ListOfObjectPropertyReferences { get { return _ListOfObjectPropertyReferences; } set { _ListOfObjectPropertyReferences = value; } }
		public virtual PriorityForWriting PriorityForWriting { get { return _PriorityForWriting; } set { _PriorityForWriting = value; } }
		public virtual StatusFlags StatusFlag { get { return _StatusFlag; } set { _StatusFlag = value; } }
		public virtual Reliability Reliability { get { return _Reliability; } set { _Reliability = value; } }
		public virtual OutOfService OutOfService { get { return _OutOfService; } set { _OutOfService = value; } }
		public virtual FakePresentValue FakePresentValue { get { return _FakePresentValue; } set { _FakePresentValue = value; } }
		public virtual HolidayCalendar HolidayCalendar { get { return _HolidayCalendar; } set { _HolidayCalendar = value; } }
		public virtual AlternateCalendar AlternateCalendar { get { return _AlternateCalendar; } set { _AlternateCalendar = value; } }
		public virtual SchedulerType SchedulerType { get { return _SchedulerType; } set { _SchedulerType = value; } }
        //# Codegen: End of user modifiable section.
	}
}
