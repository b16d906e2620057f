/*
 * Lists the point kinds. Values 0 to 9 run in order from System. Alarm is listed before Menu yet
 * holds 11 while Menu holds 10. WeekScheduler is fixed at 12, so ExceptionDay, OnOffScheduler and
 * String take 13 to 15. From Digital at 33 onward each member has an explicit value, with gaps
 * between some.
 */
using System;

namespace JALBERIO.Common.Displays.Points
{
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
        Alarm = 11,
        Menu = 10,
        WeekScheduler = 12,
        ExceptionDay,
        OnOffScheduler,
        String,

        // Members the callers use under these names.
        Digital = 33,
        Analog = 34,
        Monitor = 35,
        eLogic = 39,
        UpDown = 40,
        LongDate = 41,
        LongTime = 42,
        Switch = 43,
        FreeText = 44,
        ShortDate = 45,
        ShortTime = 46,
        Enumerated = 47,
        UnsignedValue = 48,
        SignedValue = 49,
        Speed = 50,
        NumericText = 51,
        Panel = 52,
        SetOnOff = 53,
        Separator = 54,
        NumericInput = 55,
        NumericOuput = 56,
        Pulser = 57,
        ProgressBar = 58,
        AnnuallySchedulerN = 59,
        DailySchedulerN = 60,
        WeeklySchedulerN = 61,
        /// <summary>
        /// SEPARATOR holds 69 and Separator holds 54, so they are two distinct members despite
        /// their similar names.
        /// </summary>
        SEPARATOR = 69,
        FormatedText = 70,
        Bitmap = 71,
        Analogue = 72,
        Image = 73,
        Information = 82,
        BytePoint = 86,
        NumericPoint = 87,
        LongIntegerPoint = 88,
        Numeric = 89,
        Animation = 90,
        Frame = 91,
        Sound = 92,
    }
}
