using System;


namespace JALBERIO.Common.Events
{
	/// <summary>
	/// System IEvent state
	/// </summary>
	public interface ISystemEventState : ILogicEventState
	{
		/// <summary>
		/// The flag that indicates if the status is to be hidden in the dropdown list.
		/// </summary>
		Boolean Hidden { get; }
	}
}
