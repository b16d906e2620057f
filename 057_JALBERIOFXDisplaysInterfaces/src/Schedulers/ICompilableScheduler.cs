using JALBERIO.Common.Collections;
using JALBERIO.FX.Displays.Interfaces.Points;

namespace JALBERIO.FX.Displays.Interfaces.Schedulers
{
	/// <summary>
	/// Scheduler required for compilation
	/// </summary>
	public interface ICompilableScheduler : ICompile, IApplicationRelatedItem
    {
        /// <summary>
        /// Indicates whether a scheduler is alternate or not -only for tk8 line-
        /// </summary>
        bool IsAlternate { get; }
        /// <summary>
        /// List of supported statuses for a scheduler.
        /// </summary>
        GenericSet<IEnumStatus> Statuses { get; }
    }
}
