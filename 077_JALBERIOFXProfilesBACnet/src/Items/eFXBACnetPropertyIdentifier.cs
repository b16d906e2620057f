using JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet.Items
{
    /// <summary>
    /// Identifiers of the properties the FX objects add to the standard ones.
    /// </summary>
    public enum eFXBACnetPropertyIdentifier
    {
        ACTIVE_PRESENT_VALUE = (int)eBACnetPropertyIdentifier.OnForcing,
        INACTIVE_PRESENT_VALUE = (int)eBACnetPropertyIdentifier.OffForcing,
        HOLIDAY_CALENDAR = (int)eBACnetPropertyIdentifier.HolidayCalendar,
        ALTERNATE_CALENDAR = (int)eBACnetPropertyIdentifier.AlternateCalendar,
        SCHEDULE_TYPE = (int)eBACnetPropertyIdentifier.SchedulerType,
        EVENT_ID = (int)eBACnetPropertyIdentifier.EventId,
        FILE_ID = (int)eBACnetPropertyIdentifier.FileIdFlags,
    }
}
