using JALBERIO.Common.Collections;
using JALBERIO.FX.Displays.Interfaces.Points;

namespace JALBERIO.FX.Displays.Interfaces.Schedulers
{
	/// <summary>
	/// Calendar scheduler required for compilation
	/// </summary>
	public interface ICompilableCalendarScheduler : ICompilableScheduler, ICompile, IApplicationRelatedItem
	{
        /// <summary>
        /// Set of month names
        /// </summary>
		GenericSet<IEnumStatus> MonthNames { get; }
        /// <summary>
        /// Set of week days
        /// </summary>
		GenericSet<IEnumStatus> WeekDays { get; }
	}
}
