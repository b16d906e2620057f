using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Events
{
	/// <summary>
	/// This interface defined a generic IEvent  (User & System)
	/// </summary>
	public interface ILogicEvent : IEvent
	{
		/// <summary>
		/// Gets the IEvent list
		/// </summary>
		IReadOnlyList<ILogicEventState> States { get; }
	}
}
