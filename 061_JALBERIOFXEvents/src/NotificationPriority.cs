namespace JALBERIO.FX.Events
{
    using System;
    using JALBERIO.Common.Events;
    using JALBERIO.Common.Services;

	/// <summary>
	/// Defines the binding between the FX service and the notification priority.
	/// </summary>
	[Serializable]
	public class NotificationPriority : INotificationPriority
	{

		/// <summary>
		/// Both fields keep their defaults until set, because no constructor assigns them.
		/// </summary>
		private eServiceType	m_ServiceType;
		private short			m_priority;

		/// <summary>
		/// A value that defines what priority a specific service should have.
		/// </summary>
		public short Priority { get { return m_priority; } set { m_priority = value; } }
		
		/// <summary>
		/// A reference to a service, such as notification service.
		/// <see cref="JALBERIO.Common.Services.eServiceType"/>JALBERIO.Common.Services.eServiceType<see />
		/// </summary>
		public eServiceType ServiceType { get { return m_ServiceType; } set { m_ServiceType = value; } }
	}
}
