using System;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Events;

namespace JALBERIO.Common.Events
{
	/// <summary>
	/// Logic IEvent state
	/// </summary>
	public interface ILogicEventState : IState
	{
		/// <summary>
		/// Is the state enabled?
		/// </summary>
		Boolean IsEnabled { get; set; }

		/// <summary>
		/// The state's name
		/// </summary>
		String DisplayName { get; set; }

		/// <summary>
		/// The DMA priorities for the notification subscription.
		/// </summary>
		INotifications Treatments { get; set; }
	}
}
