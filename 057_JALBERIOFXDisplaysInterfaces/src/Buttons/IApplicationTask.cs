namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
	/// <summary>
	/// An ITask that is linked to one or more IApplicationButton(s).
	/// </summary>
	public interface IApplicationTask
	{
		string Name { get; }

		ITask Task { get; set; }

		IApplicationTarget Target { get; set; }

		/// <summary>
		/// ValidationTime is bounded by the device's Lower and Upper validation times.
		/// </summary>
		int ValidationTime { get; set; }

		bool IsMandatory { get; set; }
	}
}
