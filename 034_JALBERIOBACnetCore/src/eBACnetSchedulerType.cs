namespace JALBERIO.BACnet.Core
{
	public enum eBACnetSchedulerType
	{
		OnOff,
		WeeklyOccupancy,
		Calendar,
		/// <summary>
		/// Unknown is set to 255 so that it stays clear of the implicit codes 0 to 2, which leaves
		/// room for future types.
		/// </summary>
		Unknown=255, //Heuristic type: can't tell what type the scheduler is
	}
}
