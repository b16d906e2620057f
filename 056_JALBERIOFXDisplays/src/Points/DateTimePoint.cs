/*
 * Info point for date and time values; it adds no behavior of its own and passes every constructor
 * argument straight to InfoPoint.
 */
using System;
using JALBERIO.FX.Displays.Points;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class DateTimePoint : InfoPoint
    {
        internal DateTimePoint(IPointType type, Location pointLabelLocation, Int32 maxPointLength, Int32 maxPointValueLength, IDataPoint dataPoint)
            : base(type, pointLabelLocation, maxPointLength, maxPointValueLength , dataPoint)
        {
        }
    }
}
