namespace JALBERIO.FX.Events
{
    using System;
    using JALBERIO.Common.Events;
    using JALBERIO.Common.Services;

	/// <summary>
	/// A specialized implementation of a logic event state that is used for trend events stares.
	/// Implements the ITrendEventState interface that has an additional parameter
	/// that is used to determine whether the trend state should be broadcasted or not.
	/// </summary>
	[Serializable]
	public class TrendEventState : SystemEventState, ITrendEventState
	{
		#region Members

		/// <summary>
		/// Holds the EventParameters property value
		/// </summary>
		private IParameters m_Parameters;

        /// <summary>
        /// If true will be exported in APIF event export feature.
        /// </summary>
        private bool mbBroadcast;

		#endregion // Members

		#region Constructor

		/// <summary>
		/// Instantiates a new object of type TrendEventState.
		/// For the meaning of the parameters see the constructor of the
		/// base class.
		/// </summary>
		/// <param name="name">See base class</param>
		/// <param name="displayName">See base class.</param>
		/// <param name="value">See base class.</param>
		/// <remarks>
		/// This state is not condemned in engineering to have an acknowledge action.
		/// </remarks>
		public TrendEventState(string name, string displayName, 
			short value)
            : this(name, displayName, value, null, null)
		{
		}

		/// <summary>
		/// Instantiates a new object of type TrendEventState with its notifications.
		/// </summary>
		public TrendEventState(string name, string displayName,
			short value, INotifications oNotifications)
			: base(name, displayName, value, oNotifications, false)
		{
		}

        /// <summary>
        /// Instantiates a new object of type TrendEventState.
        /// For the meaning of the parameters see the constructor of the
        /// base class.
        /// </summary>
        /// <param name="name">See base class</param>
        /// <param name="displayName">See base class.</param>
        /// <param name="value">See base class.</param>
        /// <param name="oNotifications">The notifications of the state.</param>
        /// <param name="oParameters">The event parameters of the state.</param>
        public TrendEventState(string name, string displayName,
            short value, INotifications oNotifications, IParameters oParameters)
            : base(name, displayName, value, false)
        {
            // The notifications argument is never stored, so the state keeps the empty list made
            // by LogicEventState.
            this.m_Parameters = oParameters;
        }

		#endregion // Constructor

        /// <summary>
        /// Gets or sets the broadcast.
        /// </summary>
        public bool IsBroadcast
        {
            // IsBroadcast is separate from the event-level Broadcast flag and starts as false.
            get { return mbBroadcast; }
            set { mbBroadcast = value; }
        }

		#region Public Properties

		/// <summary>
		/// Gets or sets the event's parameters that will be sent
		/// to the notification service when the event enters this state.
		/// </summary>
		public IParameters EventParameters
		{
			get { return m_Parameters; }
			// Null is allowed and is what the three-argument constructor supplies.
			set { m_Parameters = value; }
		}

		#endregion // Public Properties
	}
}
