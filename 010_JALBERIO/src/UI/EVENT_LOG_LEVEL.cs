namespace JALBERIO.UI
{
	/// <summary>
	/// Levels of the events logged by the plug-in windows, as EventsLogControl orders them
	/// (0-1 errors, 2-4 warnings, 5 and above information).
	/// </summary>
	public struct EVENT_LOG_LEVEL
	{
		public const int LEVEL_ERRORS  = 1;
		public const int LEVEL_UPDATES = 4;
		public const int LEVEL_DETAILS = 5;
	}
}
