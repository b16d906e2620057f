namespace JALBERIO.FXCommProBacNet.UI.Application.Session
{
	/// <summary>
	/// Session operation type
	/// </summary>
	public enum SessionEventType
	{
		/// <summary>
		/// Load session.
		/// </summary>
		eLoadingSession,
		/// <summary>
		/// Loaded session.
		/// </summary>
		eLoadedSession,
		/// <summary>
		/// Store session.
		/// </summary>
		eStoringSession,
   }
}
