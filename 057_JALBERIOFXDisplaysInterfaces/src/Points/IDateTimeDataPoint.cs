/*
 * Date-time data point whose format and separator are stored as ids.
 */
using System;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    public interface IDateTimeDataPoint : IDataPoint, ICloneable
    {
        int FormatID { get; set; }

        int SeparatorID { get; set; }

        bool ReadOnly { get; set; }
    }
}
