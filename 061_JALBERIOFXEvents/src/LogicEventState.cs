namespace JALBERIO.FX.Events
{
    using System;
    using JALBERIO.Common.Events;
    using JALBERIO.Utilities.Generics;

	/// <summary>
	/// A conpleted logic event state class 
	/// </summary>
	[Serializable]
	public class LogicEventState : NameValueCouple<int, string>, ILogicEventState
	{
		#region Constructor

		/// <summary>
		/// Instanciate a new object of type LogicEventState.
		/// </summary>
		/// <param name="name">The name of the property or variable that is represented.</param>
		/// <param name="displayName">The friendly name of the state.</param>
		/// <param name="value">The value the a certain state represents in the char list.</param>
		public LogicEventState(string name, string displayName, short value)
			: base(name, (int)value)
		{
			// The value has already been widened from short, so the stored int always fits in a
			// short.
			m_sDisplayName = displayName;			
			// Every state starts with an empty, non-null notification list and disabled.
			m_treatments = new Notifications();
		}

		/// <summary>
		/// Instanciate a new object of type LogicEventState with its notifications.
		/// </summary>
		public LogicEventState(string name, string displayName, short value, INotifications treatments)
			: this(name, displayName, value)
		{
			m_treatments = treatments;
		}

		#endregion //Constructor

		#region Protected Members

		/// <summary>
		/// The friendly name for the states
		/// </summary>
		private string m_sDisplayName;

		/// <summary>
		/// The list of notifications of the state
		/// </summary>
		private INotifications m_treatments;

		/// <summary>
		/// True only if this state has actions linked and will trigger events / notifications.
		/// </summary>
		protected bool m_bEnabled;
		#endregion // Protected Members

		#region Public Properties

		/// <summary>
		/// Gets or sets the state friendly name.
		/// </summary>
		public string DisplayName
		{
			get
			{
				return this.m_sDisplayName;
			}

			set
			{
				m_sDisplayName = value;
			}
		}

		/// <summary>
		/// Gets or sets a list of notifications that will be machined when the 
		/// event is raised.
		/// </summary>
		public INotifications Treatments
		{
			get { return this.m_treatments; }
			set { this.m_treatments = value; }
		}
				
		/// <summary>
		/// When set to true this state has been configured with at least
		/// on notification.
		/// </summary>
		public bool IsEnabled
		{
			get
			{
				return m_bEnabled;
			}
			set
			{
				// Nothing ties this flag to Treatments; a caller can enable a state that has no
				// notifications.
				m_bEnabled = value;
			}
		}

		#endregion // Public Properties
	}
}
