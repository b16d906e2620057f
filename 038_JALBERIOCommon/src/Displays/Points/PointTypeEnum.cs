using System;

namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// Numeric values are stored, so existing members must not be renumbered.
    /// </summary>
    public enum PointTypeEnum
    {
        System = 0,
        Preference,
        N1,
        N2,
        Float,
        Enum,
        N4,
        Text,
        Date,
        Time,
        /// <summary>
        /// Alarm and Menu are set explicitly; WeekScheduler then continues from 12.
        /// </summary>
        Alarm = 11,
        Menu = 10,
        WeekScheduler = 12,
        ExceptionDay,
        OnOffScheduler,
        /// <summary>
        /// Follows OnOffScheduler, so it is 15.
        /// </summary>
        String
    }
}
