/*
 * Extends the data point with settable format and separator IDs and a read-only flag.
 */
using System;

namespace JALBERIO.Common.Displays.Points
{
    public interface IDateTimeDataPoint : IDataPoint, ICloneable
    {
        int FormatID { get; set; }
        int SeparatorID { get; set; }
        bool ReadOnly { get; set; }

    }
}
