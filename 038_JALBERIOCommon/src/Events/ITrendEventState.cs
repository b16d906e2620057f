using System;

using JALBERIO.Common.Services;

namespace JALBERIO.Common.Events
{
	/// <summary>
	/// Trend IEvent state
	/// </summary>
	public interface ITrendEventState : ILogicEventState
	{
		/// <summary>
		/// Specifies if the event must be broadcasted to other NIC participants
		/// </summary>
		Boolean IsBroadcast { get; set; }

		/// <summary>
		/// IEvent parameters
		/// </summary>
        IParameters EventParameters { get; }
	}
}
