using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.Interfaces.Schedulers
{
	/// <summary>
	/// Interface for a scheduler container capable of creating an
	/// application wide scheduler "virtual" streams.
	/// </summary>
    public interface ICompilableSchedulerContainer
    {
        /// <summary>
        /// Returns the application scheduler matching both the given scheduler key and the SNVT
        /// value.
        /// </summary>
        IApplicationScheduler GetScheduler(string schKey, int SNVT);
        /// <summary>
        /// Available schedulers in the IPage.
        /// </summary>
        GenericSet<IApplicationScheduler> ApplicationSchedulers { get; }
        /// <summary>
        /// Number of active schedulers in a page.
        /// </summary>
        /// <returns></returns>
        int CountActiveSchedulers();
        /// <summary>
        /// On-Off scheduler stream placed in the byte array as a microstream.
        /// </summary>
        string OnOffSchedulerStream { get; set; }
        /// <summary>
        /// Week scheduler stream placed in the byte array as a microstream.
        /// </summary>
        string WeekSchedulerStream { get; set; }
        /// <summary>
        /// Calendar stream placed in the byte array as a microstream.
        /// </summary>
        string CalendarSchedulerStream { get; set; }
    }
}
