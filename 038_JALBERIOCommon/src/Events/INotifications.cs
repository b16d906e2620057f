using System.Collections.Generic;

using JALBERIO.Common.Services;

namespace JALBERIO.Common.Events
{
	/// <summary>
	/// This interface defines a collection of notifications
	/// </summary>
	public interface INotifications : IList<INotification>
	{
		/// <summary>
		/// Return the notification with the requested service type
		/// </summary>
		/// <param name="serviceType"></param>
		/// <returns></returns>
		INotification this[eServiceType serviceType] { get; }

		/// <summary>
		/// Remove the notification with the requested service type
		/// </summary>
		/// <param name="serviceType"></param>
		void Remove(eServiceType serviceType);
	}
}
