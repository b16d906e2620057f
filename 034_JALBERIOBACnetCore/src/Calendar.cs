using System;

namespace JALBERIO.BACnet.Core
{
	/// <summary>
	/// Calendar object; CalendarType marks it as holiday or alternate, matching
	/// eBACnetCalendarType.
	/// </summary>
	[Serializable()]
	public class Calendar : BACnetObject
	{
        //# Codegen 1.00: Below is user modifiable section.

		///
		/// BACnetProperty Class
		///
		private PresentValue _PresentValue;
		/// <summary>
		/// All values, including the date list, are held as one string per property.
		/// </summary>
		private DateList _DateList;
		private CalendarType _CalendarType;

		public virtual PresentValue PresentValue { get { return _PresentValue; } set { _PresentValue = value; } }
		public virtual DateList DateList { get { return _DateList; } set { _DateList = value; } }
		public virtual CalendarType CalendarType { get { return _CalendarType; } set { _CalendarType = value; } }
        //# Codegen: End of user modifiable section.
	}
}
