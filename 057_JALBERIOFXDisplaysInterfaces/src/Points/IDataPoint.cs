using System;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    public interface IDataPoint : ICloneable
    {
        /// <summary>
        /// Gets or sets text label of this data point (a custom string).
        /// </summary>
        string PointLabel { get; set; }

        /// <summary>
        /// Gets text label of this data point (a custom string) that represents its value, if any (for instance for N1 status).
        /// </summary>
        string PointValueLabel { get; }

        /// <summary>
        /// Gets a value indicating whether this IDataPoint is writable from display. A DataPoint may be read-only if its source is a NV_Input, for instance.
        /// </summary>
        bool IsDisplayWritable { get; }
    }
}
