/*
 * Event limits of a display model: the maximum number of events, the maximum text lengths for
 * events and event states, the supported priority levels with lookup by numeric type, and flags
 * for visualization modes and password protection. IDisplay exposes it as EventsInfo.
 */
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Events;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Events
{
    public interface IEventsInfo
    {
        int MaxEvents
        {
            get;
        }

        int MaxTextLength
        {
            get;
        }

        int MaxEventTextLength
        {
            get;
        }

        int MaxEventStateTextLength
        {
            get;
        }

        ObservableSet<ILevel> SupportedPriorities
        {
            get;
        }

        ILevel GetPriority(int type);

        bool AllowsVisualizationModes
        {
            get;
        }
   
        bool AllowsPwdProtection
        {
            get;
        }
    }
}
