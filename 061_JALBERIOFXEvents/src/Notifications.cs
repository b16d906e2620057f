namespace JALBERIO.FX.Events
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using JALBERIO.Common.Events;
    using JALBERIO.Common.Services;

	/// <summary>
	/// Defines a list of notifications.
	/// </summary>
	[Serializable]
	public class Notifications : List<INotification>, INotifications
	{
		/// <summary>
		/// Removes the notification of the specified service type from the collection.
		/// </summary>
		/// <param name="serviceType">The service type of the notification that will be removed</param>
		public void Remove(eServiceType serviceType)
		{
			// If no notification matches, null is passed to List.Remove, which then removes
			// nothing.
			INotification tagToRemove = this[serviceType];
			this.Remove(tagToRemove);
		}

		/// <summary>
		/// Gets the notification of the specified service type, or null
		/// if the notification cannot be found.
		/// </summary>
		/// <param name="serviceType">service type</param>
		public INotification this[eServiceType serviceType]
		{
			get
			{
				// Find gives only the first match, so when several notifications share a service
				// type only the first can be reached or removed by type.
				return Find(
						delegate (INotification nt)
						{
							return nt.ServiceType == serviceType;
						});
			}
		}
	}
}
