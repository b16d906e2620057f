/*
 * Describes one named point of an expansion module: its direction, its channel type and a
 * read-only list of standard attributes. A single attribute can be looked up by its
 * eXPPointAttribute kind.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Objects.Items
{
    public interface IXPPoint
    {
        string Name
        {
            get;
        }

        eDirection Direction
        {
            get;
        }

        eChannelType PointType
        {
            get;
        }

        IReadOnlyList<IStandardAttribute> PointAttributes
        {
            get;
        }

        IStandardAttribute GetPointAttribute(eXPPointAttribute attType);
    }

    public enum eXPPointAttribute
    {
        /// <summary>
        /// Implicit numbering starts at 0, so Unknown is 0 and Type is 15. The explicit block from
        /// Sqrt = 16 follows with no gap and no overlap.
        /// </summary>
        Unknown,
        SensorType,
        Suppression,
        Range,
        Alarm,
        /// <summary>
        /// Square_root is 5 and Sqrt is 16, and Unit_of_measure (6) differs from UOM (17) in the
        /// same way. A comparison against one name never matches the other.
        /// </summary>
        Square_root,
        Unit_of_measure,
        High_Range,
        Low_Range,
        High_Alarm_Limit,
        Low_Alarm_Limit,
        Diff_Alarm_Limit,
        Filter_Constant,
        ContactType,
        Prescaler,
        Type,

        // Members the callers use under these names.
        Sqrt = 16,
        UOM = 17,
        HighLimit = 18,
        LowLimit = 19,
        Deadband = 20,
        Filter = 21,
        Contact = 22,
        ScaleFactor = 23,
        InnerAnalog = 24,
        ReportHighAlarm = 25,
        ReportLowAlarm = 26,
        ReportWarningAlarm = 27,
        FaultEnable = 28,
        AnalogHighAlarm = 29,
        AnalogLowAlarm = 30,
        WarningHighValut = 31,
        WarningLowValue = 32,
        FaultHighValue = 33,
        FaultLowValue = 34,
        InputType = 35,
        OutputType = 36,
    }
}
