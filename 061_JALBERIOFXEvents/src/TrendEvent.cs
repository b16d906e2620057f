namespace JALBERIO.FX.Events
{
    using System;
    using System.Collections.Generic;
    using JALBERIO.Common.Events;

	/// <summary>
	/// Specifies an object that implements the trend event interface and inherits
	/// sys event behavior.
	/// </summary>
	[Serializable]
	public class TrendEvent : SystemEvent, ITrendEvent
	{
		#region Constructor

		/// <summary>
		/// Creates a new instance of type trend event.
		/// </summary>
		/// <param name="strName">The event's friendly name</param>
		/// <param name="strID">The event's ID</param>
		/// <param name="oPriorityList">The notification priorities that this event will be sent against.</param>
		public TrendEvent(string strName, string strID, INotificationPriority[] oPriorityList)
			: base(strName, strID, oPriorityList)
		{
			// Overrides the SystemEvent type set by the base constructor; trend events also keep
			// AckRequired always false.
			this.m_eEventType = eEventType.Trend_system_event;
		}

		/// <summary>
		/// Creates a new instance of type trend event with its states.
		/// </summary>
		public TrendEvent(string strName, string strID, INotificationPriority[] oPriorityList, IEnumerable<ILogicEventState> oStateList)
			: base(strName, strID, oPriorityList, oStateList)
		{
			this.m_eEventType = eEventType.Trend_system_event;
		}

		#endregion // Constructor
	}
}
