namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
	/// <summary>
	/// Represents a firmware task.
	/// </summary>
	public interface ITask
	{
		/// <summary>
		/// IsFixedTask and TargetType decide whether and what kind of target a task needs.
		/// </summary>
		int Id { get; }

		string Name { get; }

		bool IsFixedTask { get; }

		TargetTypeEnum TargetType { get; }
	}
}
