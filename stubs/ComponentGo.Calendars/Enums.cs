// Stand-in for ComponentGo.Calendars: the enumerations the schedulers set.
namespace ComponentGo.Calendars
{
    /// <summary>
    /// Length of one time cell of a ResourceScheduler.
    /// </summary>
    public enum HoursResolutions
    {
        One,
        Half,
        Ten,
        Five,
        OneHour = One,
        HalfHour = Half,
        TenMinutes = Ten,
        FiveMinutes = Five
    }

    /// <summary>
    /// Hour labels: None (Hidden) draws them 0 to 23.
    /// </summary>
    public enum AmPmMode
    {
        None,
        Hidden = None
    }

    /// <summary>
    /// How Saturdays and Sundays are marked: not at all, with red day numbers, or in FreeHourColor.
    /// </summary>
    public enum FreeDays
    {
        None,
        Red,
        Selectable
    }

    public enum PrintingMode
    {
        Fit,
        Expand
    }

    /// <summary>
    /// Why AppointmentChanged was raised: the appointment was dragged to another time (or row), or
    /// one of its edges was dragged.
    /// </summary>
    public enum AppointmentChangeReason
    {
        Move,
        Resize,
        DragDrop = Move
    }
}
