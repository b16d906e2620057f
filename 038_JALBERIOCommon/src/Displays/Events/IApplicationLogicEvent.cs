/*
 * Wraps a logic event (RelatedEvent) inside a display application. It holds the text shown for the
 * event, its point type, a priority level, an optional acknowledge password level and a
 * visualization mode. Statuses holds the texts of the event's states. AllowsAcknowledgePassword,
 * IsVisible and ExportIndex are read-only, while Text, PasswordLevel, Priority and
 * VisualizationModality can be set.
 */
using System;

using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Events;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Events
{
    public interface IApplicationLogicEvent : ICloneable
    {
        string Text
        {
            set;
            get;
        }

        PointTypeEnum PointType
        {
            get;
        }

        bool AllowsAcknowledgePassword
        {
            get;
        }

        ILevel PasswordLevel
        {
            set;
            get;
        }

        int ExportIndex
        {
            get;
        }

        bool IsVisible
        {
            get;
        }

        ILevel Priority
        {
            set;
            get;
        }

        EventsDisplayMode VisualizationModality
        {
            set;
            get;
        }

        ObservableSet<IUserText> Statuses
        {
            get;
        }

        ILogicEvent RelatedEvent
        {
            get;
        }
        
    }
}
