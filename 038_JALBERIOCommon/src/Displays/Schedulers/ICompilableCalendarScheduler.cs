using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.Common.Displays.Schedulers
{
    /// <summary>
    /// Scheduler compiled with month and weekday names.
    /// </summary>
    public interface ICompilableCalendarScheduler : ICompilableScheduler
    {   
        /// <summary>
        /// Gets the collections of month names that could be associated to this scheduler
        /// </summary>
        ObservableSet<IEnumStatus> MonthNames { get; }

        /// <summary>
        /// Names of the week days that can be associated to this scheduler.
        /// </summary>
        ObservableSet<IEnumStatus> WeekDays { get; }
    }
}
