using JALBERIO.FX.Displays.Interfaces.Points;
using JALBERIO.FX.Displays.Interfaces.Schedulers;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents a Display Application that can be used for compiling other applications.
    /// </summary>
    public interface ICompilableDisplayApplication
    {
        /// <summary>
        /// Gets the compilable schedulers container.
        /// </summary>
        /// <value>The schedulers container.</value>
        ICompilableSchedulerContainer SchedulersContainer { get; }

        /// <summary>
        /// Return the language preference datapoint that can be used for compiling pages and for generating a language report.
        /// </summary>
        ILanguagePreferenceDataPoint GetLanguagePreference();
    }
}
