using JALBERIO.Common.Collections;
using JALBERIO.FX.Displays.Interfaces.Accounts;

namespace JALBERIO.FX.Displays.Interfaces.Events
{
    /// <summary>
    /// Performs an overview of the features supported for events handling by a specific display.
    /// </summary>
    public interface IEventsInfo
    {
        /// <summary>
        /// Device limits for events; text lengths bound the event and state strings.
        /// </summary>
        int MaxEvents { get; }

        int MaxTextLength { get; }

        int MaxEventTextLength { get; }

        int MaxEventStateTextLength { get; }

        GenericSet<ILevel> SupportedPriorities { get; }

        /// <summary>
        /// Looks up a priority of SupportedPriorities by its type value.
        /// </summary>
        ILevel GetPriority(int type);

        /// <summary>
        /// When false, VisualizationModality should stay at its default.
        /// </summary>
        bool AllowsVisualizationModes { get; }

        bool AllowsPwdProtection { get; }
    }
}
