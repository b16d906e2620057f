using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Displays.Events
{
    /// <summary>
    /// Values are not in declaration order: EventName_StateName is 1, StateName is 2, and EventName
    /// is 4.
    /// </summary>
    public enum EventsDisplayMode
    { 
        /// <summary>
        /// The Enum attribute gives the display text with '+', which an identifier cannot contain.
        /// </summary>
        [Enum("EventName+StateName")]
        EventName_StateName = 0x01,
        EventName = 0x04,
        StateName = 0x02,

        // Members the callers use under these names.
        None = 5,
    }
}
