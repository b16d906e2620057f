/*
 * Scheduler kinds, with Unknown at -1 so OnOffScheduler is zero.
 */
namespace JALBERIO.Skin.Core
{
    public enum SchedulerModel
    {
        Unknown = -1,
        OnOffScheduler,
        OccupancyScheduler,
        Calendar,
    }
}
