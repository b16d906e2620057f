using System;
using JALBERIO.Common.Services;

namespace JALBERIO.Common.Events
{
    /// <summary>
	/// This interface defines a IEvent notification
	/// </summary>
	public interface INotification
	{
		/// <summary>
		/// Type of service
		/// </summary>
        eServiceType ServiceType { get; }

		/// <summary>
		/// Notification message
		/// </summary>
		String Message { get; }

		/// <summary>
		/// Address where the message will be sent
		/// </summary>
		String DestinationKey { get; }

		/// <summary>
		/// Indicates if the message will be sent to the address localized the in DestinationKey attribute
		/// or to a group.
		/// </summary>
		Boolean DestinationGroup { get; }

		/// <summary>
		/// Message to be exported in Application Dwnldable Image Binary.
		/// Setting this attribute affects DestinationGroup and DestinationKey in the extracted object.
		/// </summary>
		String ExportedMessage { get; set; }
	}
}
