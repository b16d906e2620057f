namespace JALBERIO.FX.Events
{
    using System;
    using JALBERIO.Common.Events;
    using JALBERIO.Common.Services;

	/// <summary>
	/// Defines a notification.
	/// </summary>
	[Serializable]
	public class Notification : INotification
	{
		#region Members

		/// <summary>
		/// The service type
		/// </summary>
		private eServiceType m_eServiceType;

		/// <summary>
		/// The message to notify
		/// </summary>
		private string m_strMessage;

		/// <summary>
		/// The destination key
		/// </summary>
		private string m_strDestinationKey;

		/// <summary>
		/// The destination group
		/// </summary>
		private bool m_bIsDestinationGroup;

		/// <summary>
		/// The exported message
		/// </summary>
		private string m_strExportedMessage;

		#endregion // Members
			
		/// <summary>
		/// Creates a notification.
		/// </summary>
		public Notification(eServiceType serviceType, string message, 
			string destinationKey, bool destinationGroup)
		{
			// Every field except ExportedMessage is set only here, so a notification's target
			// cannot change after creation.
			m_eServiceType = serviceType;
			m_strMessage = message;
			m_strDestinationKey = destinationKey;
			m_bIsDestinationGroup = destinationGroup;
		}

		#region Public POperties

		/// <summary>
		/// The destination service of the action.
		/// <see cref="JALBERIO.Common.Services.eServiceType"/>eServiceType<see />
		/// </summary>
		public eServiceType ServiceType
		{
			get { return this.m_eServiceType; }
		}
		
		/// <summary>
		/// The message to show in a notification linked to an action with notification features.
		/// </summary>
		public string Message
		{
			get { return this.m_strMessage; }
		}		

		/// <summary>
		/// The user logon name or the group name to send the notification to.
		/// </summary>
		public string DestinationKey
		{
			get { return this.m_strDestinationKey; }
		}

		/// <summary>
		/// True when the destination key holds a group name instead of a user name.
		/// </summary>
        public bool DestinationGroup        
		{
			get 
			{ 
				
				// When true, DestinationKey holds a group name, and the notification goes to the
				// group's members.
				return this.m_bIsDestinationGroup; 
			}
		}
				
		/// <summary>
		/// The exported notification data contained into an encoded string.
		/// </summary>
		public string ExportedMessage
		{
			get 
			{ 
				return this.m_strExportedMessage;
			}
			set
			{
				// ExportedMessage is the only writable field and stays null until set.
				this.m_strExportedMessage=value;
			}
		}

		#endregion // Public Properties
	}
}
