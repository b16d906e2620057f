/*
 * Gives a compiler the scheduler container of the application and its language preference data
 * point.
 */
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.Common.Displays.Compilers
{
    public interface ICompilableDisplayApplication
    {
        ICompilableSchedulerContainer SchedulersContainer { get; }

        ILanguagePreferenceDataPoint GetLanguagePreference();
    }
}
