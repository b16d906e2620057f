using System;

using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Events
{
    /// <summary>
    /// IEvent type 
    /// </summary>
    public enum eEventType
    {
        /// <summary>
        /// The attribute text is the display name of each event type.
        /// </summary>
        [EnumAttribute("System")]
        System_event,

        [EnumAttribute("Analog")]
        Analog_event,

        /// <summary>
        /// Logic events are shown under the name "User".
        /// </summary>
        [EnumAttribute("User")]
        Logic_event,

        [EnumAttribute("Time")]
        Time_event,

        [EnumAttribute("Trend")]
        Trend_system_event,

        // Members the callers use under these names.
        File = 5,
        Macro = 6,
        OutOfLimit = 8,
        LogicInputEvent = 9,
        ValueChangeEvent = 12,
        Manual = 13,
    }

	/// <summary>
	/// This interface defines a IEvent of a device or an application
	/// </summary>
	public interface IEvent
	{
        /// <summary>
        /// IEvent name
        /// </summary>
		String Name { get; set; }

        /// <summary>
        /// IEvent unique identifier
        /// </summary>
		String EventKey { get; set; }

        /// <summary>
        /// Type of IEvent
        /// </summary>
		eEventType Type { get; }

        /// <summary>
        /// Specifies if the evant must be displayed in MCGraf
        /// </summary>
		Boolean SendUI { get; set; }

        /// <summary>
        /// Specifies if the event must be broadcasted to other NIC participants
        /// </summary>
		Boolean Broadcast { get; set; }

        /// <summary>
        /// Says if the event requires explicit user acknowledgment
        /// </summary>
        Boolean AckRequired { get; set; }

        /// <summary>
        /// Index of event in binary export
        /// </summary>
		Int32 ExportIndex { get; set; }

        /// <summary>
        /// Array of notification priorities provided when DMA is not available
        /// </summary>
        INotificationPriority[] NotificationPriorities { get; set; }
    }
}
