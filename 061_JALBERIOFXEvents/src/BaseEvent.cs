namespace JALBERIO.FX.Events
{
    using System;
    using System.Linq;
    using JALBERIO.Common.Events;
    using JALBERIO.Common.Services;
    using JALBERIO.Utilities.Cloning;

	/// <summary>
	/// Generic implementation of the base event interface members.
	/// This class provides the derived event implementations all the necessary methods and members to
	/// perform basic tasks.
	/// This class is declared as serializable.Therefore all classes that inherit from it can
	/// be serialized.
	/// </summary>
	[Serializable]
	public abstract class BaseEvent : ICloneable, IEvent
	{
		#region Members

		/// <summary>
		/// The event friendly name
		/// </summary>
		private string		m_strName;

		/// <summary>
		/// Holds the Broadcast property value
		/// </summary>
		private bool m_bBroadcast;

		/// <summary>
		/// Holds the SendUI property value
		/// </summary>
		private bool m_bSendUI;

		/// <summary>
		/// Holds the notification priorities list.
		/// </summary>
		private INotificationPriority[] m_oPriorities;

		/// <summary>
		/// Index of export File
		/// </summary>
		private int m_nExportIndex;

		/// <summary>
		/// The reference key of the raiser of the event
		/// </summary>
		private string m_strItemKey;

		/// <summary>
		/// Acknowledgment required
		/// </summary>
		private bool m_bAckRequired;

		#endregion // Members

		#region Constructor

		/// <summary>
		/// Initializes the event with its name, the key of its raiser and its notification priorities.
		/// </summary>		
		public BaseEvent(string name, string key, INotificationPriority[] value)
		{
			// The priorities array is stored by reference, so later changes by the caller show
			// through this event.
			m_strName = name;
			m_oPriorities = value;
			m_strItemKey = key;
		}

		/// <summary>
		/// Initializes the event with its name only; the key stays null until a derived event sets it.
		/// </summary>
		public BaseEvent(string name) : this(name, null, null)
		{
		}

		/// <summary>
		/// Initializes the event with its name and its notification priorities.
		/// </summary>
		public BaseEvent(string name, INotificationPriority[] value) : this(name, null, value)
		{
		}

		#endregion // Constructor

		#region Public Properties

		/// <summary>
		/// Gets a list of notification priorities.
		/// In a singleton mode implementation this list should always contain 
		/// only one item.
		/// </summary>
		public INotificationPriority[] NotificationPriorities
		{
			// In a singleton mode this array should hold one item; the setter keeps the reference
			// as given.
			get { return this.m_oPriorities; }
			set { this.m_oPriorities = value; }
		}

		/// <summary>
		/// Gets a list of constant values that represents the order of this object in 
		/// an exported file of type Insight.
		/// </summary>
		public int ExportIndex
		{
			// ExportIndex fixes this object's position in an exported file; it stays zero until a
			// caller sets it.
			get { return this.m_nExportIndex; }
			set { this.m_nExportIndex = value; }
		}

		/// <summary>
		/// Get the type of the event.
		/// </summary>
		public virtual eEventType Type
		{
			get
			{
				// Derived constructors set m_eEventType, so a subclass that skips this keeps the
				// enum default.
				return this.m_eEventType;
			}
		}

		/// <summary>
		/// The friendly name of the event.
		/// </summary>
		public string Name
		{
			get { return this.m_strName; }
			set { this.m_strName = value; }
		}

		/// <summary>
		/// Will be used to signal whether or not this event has to be broadcast on
		/// the network.
		/// Implementation of the Broadcast field was done at the core level to 
		/// remove dependency on a system event implementation.
		/// </summary>
		public bool Broadcast
		{
			get { return this.m_bBroadcast; }
			set { this.m_bBroadcast = value; }
		}

		/// <summary>
		/// This flag will determine whether or not this event will have to be 
		/// sent to the UI as a HotEvent.
		/// </summary>
		public bool SendUI
		{
			get { return this.m_bSendUI; }
			set { this.m_bSendUI = value; }
		}

		/// <summary>
		/// Acknowledgement Required.
		/// </summary>
		public virtual bool AckRequired
		{
			// Virtual so that a derived event can ignore the flag; SystemEvent always reports
			// false.
			get { return this.m_bAckRequired; }
			set { this.m_bAckRequired = value; }
		}

		/// <summary>
		/// Gets the reference key of the raiser of the event
		/// </summary>
		public virtual string EventKey
		{
			get
			{
				// EventKey and the constructor key share one field, the raiser's reference key.
				return this.m_strItemKey;
			}
			set
			{
				this.m_strItemKey = value;
			}
		}

		#endregion // Public Properties

		#region Public Methods

		/// <summary>
		/// Clones the object.
		/// </summary>
		public object Clone()
		{
			// The clone is made through CloningUtility and typed as IEvent, so callers get a
			// separate object rather than this reference.
			return CloningUtility.Clone<IEvent>(this);
		}

		#endregion // Public Methods

		#region Protected Members

		/// <summary>
		/// Specifies the type of the event.
		/// </summary>
		protected eEventType		m_eEventType;

		#endregion // Protected Members

	}
}
