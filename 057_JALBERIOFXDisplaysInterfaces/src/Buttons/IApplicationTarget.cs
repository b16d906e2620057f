namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
	/// <summary>
	/// Represents an item that can be the target of a task. Example: a DP is a target for a FP task.
	/// </summary>
	public interface IApplicationTarget
	{
		/// <summary>
		/// TargetID identifies the target; CompleteName is for display.
		/// </summary>
		string TargetID { get; }

		string CompleteName { get; }
	}
}
