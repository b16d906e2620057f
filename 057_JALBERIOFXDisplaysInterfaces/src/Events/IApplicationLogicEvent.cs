using JALBERIO.Common.Collections;
using JALBERIO.Common.Events;
using JALBERIO.FX.Displays.Interfaces.Accounts;
using JALBERIO.FX.Displays.Interfaces.Points;

namespace JALBERIO.FX.Displays.Interfaces.Events
{
    /// <summary>
    /// Represents an Application Logic Event dealing with events custom text.
    /// </summary>
    public interface IApplicationLogicEvent
    {
        /// <summary>
        /// Gets or sets the text shown during the standard Event Publication.
        /// </summary>
        string Text { get; set; }

        /// <summary>
        /// The type of point behind the event.
        /// </summary>
        PointTypeEnum PointType { get; }

        /// <summary>
        /// Gets a value indicating whether [allows acknowledge password] for this <see cref="IApplicationLogicEvent"/>.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if [allows acknowledge password]; otherwise, <c>false</c>.
        /// </value>
        bool AllowsAcknowledgePassword { get; }

        /// <summary>
        /// Gets or sets the desired password level needed to acknowledge this event.
        /// </summary>
        ILevel PasswordLevel { get; set; }

        /// <summary>
        /// Position of the event in the exported device tables.
        /// </summary>
        int ExportIndex { get; }

        /// <summary>
        /// Gets a value indicating whether this application event represents an event that is deemed to be shown to a user.
        /// </summary>
        bool IsVisible { get; }

        /// <summary>
        /// Gets or sets the event priority level/type.
        /// </summary>
        ILevel Priority { get; set; }

        /// <summary>
        /// Gets or sets the event mode.
        /// </summary>
        EventsDisplayMode VisualizationModality { get; set; }

        /// <summary>
        /// Gets the statuses.
        /// </summary>
        /// <value>The statuses.</value>
        GenericSet<IUserText> Statuses { get; }

        /// <summary>
        /// Gets the related event.
        /// </summary>
        /// <value>The related event.</value>
        ILogicEvent RelatedEvent { get; }
    }
}
