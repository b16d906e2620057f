namespace JALBERIO.FX.Events
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using JALBERIO.Common.Events;
    using JALBERIO.Utilities.Collections.Generics;

	/// <summary>
	/// A complete implementation of the ILogicEvent interface intented to support
	/// the checking and unchecking of states.
	/// </summary>
	[Serializable]
	public class UserLogicEvent : BaseEvent, ILogicEvent, ILogicEventStatesManipulator
	{
	
        #region Constructor

		/// <summary>
		/// Initializes a new instance of the UserLogicEvent class with a copy of the given states.
		/// </summary>
		/// <param name="name">The event friendly name.</param>
		/// <param name="key">The reference key of the raiser of the event.</param>
		/// <param name="value">The notification priorities.</param>
		/// <param name="oStateList">The states of the event.</param>
		public UserLogicEvent(string name, string key, INotificationPriority[] value, IEnumerable<ILogicEventState> oStateList)
            : base(name, key, value)
		{
			// When no states are given, the event holds its own empty list, so the list is never
			// null after construction.
			this.m_oStateList = new List<ILogicEventState>();
			if (oStateList != null)
			{
				// A copy is taken, so adding to or removing from the caller's collection later
				// does not change this event.
				this.m_oStateList = new List<ILogicEventState>(oStateList);
			}
			m_eEventType = eEventType.Logic_event;
		}

		#endregion //Constructor

        #region Logical Methods

		#region ILogicEvent Members

		/// <summary>
		/// Gets a read-only collection of IState elements.
		/// </summary>
		public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<ILogicEventState> States
		{
			// A new read-only wrapper is made on each call, and it views the current list.
			get { return new ReadOnlyList<ILogicEventState>(m_oStateList); }
		}

		#endregion // ILogicEvent Members

		#region ILogicEventStatesManipulator Members

		/// <summary>
		/// Adds a state to the list of states.
		/// </summary>
		/// <param name="oLogicEventState">The state to add.</param>
		void ILogicEventStatesManipulator.AddState(ILogicEventState oLogicEventState)
		{
			// Duplicates are not checked, so the same state can appear more than once.
			this.m_oStateList.Add(oLogicEventState);
		}

		/// <summary>
		/// Loads the state list.
		/// </summary>
		/// <param name="oStateList">The state list to load.</param>
		void ILogicEventStatesManipulator.LoadStates(IList<ILogicEventState> oStateList)
		{
			// The caller's list is kept by reference rather than copied, unlike in the
			// constructor.
			this.m_oStateList = oStateList;
		}

		/// <summary>
		/// Removes a state from the list of states defined for this event.
		/// </summary>
		/// <param name="oLogicEventState" />
		public void RemoveState(ILogicEventState oLogicEventState)
		{
			// Only the first matching reference is removed, and removing an absent state does
			// nothing.
			this.m_oStateList.Remove(oLogicEventState);
		}

		#endregion // ILogicEventStatesManipulator Members

        #endregion // Logical Methods

        #region Protected Members

		/// <summary>
		/// Holds the list of ILogicEventState elements
		/// </summary>
		protected IList<ILogicEventState> m_oStateList;

		#endregion // Protected members

	}
}
