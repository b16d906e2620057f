namespace JALBERIO.FX.Events
{
    using System;
    using System.Collections.Generic;
    using JALBERIO.Common.Events;

	/// <summary>
	/// A complete implementation of the ILogicEvent interface intented to support
	/// the checking and unchecking of states.
	/// </summary>
	[Serializable]
	public class SystemEvent : UserLogicEvent
	{
	
        #region Constructor

		/// <summary>
		/// Initializes a new instance of the SystemEvent class without states.
		/// </summary>
		/// <param name="name">The event friendly name.</param>
		/// <param name="strID">The event identifier.</param>
		/// <param name="priorities">The notification priorities.</param>
		public SystemEvent(string name, string strID, INotificationPriority[] priorities)
            : base(name, strID, priorities, null)
        {
			// This runs after the base constructor, so the type set there to UserEvent is
			// replaced.
			m_eEventType = eEventType.System_event;
        }

		/// <summary>
		/// Initializes a new instance of the SystemEvent class with its states.
		/// </summary>
		public SystemEvent(string name, string strID, INotificationPriority[] priorities, IEnumerable<ILogicEventState> states)
            : base(name, strID, priorities, states)
        {
			m_eEventType = eEventType.System_event;
        }

		#endregion //Constructor

		#region Public Properties

		/// <summary>
		/// Case 6179: Specifies a SystemEvent does not implement Acknowledgement capabilities
		/// Since there is no need for acknowledge anything in a system event.
		/// </summary>
		public override bool AckRequired
		{
			// Always false, and the setter ignores its value, so factory calls that set this flag
			// have no effect.
			get { return false;}
			set { }
		}

		#endregion // Public Properties
	}
}
