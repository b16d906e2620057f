/*
 * A compilable scheduler that adds a set of group statuses alongside its inherited statuses.
 */
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Schedulers
{
    public interface ICompilableWeekScheduler : ICompilableScheduler
    {
        ObservableSet<IEnumStatus> Groups { get; }

    }
}
