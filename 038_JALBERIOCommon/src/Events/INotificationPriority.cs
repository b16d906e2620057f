using JALBERIO.Common.Services;

namespace JALBERIO.Common.Events
{
	/// <summary>
	/// This interface defines a service priority
	/// </summary>
	public interface INotificationPriority
	{
		/// <summary>
		/// Service type
		/// </summary>
		eServiceType ServiceType { get; set; }
		
		/// <summary>
		/// Service Priority
		/// </summary>
        short Priority { get; set; }
	}
}
