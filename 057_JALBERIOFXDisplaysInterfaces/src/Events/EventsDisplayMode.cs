using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.Displays.Interfaces.Events
{
	/// <summary>
	/// It identifies the way an event will be showed.
	/// </summary>
	public enum EventsDisplayMode
	{
		/// <summary> Representation [EvenotName+StateName] </summary>
		[Enum("EventName+StateName")]
		EventName_StateName = 1,
		/// <summary> Representation [EventName] </summary>
		EventName = 4,
		/// <summary> Representation [StateName] </summary>
		StateName = 2
	}
}
