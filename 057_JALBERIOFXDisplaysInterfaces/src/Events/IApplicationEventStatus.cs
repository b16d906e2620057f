namespace JALBERIO.FX.Displays.Interfaces.Events
{
	/// <summary>
	/// Represents a particular status of an application event.
	/// </summary>
	public interface IApplicationEventStatus : IUserText
	{
		/// <summary>
		/// Id tells the statuses of one event apart.
		/// </summary>
		int Id { get; }
	}
}
