namespace JALBERIO.FX.Events
{
    using System;
    using JALBERIO.Common.Events;

	/// <summary>
	/// A specialized implementation of a logic event state.
	/// Implements the ISystemEventState interface that has an additional parameter
	/// that is used to determine whether the state should by dispayed by the UI
	/// or not.
	/// </summary>
	[Serializable]
	public class SystemEventState : LogicEventState, ISystemEventState
	{
		#region Members

		/// <summary>
		/// Holds the Hidden property value
		/// </summary>
		private bool m_Hidden;

		#endregion // Members

		#region Constructor

		/// <summary>
		/// Instantiates a new object of type SystemEventState.
		/// For the meaning of the parameters see the constructor of the
		/// base class.
		/// </summary>
		/// <param name="name">See base class</param>
		/// <param name="displayName">See base class.</param>
		/// <param name="value">See base class.</param>
		/// <param name="hidden">whether the state should or not be displayed.</param>
		public SystemEventState(string name, string displayName, 
			short value, bool hidden)
			: base(name, displayName, value)
		{
			// Hidden has no setter, so visibility is fixed when the state is created.
			this.m_Hidden = hidden;
		}

		/// <summary>
		/// Instantiates a new object of type SystemEventState with its notifications.
		/// </summary>
		public SystemEventState(string name, string displayName,
			short value, INotifications treatments, bool hidden)
			: base(name, displayName, value, treatments)
		{
			this.m_Hidden = hidden;
		}

		#endregion // Constructor

		#region Public Properties

		/// <summary>
		/// Specifies whether the state is hidden or not.
		/// This is a rule and does not support adding and removing states
		/// on the system event.
		/// </summary>
		public bool Hidden
		{
			get { return this.m_Hidden; }
		}

		#endregion // Public Properties
	}
}
