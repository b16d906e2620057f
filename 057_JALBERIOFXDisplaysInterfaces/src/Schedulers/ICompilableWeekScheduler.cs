using JALBERIO.Common.Collections;
using JALBERIO.FX.Displays.Interfaces.Points;

namespace JALBERIO.FX.Displays.Interfaces.Schedulers
{
	/// <summary>
	/// Week week scheduler required for compilation
	/// </summary>
	public interface ICompilableWeekScheduler : ICompilableScheduler, ICompile,IApplicationRelatedItem
	{
        /// <summary>
        /// Status groups specific to week schedulers, held separately from the inherited Statuses
        /// set.
        /// </summary>
        GenericSet<IEnumStatus> Groups { get; }
	}
}
