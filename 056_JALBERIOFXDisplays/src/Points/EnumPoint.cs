/*
 * Info point that keeps the base value-label location and sorts by the value label's current
 * position.
 */
using System;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class EnumPoint : InfoPoint
    {
        public EnumPoint(IPointType type, Location pointLabelLocation, int maxPointLength,
            int maxPointValueLength, IDataPoint dataPoint)
            : base(type, pointLabelLocation, maxPointLength, maxPointValueLength, dataPoint)
        {
        }

        internal override Location _computeValueLabelLocation()
        {
            return base._computeValueLabelLocation();
        }

        /// <summary>
        /// Y then X, each padded to three digits, are joined and parsed: Y=12, X=5 gives "012005",
        /// which becomes 12005. For coordinates from 0 to 999, points sort by row and then by
        /// column.
        /// </summary>
        internal override long GetSortKey()
        {
            string sortKey;

            Location curValue = m_valueLabelLocation.CurrentLocation;

            sortKey = curValue.Y.ToString("000") +
                        m_valueLabelLocation.CurrentLocation.X.ToString("000");

            return long.Parse(sortKey);
        }
    }
}
